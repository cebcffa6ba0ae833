' Converts rich text (RTF) into HTML strings, and turns an information box with its text and image
' containers into a positioned HTML div. Each RTF converter first reads the font table and the
' colour table into lists and cuts them out of the text. It then rewrites the remaining control
' words with plain string replacement and walks the leftover backslash words one at a time. Along
' the way it keeps bold, italic, underline, strike, super/subscript, font, size and colours as
' local state, which it writes out as span style attributes. The box translator calls
' RTF_To_HTML_2 for every text container and places each child by percentages of the box size. All
' working state lives in local variables, so a converter instance can be reused for any number of
' calls.
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' HTMLConverter only groups the nested converter classes and holds no members of its own.
''' </summary>
Public Class HTMLConverter

    ''' <summary>
    ''' RTF_To_HTML_1 wraps its HTML in a pre element. It treats every RTF group opening and every
    ''' \lang word as a reset of the character formatting, and writes a span only where a "\ltrch"
    ''' word stands.
    ''' </summary>
    Public Class RTF_To_HTML_1

        'デフォルトのタグ(不変)
        Const elementStart As String = "<pre>"
        Const elementEnd As String = "</pre>"

        ''' <summary>
        ''' convert needs a \fonttbl group with at least one entry in rtfString, since fonts(0) is
        ''' read without a check. The font and colour tables are removed from the working text as
        ''' they are read, so later steps see only the body and its control words.
        ''' </summary>
        Public Function convert(ByVal rtfString As String)

            'デフォルトの文字列を受け取る
            Dim HTML_Text As String = elementStart

            'フォント一覧用のリスト.フォント一覧中のインデックスをListSubscript1に指定してリストに追加していく
            Dim fonts As New List(Of String)

            '整形されたフォント一覧用のリスト.フォント一覧を加工したものが配列としてラップされる.
            Dim fonts1 As New List(Of String)

            '色一覧を示すリスト.色一覧中のインデックスをListSubscript2に指定してリストに追加していく
            Dim colors As New List(Of String)

            '整形された色一覧を示すリスト
            Dim colors1 As New List(Of String)

            ' RTF is the working copy that every later step shrinks or rewrites; rtfString is not
            ' read again.
            Dim RTF As String = rtfString

            '先頭の波線部を取り除く
            RTF = replaceFirst(RTF, "{", "")

            '******フォント設定の解析と全てのフォント設定行の抽出**********
            Dim targetLine As String = ""

            ' Each pass deletes one header word, running from the first backslash to just before
            ' the next backslash or space, until the word found holds \fonttbl. For
            ' "\rtf1\ansi\deff0{\fonttbl{..." the passes remove "\rtf1", "\ansi" and "\deff0{".
            ' The brace goes with the word because it is neither a backslash nor a space. The loop
            ' stops at "\fonttbl{", which leaves \fonttbl at index 0.
            While Not targetLine.Contains("\fonttbl")
                Dim TMPStartInd As Integer = RTF.IndexOf("\")
                Dim TMPEndInd As Integer = RTF.IndexOf("\")
                Dim tmp As Integer = 1
                While RTF.Substring(TMPEndInd + 1, 1) <> "\" And RTF.Substring(TMPEndInd + 1, 1) <> " "
                    tmp = tmp + 1
                    TMPEndInd = TMPEndInd + 1
                End While
                '\が現れる次のスペースまで
                targetLine = RTF.Substring(TMPStartInd, tmp)
                If Not targetLine.Contains("\fonttbl") Then
                    '\fonttbl部でないならば
                    RTF = replaceFirst(RTF, targetLine, "")
                Else
                End If
            End While

            'startRegexは\fonttblの開始位置に一致し,コントール位置/修飾語\fonttbl = f0...fn(グループの表示開始部分)
            'ヒットしたStartから次の'}}'まではフォント一覧を表すグループ({\fonttbl...})
            'endRegexは\fonttblの終端に一致.
            Dim startRegex As Integer
            ' Both indexes are absolute positions, but the Substring calls below use endRegex as a
            ' length. That only lines up because the loop above left \fonttbl at index 0: a length
            ' of endRegex + 1 ends on the first brace of "}}", and endRegex + 2 takes both braces.
            startRegex = RTF.IndexOf("\fonttbl")
            Dim endRegex As Integer
            endRegex = RTF.IndexOf("}}")
            '取得された1行からフォント宣言部(リスト)のみを抽出.
            Dim targetList As String
            ' Example: "\fonttbl{\f0\fnil\fcharset0 Calibri;}{\f1\fnil\fcharset0 Arial;}}" gives
            ' targetList "{\f0\fnil\fcharset0 Calibri;}{\f1\fnil\fcharset0 Arial;}". tmpendRegex
            ' holds the same text plus the closing brace and is used later to delete the whole
            ' table.
            targetList = RTF.Substring(startRegex, endRegex + 1).Replace("\fonttbl", "")
            Dim tmpendRegex As String
            tmpendRegex = RTF.Substring(startRegex, endRegex + 2)

            'listはフォント一覧のみが含まれる文字列.
            '\fn\fnil\fcharset0 Calibri に分割.
            Dim listSubscript As Integer = 0
            Dim listReplace As String = "f" + listSubscript.ToString
            ' Strips the header "{\fN\fnil\fcharset0 " for N = 0, 1, 2 and so on, and stops at the
            ' first N whose "fN" no longer appears. Numbering therefore has to run without gaps.
            ' Entries with any other header keep it here and are left to the cleanup loop further
            ' down. The example becomes "Calibri;}Arial;}".
            While targetList.Contains(listReplace)
                'リスト一行ずつについて,ヘッダを削除
                targetList = targetList.Replace("{\" + listReplace + "\fnil\fcharset0 ", "")
                listSubscript = listSubscript + 1
                listReplace = "f" + listSubscript.ToString
            End While

            'フォント名だけを,1行毎に分割する.
            '現段階で,targetListは宣言部に対する全ての{,},}を削除した状態

            While targetList.Contains(";}")
                ' "Calibri;}Arial;}" turns into "Calibri,Arial,", and the next step drops the
                ' trailing comma before the split. Replace already covers every occurrence and a
                ' comma cannot form a new ";}", so the loop runs once.
                targetList = targetList.Replace(";}", ",")
            End While
            'fonttbllist内には使われるであろう可能性があるすべてのフォントの記述文字列が含まれる.
            targetList = targetList.Substring(0, targetList.Length - 1)
            Dim listCumSuffix() As String
            ' The split yields one entry per table element in table order, so with every header
            ' stripped, position i matches \f i.
            listCumSuffix = targetList.Split(CChar(","))
            Dim listSubscript1 As Integer = 0
            While listSubscript1 < listCumSuffix.Count
                fonts.Add(listCumSuffix(listSubscript1))
                listSubscript1 = listSubscript1 + 1
            End While

            '最後に使われたフォント一覧のプロパティ(開始\fonttbl , ハッシュ値 , 終端 }})を削除する
            RTF = RTF.Replace(tmpendRegex, "")

            '取得されたフォント一覧の整形
            For Each item In fonts
                ' Reassigning item changes only the loop copy; the cleaned value reaches fonts1
                ' through the Add. Leftover braces, \fnil, \fcharset0 and "\f" marks are removed,
                ' and every digit 0–9 is deleted, so a header the earlier loop missed loses at
                ' least its number. fonts itself stays uncleaned.
                item = item.Replace("{", "")
                item = item.Replace("\fnil", "")
                item = item.Replace("\fcharset0", "")
                item = item.Replace("\f", "")
                Dim listSubscript_2 As Integer = 0
                Do
                    item = item.Replace(listSubscript_2.ToString, "")
                    listSubscript_2 = listSubscript_2 + 1
                Loop While listSubscript_2 <= 9
                item = item.Replace("}", "")
                fonts1.Add(item)
            Next

            '*******************色の割り当て表解析とその色の抽出************
            If RTF.Contains("{\colortbl") Then
                Dim TMPStartInd As Integer = RTF.IndexOf("{\colortbl")
                ' As with the font table, these lengths only line up when "{\colortbl" sits at
                ' index 0, as it does when it directly follows the removed font table. TMPEndInd +
                ' 1 ends on the ";" of the first ";}", and TMPEndInd + 2 also takes the brace.
                Dim TMPEndInd As Integer = RTF.IndexOf(";}")
                Dim targetList_1 = RTF.Substring(TMPStartInd, TMPEndInd + 1).Replace("{\colortbl ;", "")
                Dim tmpendRegex_1 As String = RTF.Substring(TMPStartInd, TMPEndInd + 2)

                Dim listCumSuffix_1() As String
                ' Example: "{\colortbl ;\red255\green0\blue0;\red0\green0\blue255;" minus its
                ' prefix splits into "\red255\green0\blue0", "\red0\green0\blue255" and a trailing
                ' empty string. The loop keeps all but that last element.
                listCumSuffix_1 = targetList_1.Split(CChar(";"))
                Dim listSubscript2 As Integer = 0
                While listSubscript2 <= listCumSuffix_1.Count() - 2
                    '（何故か先頭と最後が空になる）
                    colors.Add(listCumSuffix_1(listSubscript2))
                    listSubscript2 = listSubscript2 + 1
                End While


                ' colors1(0) is black, and the table's entries follow from index 1. The example
                ' gives "rgb(0,0,0)", "rgb(255,0,0)", "rgb(0,0,255)".
                colors1.Add("rgb(0,0,0)")
                For Each item In colors
                    '色は3原色の強さが記録.\red255\green100\blue10に分割してパス.
                    item = item.Replace("\red", "")
                    item = item.Replace("\green", ",")
                    item = item.Replace("\blue", ",")
                    item = "rgb(" + item + ")"
                    colors1.Add(item)
                Next
                RTF = RTF.Replace(tmpendRegex_1, "")
            End If

            ' The text is HTML-encoded first, so what the user typed shows as text, not markup.
            RTF = RTF.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
            ' Escaped backslashes are swapped for a placeholder before the control-word scan so
            ' they are not read as the start of a word. The leading space ends any word in front
            ' of it, and goes with the placeholder when " ^^^" is turned back into a backslash.
            RTF = RTF.Replace("\\", " ^^^") '入力としてエスケープするバックスラッシュはあとで元に戻す
            ' Zero indent and spacing words and \ql are deleted before the scan, so they never
            ' reach the control-word loop and never write a span.
            RTF = RTF.Replace("\li0", "")
            RTF = RTF.Replace("\ri0", "")
            RTF = RTF.Replace("\sa0", "")
            RTF = RTF.Replace("\sb0", "")
            RTF = RTF.Replace("\fi0", "")

            RTF = RTF.Replace("\ql", "")

            ' "\par}" must be handled before "\par" and before the braces are dropped. It closes
            ' the current span and opens a bare one after a line break. If "\par" ran first, only
            ' the "}" would be left and this tag would never be written.
            RTF = RTF.Replace("\par}", " </span><span>" + vbNewLine)

            ' "\pard" is removed before "\par" becomes a line break; otherwise "\pard" would turn
            ' into a break followed by a stray "d".
            RTF = RTF.Replace("\pard", "")
            RTF = RTF.Replace("\rquote", "'")
            RTF = RTF.Replace("\par", " " + vbNewLine)
            ' Escaped braces become placeholders so the brace handling on the next lines leaves
            ' them alone. The leading space works as it does for the backslash placeholder.
            RTF = RTF.Replace("\{", " <<<<")
            RTF = RTF.Replace("\}", " >>>>")
            ' Every group opening becomes the word "\reset", so the scan clears the formatting
            ' flags at the start of each group. Closing braces are simply dropped.
            RTF = RTF.Replace("{", "\reset")
            RTF = RTF.Replace("}", "")

            ' Renaming \cf to \c and \fs to \z puts the first digit at index 2, where the branches
            ' below test it with checkInt: "\cf2" becomes "\c2" and "\fs24" becomes "\z24". The
            ' size word also no longer contains "\f".
            RTF = RTF.Replace("\cf", "\c")
            RTF = RTF.Replace("\fs", "\z")

            ' "\lang" followed by its number becomes "\reset" followed by that number. The reset
            ' branch matches it through Contains.
            RTF = RTF.Replace("\lang", "\reset")

            ' These flags are the formatting state. Control words change them, and each span
            ' written copies their current values into its style.
            Dim bool_bold As Boolean = False
            Dim bool_italic As Boolean = False
            ' The starting family is the first font entry as split, without the cleanup applied to
            ' fonts1.
            Dim family As String = fonts(0)
            Dim color As String = "rgb(0,0,0)"
            ' This is the size before any "\fs" word. Sizes are scaled by 0.7 as in RTF_To_HTML_2,
            ' so "\fs24" gives 16.8px.
            Dim fSize As Integer = 24
            Dim bool_UnderLine As Boolean = False
            Dim bool_StrikeThrough As Boolean = False
            Dim bool_super As Boolean = False
            Dim bool_sub As Boolean = False
            Dim backColor As String = "transparent"
            ' bool_fragd records whether a span has been opened yet. After the first one, each new
            ' span starts with "</span>", so only one span is open at a time, and the "</span>"
            ' appended after the loop closes the last one.
            Dim bool_fragd As Boolean = False
            RTF = RTF.Replace("\generator ", "")

            ' Each pass takes the first remaining backslash word, updates the state from it, and
            ' either deletes it or replaces it with a span tag. The loop ends once no backslash is
            ' left; escaped backslashes are placeholders by now and do not count.
            While RTF.Contains("\")
                Dim bool_ContainsNoControlWords = True
                Dim TMPStartInd As Integer = RTF.IndexOf("\")
                Dim tempEndIndex As Integer = RTF.IndexOf("\")
                Dim tmp As Integer = 1


                ' sum only decides whether another backslash follows. With more than one left, the
                ' word ends at the next backslash or space. For the last one it runs to the next
                ' space or to the end of the text, where Substring throws and the Catch keeps the
                ' length counted so far.
                Dim sum = countChar("\", RTF)
                If sum > 1 Then
                    While RTF.Substring(tempEndIndex + 1, 1) <> "\" And RTF.Substring(tempEndIndex + 1, 1) <> " "
                        tmp = tmp + 1
                        tempEndIndex = tempEndIndex + 1
                    End While
                Else
                    Try
                        While RTF.Substring(tempEndIndex + 1, 1) <> " "
                            tmp = tmp + 1
                            tempEndIndex = tempEndIndex + 1
                        End While
                    Catch
                    End Try
                End If
                '\が現れる次の文字まで,もし\\以降であればスルー
                targetLine = RTF.Substring(TMPStartInd, tmp)
                Dim LineBreak
                Dim LineBreakIndex
                If sum > 1 Then
                    LineBreak = RTF.Substring(RTF.IndexOf(targetLine), targetLine.Length + 1)

                    LineBreakIndex = LineBreak.Chars((LineBreak.Length - 1))
                Else
                    LineBreakIndex = " "
                End If


                ' Only "\ltrch" writes a span here; every other word updates the flags and is
                ' deleted. Example: "\b\ltrch Hi" sets bold at "\b" and deletes it, then turns
                ' "\ltrch" into a span with font-weight:bold followed by " Hi". "\ltrch" itself
                ' matches none of the branches below.
                If targetLine = "\ltrch" Then
                    bool_ContainsNoControlWords = False
                End If

                If targetLine = "\b" Then
                    bool_bold = True

                ElseIf targetLine = "\ul" Then
                    bool_UnderLine = True

                ElseIf targetLine = "\super" Or (targetLine.Contains("\up") And targetLine <> "\up0") Then
                    bool_super = True
                    bool_sub = False

                ElseIf targetLine = "\sub" Or (targetLine.Contains("\dn") And targetLine <> "\dn0") Then
                    bool_sub = True
                    bool_super = False

                ElseIf targetLine = "\i" Then
                    bool_italic = True

                ElseIf targetLine = "\strike" Then
                    bool_StrikeThrough = True

                ElseIf targetLine = "\b0" Then
                    bool_bold = False

                ElseIf targetLine = "\ulnone" Then
                    bool_UnderLine = False


                ElseIf targetLine = "\nosupersub" Then
                    bool_super = False
                    bool_sub = False

                ElseIf targetLine = "\up0" Then
                    bool_super = False
                    bool_sub = False

                ElseIf targetLine = "\dn0" Then
                    bool_sub = False

                ElseIf targetLine = "\i0" Then
                    bool_italic = False

                ElseIf targetLine = "\strike0" Then
                    bool_StrikeThrough = False

                ElseIf targetLine.Contains("\f") AndAlso checkInt(targetLine(2)) Then

                    Try
                        Dim ListSubscrpt As Integer = parser(targetLine)
                        family = fonts1(ListSubscrpt - 1)
                    Catch ex As Exception
                        '何もしない
                    End Try

                ElseIf targetLine.Contains("\highlight") AndAlso checkInt(targetLine(10)) Then
                    Dim num As Object = parser(targetLine)
                    If num <> 0 Then
                        Try
                            backColor = colors1(num + 1)
                        Catch ex As Exception
                            backColor = "transparent"
                        End Try
                    Else
                        Try
                            backColor = "transparent"
                        Catch
                            backColor = "transparent"
                        End Try
                    End If
                ElseIf targetLine.Contains("\resetHighlight") Then
                    backColor = "transparent"
                ElseIf targetLine.Contains("\c") AndAlso checkInt(targetLine(2)) Then
                    Dim num As Integer = parser(targetLine)
                    If num <> 0 Then
                        Try
                            color = colors1(num + 1)
                        Catch
                            color = "rgb(0,0,0)"
                        End Try
                    Else
                        Try
                            color = colors1(0)
                        Catch
                            color = "rgb(0,0,0)"
                        End Try
                    End If

                ElseIf targetLine.Contains("\z") AndAlso checkInt(targetLine(2)) Then
                    ' parser returns the digit string, and CInt turns "\z24" into 24.
                    fSize = CInt(parser(targetLine))
                ElseIf targetLine.Contains("\reset") Then

                    '\resetだった場合全てのセッティングをデフォルトに戻す
                    bool_bold = False
                    bool_italic = False
                    'フォントとフォントサイズは前のものを引き続き用いる
                    color = "rgb(0,0,0)"

                    bool_UnderLine = False
                    bool_StrikeThrough = False
                    bool_super = False
                    bool_sub = False
                    backColor = "transparent"
                End If

                ' There are three outcomes: the first span is written without a closing tag, later
                ' spans are prefixed with "</span>", and any other word is simply deleted.
                If bool_ContainsNoControlWords = False And bool_fragd = False Then
                    Dim style As String = ""
                    If bool_bold Then
                        style = style + "font-weight:bold;"
                    End If

                    ' vertical-align is written in every span, because the three conditions cover
                    ' every state the flags can reach.
                    If bool_super = True And bool_sub = False Then
                        style = style + "vertical-align:super;"
                    ElseIf bool_sub = True And bool_super = False Then
                        style = style + "vertical-align:sub;"
                    ElseIf bool_sub = False And bool_super = False Then
                        style = style + "vertical-align:baseline;"
                    End If

                    ' With neither underline nor strike set, no text-decoration is written.
                    If bool_UnderLine = True And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: underline line-through;"
                    ElseIf bool_UnderLine = True And bool_StrikeThrough = False Then
                        style = style + "  text-decoration: underline;"
                    ElseIf bool_UnderLine = False And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: line-through;"
                    End If

                    If bool_italic Then
                        style = style + " font-style: italic;"
                    End If

                    ' The size is formatted with the invariant culture so the decimal point stays
                    ' "." on any system locale: fSize 24 gives "16.8px".
                    Dim SpanElement As String = "<span style='" + "font-family:" + family + ";" + "font-size:" + (fSize * 0.7).ToString(Globalization.CultureInfo.InvariantCulture) + "px;" + "color:" + color + ";" + style + "background-color:" + backColor + "'>"
                    ' Only the word is replaced, so the text after it, including its delimiting
                    ' space, now follows the tag. That space is trimmed after the loop.
                    RTF = replaceFirst(RTF, targetLine, SpanElement)
                    bool_fragd = True
                ElseIf bool_ContainsNoControlWords = False And bool_fragd = True Then
                    Dim style As String = ""
                    If bool_bold Then
                        style = style + "font-weight:bold;"
                    End If

                    If bool_super = True And bool_sub = False Then
                        style = style + "vertical-align:super;"
                    ElseIf bool_sub = True And bool_super = False Then
                        style = style + "vertical-align:sub;"
                    ElseIf bool_sub = False And bool_super = False Then
                        style = style + "vertical-align:baseline;"
                    End If

                    If bool_UnderLine = True And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: underline line-through;"
                    ElseIf bool_UnderLine = True And bool_StrikeThrough = False Then
                        style = style + "  text-decoration: underline;"
                    ElseIf bool_UnderLine = False And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: line-through;"
                    End If

                    If bool_italic Then
                        style = style + " font-style: italic;"
                    End If

                    ' Same style as the first span; the "</span>" in front closes the previous
                    ' span so spans never nest.
                    Dim SpanElement As String = "</span><span style='" + "font-family:" + family + ";" + "font-size:" + (fSize * 0.7).ToString(Globalization.CultureInfo.InvariantCulture) + "px;" + "color:" + color + ";" + style + "background-color:" + backColor + "'>"

                    RTF = replaceFirst(RTF, targetLine, SpanElement)
                Else
                    RTF = replaceFirst(RTF, targetLine, "")
                    'ここでコントロールワード以外であったならもう一度トレース行う.
                End If

            End While

            ' Placeholders are turned back only after the scan, so the restored "{", "}" and "\"
            ' are never read as control syntax. Each takes its leading space with it.
            RTF = RTF.Replace(" >>>>", "}")
            RTF = RTF.Replace(" <<<<", "{")
            RTF = RTF.Replace(" ^^^", "\")

            ' Drops the space that ended each control word after a tag. User-typed ">" was encoded
            ' as "&gt;" before the scan, so only generated tags end in ">" here.
            RTF = RTF.Replace("> ", ">")
            ' Closes the span left open by the last tag or by the final "\par}".
            RTF = RTF + "</span>"

            '全て変換完了した後の文字列を,HMTL文字列に加算し,pre要素に格納する.
            HTML_Text = HTML_Text + RTF + elementEnd
            Return HTML_Text

        End Function

        ''' <summary>
        ''' Callers pass one character of targetLine, which VB converts to a String. The result is
        ''' True when CInt accepts it, as for a digit such as "5".
        ''' </summary>
        Private Function checkInt(ByVal target As String)
            Try
                Dim tmp As Integer = CInt(target)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Concatenates every character that converts to Integer and drops the rest in the Catch,
        ''' so "\highlight12" gives "12". The result is a String, which callers turn into a number
        ''' by assignment or CInt. Callers reach parser only after checkInt has found a digit.
        ''' </summary>
        Private Function parser(ByVal element As String)
            Dim tmp As String = ""
            For i = 0 To element.Count - 1
                Dim bool As Boolean = False
                Try
                    Dim tmp1 As Integer
                    tmp1 = element.Substring(i, 1)
                    tmp = tmp + element.Substring(i, 1)
                Catch ex As Exception
                    bool = False
                End Try
            Next
            Return tmp
        End Function
        ''' <summary>
        ''' Counts occurrences by deleting the first one per pass until none is left. target is a
        ''' local copy, so the caller's string is unchanged; the caller only compares the count with
        ''' 1.
        ''' </summary>
        Private Function countChar(ByVal occ As String, ByVal target As String)
            Dim num As Integer = 0
            While target.Contains(occ)
                num = num + 1
                target = replaceFirst(target, occ, "")
            End While
            Return num
        End Function
        ''' <summary>
        ''' Splits around the first match and puts newtext in between. When rep is absent, IndexOf
        ''' gives -1, Substring throws, and the text comes back unchanged.
        ''' </summary>
        Private Function replaceFirst(ByVal targetText As String, ByVal rep As String, ByVal newtext As String)
            Try
                Dim loc As Integer = targetText.IndexOf(rep)
                Dim first As String = targetText.Substring(0, loc)
                Dim second As String = targetText.Substring(loc + rep.Length, targetText.Length - (loc + rep.Length))
                Return first + newtext + second
            Catch ex As Exception
                Return targetText
            End Try
        End Function
    End Class

    ''' <summary>
    ''' RTF_To_HTML_2 returns bare spans with no wrapper element and cuts the input down to the body
    ''' starting at \viewkind. It writes a span at each control word followed by a space. Group
    ''' braces are dropped without a reset, so formatting carries across groups.
    ''' </summary>
    Public Class RTF_To_HTML_2

        'デフォルトのタグ(不変)
        Const elementStart As String = ""
        Const elementEnd As String = ""
        Const rtfVersion As String = "{\*\generator Msftedit 5.41.21.2510;}"

        ''' <summary>
        ''' convert needs both "\fonttbl" and "\viewkind" in rtfString. Each is found with IndexOf
        ''' and used as a Substring start, where a result of -1 would throw.
        ''' </summary>
        Public Function convert(ByVal rtfString As String)

            'デフォルトの文字列を受け取る
            Dim HTML_Text As String = ""

            'フォント一覧用のリスト.フォント一覧中のインデックスをListSubscript1に指定してリストに追加していく
            Dim fonts As New List(Of String)

            '整形されたフォント一覧用のリスト.フォント一覧を加工したものが配列としてラップされる.
            Dim fonts1 As New List(Of String)

            '色一覧を示すリスト.色一覧中のインデックスをListSubscript2に指定してリストに追加していく
            Dim colors As New List(Of String)

            '整形された色一覧を示すリスト
            Dim colors1 As New List(Of String)

            Dim RTF As String = rtfString

            '第一にRTFファイルの行頭に{が表れるはずであるので,それらをすべて削除
            Dim startRegex_1 As Integer = RTF.IndexOf("\fonttbl")
            '\fonttblから最後までを抽出
            RTF = RTF.Substring(startRegex_1, RTF.Length - startRegex_1)
            '******フォント設定の解析と全てのフォント設定行の抽出**********
            Dim targetLine As String = ""

            ' Everything before \fonttbl has already been cut, so the first word found is
            ' "\fonttbl{" and this loop ends on its first pass.
            While Not targetLine.Contains("\fonttbl")
                Dim TMPStartInd As Integer = RTF.IndexOf("\")
                Dim TMPEndInd As Integer = RTF.IndexOf("\")
                Dim tmp As Integer = 1
                While RTF.Substring(TMPEndInd + 1, 1) <> "\" And RTF.Substring(TMPEndInd + 1, 1) <> " "
                    tmp = tmp + 1
                    TMPEndInd = TMPEndInd + 1
                End While
                '\が現れる次のスペースまで
                targetLine = RTF.Substring(TMPStartInd, tmp)
                If Not targetLine.Contains("\fonttbl") Then
                    '\fonttbl部でないならば
                    RTF = replaceFirst(RTF, targetLine, "")
                Else
                End If
            End While

            'startRegexは\fonttblの開始位置に一致し,コントール位置/修飾語\fonttbl = f0...fn(グループの表示開始部分)
            'ヒットしたStartから次の'}}'まではフォント一覧を表すグループ({\fonttbl...})
            'endRegexは\fonttblの終端に一致.
            Dim startRegex As Integer
            ' As in RTF_To_HTML_1, endRegex works as a length because \fonttbl is at index 0. Here
            ' endRegex + 4 also removes the two characters after the closing "}}" along with the
            ' table.
            startRegex = RTF.IndexOf("\fonttbl")
            Dim endRegex As Integer
            endRegex = RTF.IndexOf("}}")
            '取得された1行からフォント宣言部(リスト)のみを抽出.
            Dim targetList As String
            targetList = RTF.Substring(startRegex, endRegex + 1).Replace("\fonttbl", "")
            Dim tmpendRegex As String
            tmpendRegex = RTF.Substring(startRegex, endRegex + 4)

            'listはフォント一覧のみが含まれる文字列.
            '\fn\fnil\fcharset0 Calibri に分割.
            Dim listSubscript As Integer = 0
            Dim listReplace As String = "f" + listSubscript.ToString
            ' Stops at the first missing fN, so font numbers must run without gaps for every
            ' header to be stripped.
            While targetList.Contains(listReplace)
                'リスト一行ずつについて,ヘッダを削除
                targetList = targetList.Replace("{\" + listReplace + "\fnil\fcharset0 ", "")

                listSubscript = listSubscript + 1
                listReplace = "f" + listSubscript.ToString
            End While

            'フォント名だけを,1行毎に分割する.
            '現段階で,targetListは宣言部に対する全ての{,},}を削除した状態

            While targetList.Contains(";}")
                targetList = targetList.Replace(";}", ",")
            End While
            'fonttbllist内には使われるであろう可能性があるすべてのフォントの記述文字列が含まれる.
            targetList = targetList.Substring(0, targetList.Length - 1)
            Dim listCumSuffix() As String
            listCumSuffix = targetList.Split(CChar(","))
            Dim listSubscript1 As Integer = 0
            While listSubscript1 < listCumSuffix.Count
                fonts.Add(listCumSuffix(listSubscript1))
                listSubscript1 = listSubscript1 + 1
            End While

            '最後に使われたフォント一覧のプロパティ(開始\fonttbl , ハッシュ値 , 終端 }})を削除する
            RTF = RTF.Replace(tmpendRegex, "")

            '取得されたフォント一覧の整形
            For Each item In fonts
                item = item.Replace("{", "")
                item = item.Replace("\fnil", "")
                item = item.Replace("\fcharset0", "")
                item = item.Replace("\f", "")
                Dim listSubscript_2 As Integer = 0
                Do
                    item = item.Replace(listSubscript_2.ToString, "")
                    listSubscript_2 = listSubscript_2 + 1
                Loop While listSubscript_2 <= 9
                item = item.Replace("}", "")
                fonts1.Add(item)
            Next

            '*******************色の割り当て表解析とその色の抽出************
            If RTF.Contains("{\colortbl") Then
                'IndexOfは文字列a中にヒットした文字列のうち最左のものの開始インデックスを返す部分一致.値が見つからなかったときは-1が返る.
                Dim TMPStartInd As Integer = RTF.IndexOf("{\colortbl")
                ' TMPEndInd only works as a length when "{\colortbl" sits at index 0, directly
                ' after the removed font table.
                Dim TMPEndInd As Integer = RTF.IndexOf(";}")
                Dim targetList_1 = RTF.Substring(TMPStartInd, TMPEndInd + 1).Replace("{\colortbl ;", "")
                Dim tmpendRegex_1 As String = RTF.Substring(TMPStartInd, TMPEndInd + 2)

                Dim listCumSuffix_1() As String
                listCumSuffix_1 = targetList_1.Split(CChar(";"))
                Dim listSubscript2 As Integer = 0
                While listSubscript2 <= listCumSuffix_1.Count() - 2
                    '（何故か先頭と最後が空になる）
                    colors.Add(listCumSuffix_1(listSubscript2))
                    listSubscript2 = listSubscript2 + 1
                End While

                ' Index 0 is black and the table's entries start at 1, so "\c1" below selects the
                ' first colour written in the table.
                colors1.Add("rgb(0,0,0)")
                For Each item In colors
                    '色は3原色の強さが記録.\red255\green100\blue10に分割してパス.
                    item = item.Replace("\red", "")
                    item = item.Replace("\green", ",")
                    item = item.Replace("\blue", ",")
                    item = "rgb(" + item + ")"
                    colors1.Add(item)
                Next
                RTF = RTF.Replace(tmpendRegex_1, "")
            End If

            '行頭に\cpg932が現れない場合,というよりも\viewkind4より前の部分を削除
            Dim startRegex_2 As Integer
            ' Whatever remains between the tables and "\viewkind" is dropped, so the scan starts
            ' at the document body.
            startRegex_2 = RTF.IndexOf("\viewkind")
            RTF = RTF.Substring(startRegex_2, RTF.Length - startRegex_2)
            ' The text is HTML-encoded first, so what the user typed shows as text, not markup.
            RTF = RTF.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")

            'まだ分解されていない部分については文字列部として処理する.
            '""エスケープされたバックスラッシュはあとで元に戻す
            '削除するもの.
            While RTF.Contains("\\")
                ' Each While around a Replace runs once, because Replace covers every occurrence
                ' and the replacement cannot form a new match. The loops below that use
                ' replaceFirst go one occurrence per pass.
                RTF = RTF.Replace("\\", " ^^^")
            End While

            While RTF.Contains("\pard")
                ' "\pard" has to go before "\par" becomes a line break; otherwise it would leave a
                ' stray "d".
                RTF = RTF.Replace("\pard", "")
            End While

            While RTF.Contains("\rquote")
                RTF = RTF.Replace("\rquote", "'")
            End While

            While RTF.Contains("\par")

                ' There is no "\par}" case here; the brace after it is deleted with the others.
                RTF = replaceFirst(RTF, "\par", " " + vbNewLine)
            End While
            '文字列中のエスケープされたコントロール文字をデフォルト(非コントロール)文字と見分ける為に一時的に置き換え
            While RTF.Contains("\{")
                RTF = replaceFirst(RTF, "\{", " <<<<")
            End While

            While RTF.Contains("\}")
                RTF = replaceFirst(RTF, "\}", " >>>>")
            End While

            'ここで波線部(スコープの開始を表す)を削除し,スペースは
            While RTF.Contains("{")
                ' Unlike RTF_To_HTML_1, braces are deleted without a reset word, so formatting set
                ' inside a group stays in effect after the group closes.
                RTF = replaceFirst(RTF, "{", "")
            End While

            While RTF.Contains("}")
                RTF = replaceFirst(RTF, "}", "")
            End While

            '　後々HTML文字列に変換するのを容易にするための処理
            '\cf,\fsタグをそれぞれ\c,\zへ書き換え
            While RTF.Contains("\cf")
                ' As in RTF_To_HTML_1, the renames put the number at index 2 for the checkInt
                ' tests: "\cf2" becomes "\c2" and "\fs24" becomes "\z24".
                RTF = RTF.Replace("\cf", "\c")

            End While

            While RTF.Contains("\fs")
                RTF = RTF.Replace("\fs", "\z")
            End While

            Dim bool_bold As Boolean = False
            Dim bool_italic As Boolean = False
            ' Reads the first font entry unchecked, so the font table must have at least one
            ' entry.
            Dim family As String = fonts(0)
            Dim color As String = "rgb(0,0,0)"
            Dim fSize As Integer = 24
            Dim bool_UnderLine As Boolean = False
            Dim bool_StrikeThrough As Boolean = False
            Dim bool_super As Boolean = False
            Dim bool_sub As Boolean = False
            Dim backColor As String = "transparent"
            Dim bool_fragd As Boolean = False

            ' Words are extracted as in RTF_To_HTML_1. What differs is when a span is written and
            ' how numbers index the tables.
            While RTF.Contains("\")
                Dim bool_ContainsNoControlWords = True
                '\で始まるコントロールワードの開始インデックスまでのインデックス変数
                Dim TMPStartInd As Integer = RTF.IndexOf("\")
                'コントロールの終了インデックスまでのインデックス変数
                Dim TMPEndInd As Integer = RTF.IndexOf("\")
                Dim tmp As Integer = 1
                Dim sum = countChar("\", RTF)
                If sum > 1 Then
                    While RTF.Substring(TMPEndInd + 1, 1) <> "\" And RTF.Substring(TMPEndInd + 1, 1) <> " "
                        tmp = tmp + 1
                        TMPEndInd = TMPEndInd + 1
                    End While
                Else
                    Try
                        While RTF.Substring(TMPEndInd + 1, 1) <> " "
                            tmp = tmp + 1
                            TMPEndInd = TMPEndInd + 1
                        End While
                    Catch
                    End Try
                End If
                '\が現れる次の文字まで,もし\\以降であればスルー
                targetLine = RTF.Substring(TMPStartInd, tmp)
                Dim LineBreak
                Dim LineBreakIndex
                If sum > 1 Then
                    ' LineBreak is the word plus the one character after it; that character exists
                    ' because the scan stopped on a backslash or space. For the last backslash a
                    ' space is assumed, so the final word always writes a span.
                    LineBreak = RTF.Substring(RTF.IndexOf(targetLine), targetLine.Length + 1)
                    LineBreakIndex = LineBreak.Chars((LineBreak.Length - 1))
                Else
                    LineBreakIndex = " "
                End If

                ' A word followed by a space ends a run of control words, and its span carries the
                ' state set by this word and the ones before it. Any word qualifies, even one no
                ' branch matches. Example: "\b\i Hi" deletes "\b" after setting bold, then "\i"
                ' becomes a span with bold and italic ahead of " Hi".
                If LineBreakIndex = " " Or LineBreakIndex = vbNewLine Then
                    bool_ContainsNoControlWords = False
                End If


                If targetLine = "\b" Then
                    bool_bold = True
                    '"\ul"で下線の指定
                ElseIf targetLine = "\ul" Then
                    bool_UnderLine = True
                    '"\up"で指数の指定
                ElseIf targetLine = "\super" Or (targetLine.Contains("\up") And targetLine <> "\up0") Then
                    bool_super = True
                    bool_sub = False
                    '"\dn"でインデックスの指定
                ElseIf targetLine = "\sub" Or (targetLine.Contains("\dn") And targetLine <> "\dn0") Then
                    bool_sub = True
                    bool_super = False
                    '"\i"でイタリックの強制
                ElseIf targetLine = "\i" Then
                    bool_italic = True
                    '"\strike"で取り消し線の指定
                ElseIf targetLine = "\strike" Then
                    bool_StrikeThrough = True
                    '"\b0"でボールドの解除
                ElseIf targetLine = "\b0" Then
                    bool_bold = False
                    '"\ulnone"下線の解除
                ElseIf targetLine = "\ulnone" Then
                    bool_UnderLine = False
                    '"\nosupersub"で指数とインデックスの解除
                ElseIf targetLine = "\nosupersub" Then
                    bool_super = False
                    bool_sub = False
                    '"\up0"で指数検討
                ElseIf targetLine = "\up0" Then
                    bool_super = False
                    bool_sub = False
                    '"\dn0"で添字解除
                ElseIf targetLine = "\dn0" Then
                    bool_sub = False
                    '"\i0"でイタリックの解除
                ElseIf targetLine = "\i0" Then
                    bool_italic = False
                    '"\strike0"で取り消し線の解除
                ElseIf targetLine = "\strike0" Then
                    bool_StrikeThrough = False
                    'ここから特殊な制御
                ElseIf targetLine.Contains("\f") AndAlso checkInt(targetLine(2)) Then
                    '\f3\fcharset0などに一致.
                    '""フォント設定を取る操作""
                    Try


                        Dim ListSubscrpt As Integer = parser(targetLine)
                        ' "\f1" selects fonts1(1), the second entry in table order. An index past
                        ' the end leaves the family unchanged.
                        family = fonts1(ListSubscrpt)
                    Catch ex As Exception
                        '何もしない
                    End Try


                ElseIf targetLine.Contains("\highlight") AndAlso checkInt(targetLine(10)) Then
                    Dim num As Object = parser(targetLine)
                    ' num holds parser's digit string as an Object; late binding converts it for
                    ' the comparison and the index. "\highlight0" clears the highlight, and
                    ' "\highlight2" picks colors1(2).
                    If num <> 0 Then
                        Try
                            backColor = colors1(num)
                        Catch ex As Exception
                            backColor = "transparent"
                        End Try
                    Else
                        Try
                            backColor = "transparent"
                        Catch
                            backColor = "transparent"
                        End Try
                    End If

                ElseIf targetLine.Contains("\c") AndAlso checkInt(targetLine(2)) Then
                    Dim num As Integer = parser(targetLine)
                    ' "\c0" selects colors1(0), black, and "\c2" picks colors1(2). A missing table
                    ' or an index past the end gives black.
                    If num <> 0 Then
                        Try
                            color = colors1(num)
                        Catch
                            color = "rgb(0,0,0)"
                        End Try
                    Else
                        Try
                            color = colors1(0)
                        Catch
                            color = "rgb(0,0,0)"
                        End Try
                    End If

                ElseIf targetLine.Contains("\z") AndAlso checkInt(targetLine(2)) Then
                    ' "\z24" sets 24, which the span writes as 16.8px.
                    fSize = CInt(parser(targetLine))

                End If

                If bool_ContainsNoControlWords = False And bool_fragd = False Then
                    Dim style As String = ""
                    If bool_bold Then
                        style = style + "font-weight:bold;"
                    End If

                    If bool_super = True And bool_sub = False Then
                        style = style + "vertical-align:super;"
                    ElseIf bool_sub = True And bool_super = False Then
                        style = style + "vertical-align:sub;"
                    ElseIf bool_sub = False And bool_super = False Then
                        style = style + "vertical-align:baseline;"
                    End If

                    If bool_UnderLine = True And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: underline line-through;"
                    ElseIf bool_UnderLine = True And bool_StrikeThrough = False Then
                        style = style + "  text-decoration: underline;"
                    ElseIf bool_UnderLine = False And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: line-through;"
                    End If

                    If bool_italic Then
                        style = style + " font-style: italic;"
                    End If

                    ' Invariant culture keeps the decimal point as "." for the size on any locale.
                    Dim SpanElement As String = "<span style='" + "font-family:" + family + ";" + "font-size:" + (fSize * 0.7).ToString(Globalization.CultureInfo.InvariantCulture) + "px;" + "color:" + color + ";" + style + "background-color:" + backColor + "'>"
                    RTF = replaceFirst(RTF, targetLine, SpanElement)
                    bool_fragd = True
                ElseIf bool_ContainsNoControlWords = False And bool_fragd = True Then
                    Dim style As String = ""
                    If bool_bold Then
                        style = style + "font-weight:bold;"
                    End If

                    If bool_super = True And bool_sub = False Then
                        style = style + "vertical-align:super;"
                    ElseIf bool_sub = True And bool_super = False Then
                        style = style + "vertical-align:sub;"
                    ElseIf bool_sub = False And bool_super = False Then
                        style = style + "vertical-align:baseline;"
                    End If

                    If bool_UnderLine = True And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: underline line-through;"
                    ElseIf bool_UnderLine = True And bool_StrikeThrough = False Then
                        style = style + "  text-decoration: underline;"
                    ElseIf bool_UnderLine = False And bool_StrikeThrough = True Then
                        style = style + "  text-decoration: line-through;"
                    End If

                    If bool_italic Then
                        style = style + " font-style: italic;"
                    End If

                    ' The "</span>" in front closes the previous span, so only one span is open at
                    ' a time.
                    Dim SpanElement As String = "</span><span style='" + "font-family:" + family + ";" + "font-size:" + (fSize * 0.7).ToString(Globalization.CultureInfo.InvariantCulture) + "px;" + "color:" + color + ";" + style + "background-color:" + backColor + "'>"

                    RTF = replaceFirst(RTF, targetLine, SpanElement)
                Else
                    RTF = replaceFirst(RTF, targetLine, "")
                    'ここでコントロールワード以外であったならもう一度トレース行う.
                End If

            End While

            ' Each placeholder goes with the space put in front of it.
            While RTF.Contains(" >>>>")
                RTF = replaceFirst(RTF, " >>>>", "}")
            End While

            While RTF.Contains(" <<<<")
                RTF = replaceFirst(RTF, " <<<<", "{")
            End While

            ' Backslash placeholders come back only now, after the scan, so they are never read as
            ' control words.
            RTF = RTF.Replace(" ^^^", "\")

            ' Removes the delimiting space after each tag. User ">" is already "&gt;", so only
            ' generated tags match.
            RTF = RTF.Replace("> ", ">")

            ' Closes the last span. There is no wrapper element; the caller supplies one.
            RTF = RTF + "</span>"

            HTML_Text = HTML_Text + RTF
            If HTML_Text Is Nothing Then
                HTML_Text = ""
            End If

            Return HTML_Text


        End Function

        ''' <summary>
        ''' True when the single character passed converts with CInt, as a digit does.
        ''' </summary>
        Private Function checkInt(ByVal target As String)
            Try
                Dim tmp As Integer = CInt(target)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Keeps only the characters that convert to Integer, so "\c12" gives "12"; the result is a
        ''' String.
        ''' </summary>
        Private Function parser(ByVal element As String)
            Dim tmp As String = ""
            For i = 0 To element.Count - 1
                Dim bool As Boolean = False
                Try
                    Dim tmp1 As Integer
                    tmp1 = element.Substring(i, 1)
                    tmp = tmp + element.Substring(i, 1)
                Catch ex As Exception
                    bool = False
                End Try
            Next
            Return tmp
        End Function
        ''' <summary>
        ''' Counts by deleting one occurrence per pass; callers only compare the result with 1.
        ''' </summary>
        Private Function countChar(ByVal occ As String, ByVal target As String)
            Dim num As Integer = 0
            While target.Contains(occ)
                num = num + 1
                target = replaceFirst(target, occ, "")
            End While
            Return num
        End Function
        ''' <summary>
        ''' Replaces the first match only and returns the text unchanged when rep is absent, through
        ''' the Catch.
        ''' </summary>
        Private Function replaceFirst(ByVal targetText As String, ByVal rep As String, ByVal newtext As String)
            Try
                Dim loc As Integer = targetText.IndexOf(rep)
                Dim first As String = targetText.Substring(0, loc)
                Dim second As String = targetText.Substring(loc + rep.Length, targetText.Length - (loc + rep.Length))
                Return first + newtext + second
            Catch ex As Exception
                Return targetText
            End Try
        End Function
    End Class

    ''' <summary>
    ''' boxTranslator only wraps informationBoxToHTML.
    ''' </summary>
    Public Class boxTranslator
        ''' <summary>
        ''' informationBoxToHTML turns an InformationBox into one relatively positioned div. The div
        ''' holds an absolutely positioned pre for each text container and an img for each image
        ''' container.
        ''' </summary>
        Public Class informationBoxToHTML

            ''' <summary>
            ''' Expects the string form of a colour, such as "#FF336699". Anything ColorConverter
            ''' cannot parse falls back to "rgba(0,0,0,1)". The alpha byte is written as CSS's 0 to 1.
            ''' </summary>
            Private Function ColorStringToHTMLValue(ByVal col As String)
                Try


                    Dim CM As Color = System.Windows.Media.ColorConverter.ConvertFromString(col)
                    Dim tmps As String
                    ' Red, green and blue stay bytes from 0 to 255. Alpha is divided by 255 and
                    ' formatted with the invariant culture, so "#80FF0000" gives "rgba(255,0,0,"
                    ' followed by about 0.502.
                    tmps = "rgba(" + CM.R.ToString + "," + CM.G.ToString + "," + CM.B.ToString + "," + (CM.A / 255).ToString(Globalization.CultureInfo.InvariantCulture) + ")"
                    Return tmps
                Catch
                    Return "rgba(0,0,0,1)"
                End Try
            End Function

            ''' <summary>
            ''' Returns True only for a DrawingBrush whose Drawing is set. Nothing, solid colours
            ''' and every other brush give False, and callers then write a border colour for them.
            ''' </summary>
            Public Function determineTransparent(ByVal targetbrush As Brush)
                Dim transparent As Boolean = False
                Dim brush As DrawingBrush = TryCast(targetbrush, DrawingBrush)
                If brush IsNot Nothing Then
                    If brush.Drawing IsNot Nothing Then
                        transparent = True
                    End If
                End If
                Return transparent
            End Function

            ''' <summary>
            ''' Radii of 93 or more are written as "50%;", a corner radius of half the element's
            ''' size; smaller values stay in pixels, so 10 gives "10px;". The unit and semicolon are
            ''' included so callers append the result directly. Callers pass Double radii, which the
            ''' implicit conversion to Integer rounds.
            ''' </summary>
            Public Function radiusBalance(ByVal value As Integer)
                Dim tmps As String = "px;"
                If value >= 93 Then
                    tmps = "%;"
                    Return 50.ToString + tmps
                Else
                    tmps = "px;"
                    Return value.ToString + tmps
                End If
            End Function

            ''' <summary>
            ''' Builds the div's own style first, then appends every text container and after them
            ''' every image container. z-index values, not markup order, decide the stacking.
            ''' </summary>
            Public Function convert(ByVal target As InformationBox)
                ' BrushConverter gives each brush's string form, which ColorStringToHTMLValue
                ' parses back into a CSS colour.
                Dim tempConvert As New System.Windows.Media.BrushConverter
                Dim HTML_STR As String = "<div "
                Dim inlineSTYLEs As String = ""
                Dim borderwidth As String = "border-width:1px;"
                Dim styleContainer As String = ""

                ' The box gets a 1px solid border only when determineTransparent returns False;
                ' otherwise the div has no border at all.
                If determineTransparent(target.MainBorderBrush) = False Then
                    Dim tmps As String
                    tmps = ColorStringToHTMLValue(tempConvert.ConvertToString(target.MainBorderBrush))
                    inlineSTYLEs = inlineSTYLEs + "border-color:" + tmps + ";border-style:solid;border-width:1px;"
                End If
                ' position:relative makes the div the containing block for the absolutely
                ' positioned children, so their percentage sizes and offsets are measured against
                ' the box.
                inlineSTYLEs = inlineSTYLEs + "position:relative;"

                ' backgroundType is compared as a string. Any value other than "Color" or "Image"
                ' leaves the div without a background.
                If target.backgroundType = "Color" Then
                    '背景色が色の場合
                    Dim tmps As String
                    tmps = ColorStringToHTMLValue(tempConvert.ConvertToString(target.MainBackColor))
                    inlineSTYLEs = inlineSTYLEs + "background-color:" + tmps + ";"
                ElseIf target.backgroundType = "Image" Then
                    '背景色が画像の場合
                    ' The URL is the image source's string form, the file URI it was loaded from.
                    inlineSTYLEs = inlineSTYLEs + "background-image: url(" + target.MainBorderBackgroundImage.ImageSource.ToString + ");" + "background-size:100% 100%;background-repeat:no-repeat;"
                End If

                HTML_STR = HTML_STR + "style = '" + inlineSTYLEs + "'>"
                ' One converter serves every container because it keeps no state between calls.
                ' RTF_To_HTML_2 adds no wrapper, so the pre below is the only element around each
                ' container's spans.
                Dim rtfchecker As New HTMLConverter.RTF_To_HTML_2
                '最初にテキストコンテナを順に変換していく.
                For Each tc As InsertControls.TextContainer In target.TextContents
                    Dim styleforChild As String = ""
                    ' Sizes and offsets are fractions of the box: a container 150 wide at left 60
                    ' in a 600-wide box gets width 25% and left 10%.
                    Dim widthPercent As Double = ((tc.Width / target.width) * 100)
                    Dim heightPercent As Double = ((tc.Height / target.height) * 100)
                    Dim topPercent As Double = ((Canvas.GetTop(tc) / target.height) * 100)
                    Dim leftPercent As Double = ((Canvas.GetLeft(tc) / target.width) * 100)
                    ' The TextAlignment enum name, such as "Left" or "Center", is used as
                    ' text-align; CSS keywords are not case-sensitive.
                    Dim textAlign As String = tc.my_rtb_child.Document.TextAlignment.ToString

                    styleforChild = styleforChild + "width:" + widthPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;"
                    styleforChild = styleforChild + "height:" + heightPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;"
                    ' top is moved up 1.5 percentage points from the computed value, so a
                    ' container at 30% is placed at 28.5%. Images below get no such shift.
                    styleforChild = styleforChild + "position:absolute;top:" + (topPercent - 1.5).ToString(Globalization.CultureInfo.InvariantCulture) + "%;left:" + leftPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;z-index:" + tc.zIndex.ToString + ";"
                    ' A DrawingBrush with a drawing gives a transparent border colour, while
                    ' border style and widths are still written.
                    If determineTransparent(tc.BorderBrush) = False Then
                        Dim tmps = ColorStringToHTMLValue(tempConvert.ConvertToString(tc.BorderBrush))
                        styleforChild = styleforChild + "border-color:" + tmps + ";"
                    Else
                        styleforChild = styleforChild + "border-color:" + "transparent" + ";"
                    End If
                    styleforChild = styleforChild + "border-style:solid;"
                    '存在している場合のボーダーラインのスタイル設定
                    styleforChild = styleforChild + "border-top-width:" + tc.BorderThickness.Top.ToString + "px;"
                    styleforChild = styleforChild + "border-bottom-width:" + tc.BorderThickness.Bottom.ToString + "px;"
                    styleforChild = styleforChild + "border-left-width:" + tc.BorderThickness.Left.ToString + "px;"
                    styleforChild = styleforChild + "border-right-width:" + tc.BorderThickness.Right.ToString + "px;"
                    '丸み半径の設定
                    styleforChild = styleforChild + "border-top-left-radius:" + radiusBalance(tc.CornerRadius.TopLeft)
                    styleforChild = styleforChild + "border-top-right-radius:" + radiusBalance(tc.CornerRadius.TopRight)
                    styleforChild = styleforChild + "border-bottom-left-radius:" + radiusBalance(tc.CornerRadius.BottomLeft)
                    styleforChild = styleforChild + "border-bottom-right-radius:" + radiusBalance(tc.CornerRadius.BottomRight)
                    '背景色の設定
                    Dim tmp As String = ColorStringToHTMLValue(tempConvert.ConvertToString(tc.Background))
                    styleforChild = styleforChild + "background-color:" + tmp + ";"
                    '範囲外文字列をハイドする設定
                    styleforChild = styleforChild + "overflow: hidden;"
                    '文字の折り合い設定
                    Dim pre As String = "<pre style=" + """" + "padding-left:2px;word-wrap: break-word;text-align:" + textAlign + ";white-space:pre-line; " + styleforChild + """" + ">"
                    ' The pre style above uses white-space:pre-line, which keeps the line breaks
                    ' written for each \par but collapses runs of spaces; the container's own
                    ' style is appended inside the same double-quoted attribute.
                    pre = pre + rtfchecker.convert(tc.my_rtb_child.getRtf)
                    pre = pre + "</pre>"
                    HTML_STR = HTML_STR + pre
                Next

                ' Images are sized and placed like the text containers but without the top shift,
                ' and their border handling is the same.
                For Each imgc As InsertControls.ImageContainer In target.ImageContents
                    Dim styleforChild As String = ""
                    Dim widthPercent As Double = ((imgc.Width / target.width) * 100)
                    Dim heightPercent As Double = ((imgc.Height / target.height) * 100)
                    Dim topPercent As Double = ((Canvas.GetTop(imgc) / target.height) * 100)
                    Dim leftPercent As Double = ((Canvas.GetLeft(imgc) / target.width) * 100)
                    styleforChild = styleforChild + "width:" + widthPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;"
                    styleforChild = styleforChild + "height:" + heightPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;"
                    If determineTransparent(imgc.BorderBrush) = False Then
                        Dim tmps = ColorStringToHTMLValue(tempConvert.ConvertToString(imgc.BorderBrush))
                        styleforChild = styleforChild + "border-color:" + tmps + ";"
                    Else
                        styleforChild = styleforChild + "border-color:transparent;"
                    End If
                    styleforChild = styleforChild + "border-style:solid;"
                    '存在している場合のボーダーラインのスタイル設定
                    styleforChild = styleforChild + "border-top-width:" + imgc.BorderThickness.Top.ToString + "px;"
                    styleforChild = styleforChild + "border-bottom-width:" + imgc.BorderThickness.Bottom.ToString + "px;"
                    styleforChild = styleforChild + "border-left-width:" + imgc.BorderThickness.Left.ToString + "px;"
                    styleforChild = styleforChild + "border-right-width:" + imgc.BorderThickness.Right.ToString + "px;"
                    '丸み半径の設定
                    styleforChild = styleforChild + "border-top-left-radius:" + radiusBalance(imgc.CornerRadius.TopLeft)
                    styleforChild = styleforChild + "border-top-right-radius:" + radiusBalance(imgc.CornerRadius.TopRight)
                    styleforChild = styleforChild + "border-bottom-left-radius:" + radiusBalance(imgc.CornerRadius.BottomLeft)
                    styleforChild = styleforChild + "border-bottom-right-radius:" + radiusBalance(imgc.CornerRadius.BottomRight)
                    styleforChild = styleforChild + "position:absolute;top:" + topPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;left:" + leftPercent.ToString(Globalization.CultureInfo.InvariantCulture) + "%;z-index:" + imgc.zIndex.ToString + ";"

                    ' TryCast gives Nothing for a background that is not an ImageBrush, and the
                    ' next line reads its ImageSource. Every image container is therefore expected
                    ' to carry an ImageBrush background.
                    Dim tImgb As ImageBrush = TryCast(imgc.Background, ImageBrush)
                    'ImageBrushにブラシ部分をキャスト
                    Dim tImg As String = "<img src=" + """" + tImgb.ImageSource.ToString + """" + " style=" + """" + styleforChild + """" + ">"
                    HTML_STR = HTML_STR + tImg
                Next

                ' Closes the div; the whole box is returned as one string.
                HTML_STR = HTML_STR + "</div>"

                Return HTML_STR

            End Function


        End Class
    End Class


End Class
