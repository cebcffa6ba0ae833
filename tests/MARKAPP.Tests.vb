Imports System.Xml
Imports MARK_APP
Imports Xunit

''' <summary>
''' The preview job: text containers go through RTF_To_HTML_2 with the RichEdit RTF that
''' FormatChanger gives, and box borders through radiusBalance.
''' </summary>
Public Class PreviewTests
    Private Const Header As String = "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1033{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}{\f1\fnil\fcharset0 Arial;}}" & vbCrLf &
        "{\colortbl ;\red0\green0\blue0;\red255\green0\blue0;}" & vbCrLf &
        "{\*\generator Riched20 10.0.19041}\viewkind4\uc1" & vbCrLf

    <Fact>
    Public Sub ConvertStylesEachRunFromTheFontAndColourTables()
        Dim html As String = New HTMLConverter.RTF_To_HTML_2().convert(
            Header & "\pard\cf1\f0\fs40 Plain \cf2\b\f1 Bold red\b0\par" & vbCrLf & "}" & vbCrLf)
        Assert.Contains("<span style='font-family:Segoe UI;font-size:28px;color:rgb(0,0,0);vertical-align:baseline;background-color:transparent'>Plain ", html)
        Assert.Contains("<span style='font-family:Arial;font-size:28px;color:rgb(255,0,0);font-weight:bold;vertical-align:baseline;background-color:transparent'>Bold red</span>", html)
        Assert.EndsWith("</span>", html)
        Assert.DoesNotContain("\", html)
    End Sub

    ''' <summary>
    ''' Both converters (the older one makes a run only at \ltrch): typed markup and escaped
    ''' characters come out as text, \up0 ends the superscript, and \fs25 gives 17.5px.
    ''' </summary>
    <Theory>
    <InlineData(False, "\pard\cf1\f0\fs25 a<i>&\{b\}c\\d\up6 x\up0 z\par")>
    <InlineData(True, "\pard\f0\fs25\ltrch a<i>&\{b\}c\\d\up6\ltrch x\up0\ltrch z\par")>
    Public Sub ConvertWritesTypedTextAsTextAndEndsSuperscriptAtUp0(older As Boolean, body As String)
        Dim rtf As String = Header & body & vbCrLf & "}" & vbCrLf
        Dim html As String = If(older, New HTMLConverter.RTF_To_HTML_1().convert(rtf), New HTMLConverter.RTF_To_HTML_2().convert(rtf))
        Dim run = Function(align As String, text As String) "<span style='font-family:Segoe UI;font-size:17.5px;color:rgb(0,0,0);vertical-align:" & align & ";background-color:transparent'>" & text
        Assert.Contains(run("baseline", "a&lt;i&gt;&amp;{b}c\d</span>") & run("super", "x</span>") & run("baseline", "z"), html)
    End Sub

    <Fact>
    Public Sub RadiusBalanceRoundsFullyFrom93()
        Dim box As New HTMLConverter.boxTranslator.informationBoxToHTML()
        Assert.Equal("92px;", CStr(box.radiusBalance(92)))
        Assert.Equal("50%;", CStr(box.radiusBalance(93)))
    End Sub
End Class

''' <summary>
''' The box menu's Copy: copyBox puts each question box on the clipboard as standalone XML that
''' pasteBox tells apart by BoxType; Structure.xml nests the fragment form.
''' </summary>
Public Class BoxCopyTests
    Private Shared Function Load(xml As String) As XmlElement
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Return doc.DocumentElement
    End Function

    <Fact>
    Public Sub CopyWritesEachQuestionKindWithItsValues()
        Dim converter As New XMLConverter()
        Dim tf = Load(converter.convertTrueOrFalseToXML(New TrueOrFalseBackEnd With {.questionString = "q<1>", .answerString = "True", .points = 3}, True))
        Assert.Equal("TrueOrFalse", tf("BoxType").InnerText)
        Assert.Equal("q<1>", tf("QuestionString").InnerText)
        Assert.Equal("True", tf("AnswerString").InnerText)
        Assert.Equal("3", tf("Points").InnerText)

        Dim mcBox As New MultipleChoiceBackEnd With {.answerString = "b & c", .answer = "B"}
        mcBox.choiceStringList = New List(Of String) From {"a", "b & c"}
        Dim mc = Load(converter.convertMultipleChoiceToXML(mcBox, True))
        Assert.Equal("MultipleChoice", mc("BoxType").InnerText)
        Assert.Equal("B", mc("Answer").InnerText)
        Assert.Equal({"a", "b & c"}, mc("Choices").ChildNodes.Cast(Of XmlNode).Select(Function(n) n.InnerText))

        Dim mrBox As New MultipleResponseBackend()
        mrBox.choiceStringList.Add(New MultipleResponseBackend.response("x", True))
        mrBox.choiceStringList.Add(New MultipleResponseBackend.response("y", False))
        Dim mr = Load(converter.convertMultipleResponseToXML(mrBox, True))
        Assert.Equal("MultipleResponse", mr("BoxType").InnerText)
        Assert.Equal({"xTrue", "yFalse"}, mr("Choices").ChildNodes.Cast(Of XmlNode).Select(Function(n) n.InnerText))

        Dim ia = Load(converter.convertInputAnswerToXML(New InputAnswerBackend With {.answerString = "42", .points = 2}, True))
        Assert.Equal("InputAnswer", ia("BoxType").InnerText)
        Assert.Equal("42", ia("AnswerString").InnerText)
    End Sub

    <Fact>
    Public Sub StandaloneKeepsTheDeclarationAndFragmentDropsIt()
        Dim box As New InputAnswerBackend With {.questionString = "<b>"}
        Dim converter As New XMLConverter()
        Dim standalone As String = converter.convertInputAnswerToXML(box, True)
        Dim fragment As String = converter.convertInputAnswerToXML(box, False)
        Assert.StartsWith("<?xml", standalone)
        Assert.StartsWith("<QuestionBox>", fragment)
        Assert.Contains("<QuestionString>&lt;b&gt;</QuestionString>", fragment)
    End Sub
End Class

''' <summary>
''' The Shuffle buttons of the choice editors: ListRandomizer returns a new order of the same
''' choices and leaves the editor's own list for it to clear.
''' </summary>
Public Class ShuffleTests
    <Fact>
    Public Sub RandomizeReturnsAPermutationAndLeavesTheInputAlone()
        Dim choices As New List(Of String) From {"a", "b", "b", "c", "d"}
        Dim shuffled As List(Of String) = New ListRandomizer(choices).randomize()
        Assert.NotSame(choices, shuffled)
        Assert.Equal({"a", "b", "b", "c", "d"}, choices)
        Assert.Equal(choices.OrderBy(Function(c) c), shuffled.OrderBy(Function(c) c))
    End Sub
End Class
