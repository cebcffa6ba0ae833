' Editor view for a multiple-choice question: a rich text question container uses the same
' placeholder and first-click clearing as the input-answer editor, and a scrolling choiceHolder
' shows singleSelectItem rows. choiceStringList and flow.Children stay aligned by index, because
' add appends to both and setChecked finds a row by its list index. Each rebuild (respawnAll,
' shuffle) resets inner_circuit, clears both collections and re-adds the strings. That reassigns
' letter labels and re-marks the row whose text equals answerstring. loadMC and MCValue convert to
' and from MultipleChoiceBackEnd.
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' A StackPanel subclass used as the vertical container for the choice rows.
''' </summary>
Public Class choiceHolder
    Inherits StackPanel
    Private correct_answer As String = ""


End Class
Public Class MultipleChoice
    Public parentwindow As MainForm
    Public question As String = ""
    Public answer As String = ""
    Public point As Integer = 1
    Dim QuestionContainer As New InsertControls.TextContainer
    Dim clear = 0
    Dim flow As New choiceHolder
    Public answerstring = ""

    Dim identifier_letters = New String() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
    ''' <summary>
    ''' Counts the rows added since the last reset and sets the label of the next row.
    ''' </summary>
    Dim inner_circuit = 0
    ''' <summary>
    ''' Holds the label's cycle number; add recomputes it as Floor(inner_circuit / 26), and the
    ''' initializer gives 0.
    ''' </summary>
    Dim outer_circuit = inner_circuit / 26
    ''' <summary>
    ''' Holds the choice texts in row order, with "" for a row whose text has not been set.
    ''' </summary>
    Public choiceStringList As New List(Of String)

    ''' <summary>
    ''' Uses the same implicit String-to-Integer conversion as the point box, but non-numeric input
    ''' throws here.
    ''' </summary>
    Sub setPoint(p As String)
        point = p
    End Sub

    Private Sub setTextEditTarget(sender As Object, e As MouseButtonEventArgs)

        Dim ComingTextContainer As InsertControls.TextContainer = CType(sender, InsertControls.TextContainer)
        parentwindow.FontEditorMain.targetContainer = ComingTextContainer
        parentwindow.FontStyleEditorMain.targetContainer = ComingTextContainer
        parentwindow.HighLighter.targetContainer = ComingTextContainer
        parentwindow.ForePainter.targetContainer = ComingTextContainer
        parentwindow.TextAligner.targetContainer = ComingTextContainer
        parentwindow.containerManipulator.targetContainer = ComingTextContainer
        parentwindow.BorderAdjuster.targetContainer = ComingTextContainer
        parentwindow.borderFormat.targetContainer = ComingTextContainer

    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}")
        QuestionContainer.my_rtb_child.FontSize = 25
        Canvas.SetLeft(QuestionContainer, 10)
        Canvas.SetTop(QuestionContainer, 30)
        QuestionContainer.Width = 320
        QuestionContainer.Height = 200
        QuestionContainer.my_rtb_child.setTextEdit()
        AddHandler QuestionContainer.my_rtb_child.PreviewMouseDown, AddressOf ClearQuestion
        AddHandler QuestionContainer.PreviewMouseDown, AddressOf setTextEditTarget
        mccanvas.Children.Add(QuestionContainer)
        If answer = "" Then
            answerDisplay.Content = "None"
        Else
            answerDisplay.Content = answer
        End If

        'Setup the answer container and the choices container design
        choices_scroll.Content = flow
    End Sub
    Private Sub ClearQuestion()
        If (clear = 0) Then
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 \par
}")
            clear = 1
        End If
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim input As TextBox = TryCast(sender, TextBox)
        Try
            point = Integer.Parse(input.Text)
            errorlabel.Visibility = Visibility.Hidden
        Catch ex As Exception
            errorlabel.Visibility = Visibility.Visible
            errorlabel.Content = "Please enter a valid integer"
            point = 1
        End Try


    End Sub
    Sub setAnswer(a As String)
        answer = a
        answerDisplay.Content = a

    End Sub

    Sub setAnswerString(a As String)
        answerstring = a
    End Sub
    ''' <summary>
    ''' Row items call this with their index to keep the stored text in step; the index must already
    ''' exist in the list.
    ''' </summary>
    Sub changeChoiceString(range As Integer, changeString As String)
        choiceStringList(range) = changeString
    End Sub
    ''' <summary>
    ''' An empty string adds a row with no text, which can never be marked correct; otherwise the
    ''' row gets the text and is marked correct when the text equals answerstring.
    ''' </summary>
    Private Sub add(choicestring As String)
        Dim choiceStatus As Boolean = False
        Dim correctness As Boolean = False
        If (choicestring = "") Then
            choiceStatus = False
            choiceStringList.Add("")
        Else
            choiceStatus = True
            choiceStringList.Add(choicestring)
            If choicestring = answerstring Then
                correctness = True
            End If
        End If
        ' Labels run A to Z for the first 26 rows, then the cycle number is appended:
        ' inner_circuit 25 gives "Z", 26 gives "A1", 27 gives "B1" and 52 gives "A2".
        outer_circuit = Math.Floor(inner_circuit / 26)

        If outer_circuit = 0 Then


            Dim newchoice As New singleSelectItem(identifier_letters(inner_circuit Mod 26))
            newchoice.parentMc = Me
            If (choiceStatus = True) Then
                newchoice.setChoiceString(choicestring)
            End If
            If (correctness = True) Then
                newchoice.setAsCorrectAnswer(identifier_letters(inner_circuit Mod 26))
            End If

            inner_circuit += 1
            newchoice.myparentstackpanel = flow
            flow.Children.Add(newchoice)

        ElseIf outer_circuit > 0 Then


            ' Follows the same steps as the first branch, except that the label carries the cycle
            ' suffix.
            Dim newchoice As New singleSelectItem(identifier_letters(inner_circuit Mod 26) + outer_circuit.ToString)
            newchoice.parentMc = Me
            If (choiceStatus = True) Then
                newchoice.setChoiceString(choicestring)
            End If
            If (correctness = True) Then
                newchoice.setAsCorrectAnswer(identifier_letters(inner_circuit Mod 26) + outer_circuit.ToString)
            End If

            inner_circuit += 1
            newchoice.myparentstackpanel = flow
            flow.Children.Add(newchoice)
        End If

    End Sub

    Private Sub Button_Click(sender As Object, e As Windows.RoutedEventArgs)


        add("")


    End Sub
    ''' <summary>
    ''' Marks the row whose text first equals answerstring and passes answer to setAsCorrectAnswer;
    ''' it relies on row i of flow matching entry i of choiceStringList.
    ''' </summary>
    Public Sub setChecked()
        Dim overwriteIndex As Integer = 0
        For Each choice As String In choiceStringList
            If choice = answerstring Then
                overwriteIndex = choiceStringList.IndexOf(choice)
                Exit For
            End If
        Next
        Dim correctChoice As singleSelectItem = TryCast(flow.Children(overwriteIndex), singleSelectItem)
        correctChoice.setAsCorrectAnswer(answer)

    End Sub
    ''' <summary>
    ''' Removes only the string entry, leaving the rows in flow unchanged, and an out-of-range index
    ''' throws.
    ''' </summary>
    Sub removeChoice(target As Integer)
        choiceStringList.RemoveAt(target)

    End Sub
    ''' <summary>
    ''' Because choiceStringList is cleared before target_list is read, passing that same list
    ''' object leaves no choices.
    ''' </summary>
    Sub respawnAll(target_list As List(Of String))
        inner_circuit = 0
        flow.Children.Clear()
        choiceStringList.Clear()
        For index = 0 To target_list.Count - 1
            add(target_list(index))
        Next

    End Sub

    Private Sub Button_Click_1(sender As Object, e As Windows.RoutedEventArgs)
        shuffle()


    End Sub

    ''' <summary>
    ''' Rebuilds the rows in a randomized order, so labels are reassigned from A in the new order
    ''' and the correct row is found again by its text.
    ''' </summary>
    Private Sub shuffle()
        inner_circuit = 0
        flow.Children.Clear()
        Dim helper As New ListRandomizer(choiceStringList)
        Dim newlist As List(Of String) = helper.randomize()
        choiceStringList.Clear()
        For Each elem As String In newlist
            add(elem)
        Next

    End Sub
    Sub loadMC(mc As MultipleChoiceBackEnd)
        Dim incoming_string As String = mc.questionString
        ' Handles the question the same way loadIA does: a loaded question sets clear to 1, and an
        ' empty one restores the placeholder with clear at 0.
        If (incoming_string = "") Then
            clear = 0
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}")
        Else
            clear = 1
            QuestionContainer.my_rtb_child.setRtf(incoming_string)
        End If
        ' Gives both answer and answerstring the stored answerString before the rows are rebuilt,
        ' so add can re-mark the correct row.
        If mc.answerString = "" Then
            answerDisplay.Content = "None"
            answerstring = ""
            answer = ""
        Else
            answerDisplay.Content = mc.answerString
            answer = mc.answerString
            answerstring = mc.answerString
        End If
        'load choices here
        respawnAll(mc.choiceStringList)
        point = mc.points
        pointBox.Text = mc.points
    End Sub

    Function MCValue() As MultipleChoiceBackEnd
        Dim mc As New MultipleChoiceBackEnd
        ' An unchanged placeholder is saved as an empty question string.
        If QuestionContainer.my_rtb_child.getRtf() = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}" Then
            mc.questionString = ""
        Else
            mc.questionString = QuestionContainer.my_rtb_child.getRtf()
        End If
        mc.answerString = answerstring
        mc.points = point
        mc.answer = answer

        ' Assigns the list by reference, so later edits in this editor also change the returned
        ' object's list.
        mc.choiceStringList = choiceStringList

        Return mc
    End Function
End Class
