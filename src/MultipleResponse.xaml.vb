' Backs an editor panel for a multiple-response question: a rich-text question box placed on the
' canvas, a stack of choice controls, and a point value. Choice text lives in choiceStringList,
' kept in the same order as the controls in flow, while answersList holds the text of each correct
' choice. loadMR fills the panel from a MultipleResponseBackend and MRValue builds one back, with
' the placeholder question turned into an empty string and back again. The clear flag records
' whether the placeholder is still showing, so the first click in the question box erases it only
' once.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports InsertControls
Public Class MultipleResponse
    Public parentwindow As MainForm
    Public question As String = ""
    Public point As Integer = 1
    Dim QuestionContainer As New TextContainer()
    ''' <summary>
    ''' 0 while the placeholder question is shown, 1 once it has been erased or real question text
    ''' has been loaded.
    ''' </summary>
    Dim clear = 0
    Dim flow As New choiceHolder()
    Public Sub setPoint(p As String)
        point = p
    End Sub
    ''' <summary>
    ''' Points every formatting tool on the parent window at the clicked container, so toolbar edits
    ''' apply to this question box; parentwindow must be set before any click.
    ''' </summary>
    Private Sub setTextEditTarget(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim a As TextContainer = sender
        parentwindow.FontEditorMain.targetContainer = a
        parentwindow.FontStyleEditorMain.targetContainer = a
        parentwindow.HighLighter.targetContainer = a
        parentwindow.ForePainter.targetContainer = a
        parentwindow.TextAligner.targetContainer = a
        parentwindow.containerManipulator.targetContainer = a
        parentwindow.BorderAdjuster.targetContainer = a
        parentwindow.borderFormat.targetContainer = a
    End Sub
    Public Sub New()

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
        ' Both handlers use the tunnelling preview event, so they run before the text box itself
        ' handles the click.
        AddHandler QuestionContainer.my_rtb_child.PreviewMouseDown, AddressOf ClearQuestion
        AddHandler QuestionContainer.PreviewMouseDown, AddressOf setTextEditTarget
        mrcanvas.Children.Add(QuestionContainer)
        choices_scroll.Content = flow

    End Sub

    ''' <summary>
    ''' Empties the document only on the first click while clear is 0; later clicks leave typed text
    ''' alone.
    ''' </summary>
    Private Sub ClearQuestion()
        If clear = 0 Then
            QuestionContainer.my_rtb_child.Document.Blocks.Clear()
            clear = 1
        End If
    End Sub
    ''' <summary>
    ''' Any text that does not parse as an Integer, e.g. "3a" or an empty box, shows the error and
    ''' resets point to 1 rather than keeping the last valid value.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim t As TextBox = TryCast(sender, TextBox)
        Try
            point = Integer.Parse(t.Text)
            errorlabel.Visibility = Visibility.Hidden

        Catch ex As Exception
            errorlabel.Visibility = Visibility.Visible
            errorlabel.Content = "Please enter a valid integer"
            point = 1

        End Try
    End Sub

    ''' <summary>
    ''' Adds an empty entry beside the new control so that choiceStringList stays index-aligned with
    ''' flow's children.
    ''' </summary>
    Private Sub addSelection()
        Dim newSelection As New MultipleSelect
        newSelection.parentMr = Me
        newSelection.myparentstackpanel = flow
        choiceStringList.Add("")
        flow.Children.Add(newSelection)
    End Sub


    ''' <summary>
    ''' Replaces the text at the given index; range must be a valid index into choiceStringList or
    ''' the list throws.
    ''' </summary>
    Public Sub changeChoiceString(range As Integer, changeString As String)
        choiceStringList(range) = changeString

    End Sub
    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)


        shuffle()
    End Sub
    ''' <summary>
    ''' Builds a choice control with the given text and pre-checks it when that text appears in
    ''' answersList, then appends both the text and the control so they stay aligned.
    ''' </summary>
    Public Sub addSelectionWithValue(val As String)
        Dim newSelection As New MultipleSelect
        newSelection.parentMr = Me
        newSelection.myparentstackpanel = flow
        newSelection.setStringValue(val)
        Dim check As Boolean = False
        For Each ch As String In answersList
            If ch = val Then
                check = True
            End If
        Next
        If check Then
            newSelection.setChecked()
        End If
        choiceStringList.Add(val)

        flow.Children.Add(newSelection)
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        addSelection()
    End Sub

    ''' <summary>
    ''' Rebuilds the choices in random order: the randomized list is obtained before
    ''' choiceStringList is cleared, and each choice is re-added through addSelectionWithValue,
    ''' which restores its check mark from answersList by matching text.
    ''' </summary>
    Public Sub shuffle()
        flow.Children.Clear()

        Dim randomizer As New ListRandomizer(choiceStringList)
        Dim ranList As List(Of String)
        ranList = randomizer.randomize()
        choiceStringList.Clear()
        For Each ch As String In ranList
            addSelectionWithValue(ch)
        Next
    End Sub

    Public answersList As New List(Of String)
    Public choiceStringList As New List(Of String)
    ''' <summary>
    ''' Shows the correct answers joined by commas, e.g. answersList {"A","C"} gives "A,C", or "No
    ''' Answers" when the list is empty.
    ''' </summary>
    Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        If answersList.Count = 0 Then
            MessageBox.Show("No Answers")
        Else
            Dim str As String = ""
            For i As Integer = 0 To answersList.Count - 1
                If i = answersList.Count - 1 Then
                    str += answersList(i)
                Else
                    str += answersList(i) + ","
                End If

            Next
            MessageBox.Show(str)
        End If
    End Sub

    Public Sub loadMR(mr As MultipleResponseBackend)
        Dim quFromMR As String = mr.questionString
        ' clear is set to match what is loaded, so a real question is not erased by the first
        ' click while the placeholder still is.
        If quFromMR = "" Then
            clear = 0
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}")

        Else
            clear = 1
            QuestionContainer.my_rtb_child.setRtf(quFromMR)
        End If
        ' answersList is emptied and then filled choice by choice, each checked choice added just
        ' before its control is created, so addSelectionWithValue sees it and checks the box.
        flow.Children.Clear()
        choiceStringList.Clear()
        answersList.Clear()

        For Each ch As MultipleResponseBackend.response In mr.choiceStringList
            If ch.checked Then
                answersList.Add(ch.choiceString)
            End If
            addSelectionWithValue(ch.choiceString)
        Next
        point = mr.points
        pointBox.Text = mr.points
    End Sub



    Public Function MRValue() As MultipleResponseBackend
        Dim mr As New MultipleResponseBackend()

        ' The question is stored as empty when the box still holds the exact placeholder RTF.
        If QuestionContainer.my_rtb_child.getRtf() = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}" Then
            mr.questionString = ""
        Else
            mr.questionString = QuestionContainer.my_rtb_child.getRtf()
        End If
        mr.points = point
        ' Each choice is marked checked when its text is in answersList; two choices with the same
        ' text, e.g. "A" twice with "A" an answer, both come out checked.
        Dim r As New List(Of MultipleResponseBackend.response)
        For Each ch As String In choiceStringList
            r.Add(New MultipleResponseBackend.response(ch, checkifexist(ch)))
        Next
        mr.choiceStringList = r

        Return mr
    End Function

    ''' <summary>
    ''' Scans the whole list and returns True if any entry equals choice exactly; an empty
    ''' answersList gives False.
    ''' </summary>
    Private Function checkifexist(choice As String) As Boolean
        Dim retbool As Boolean = False
        For Each ch As String In answersList
            If choice = ch Then
                retbool = True

            End If
        Next
        Return retbool
    End Function
End Class
