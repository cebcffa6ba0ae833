' Editor view for an input-answer question: a rich text container on iacanvas holds the question,
' while text boxes hold the typed answer and the point value. The clear flag records whether the
' "Click here to add question" placeholder is still showing, so that the first click inside it
' wipes it only once. loadIA fills the view from an InputAnswerBackend, and IAvalue builds one
' back. parentwindow must be set before the container is clicked.
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class InputAnswer
    Public parentwindow As MainForm
    Public question As String = ""
    Public answer As String = ""
    Public point As Integer = 1
    Dim QuestionContainer As New InsertControls.TextContainer
    ''' <summary>
    ''' Holds 0 while the placeholder is showing and 1 once it has been cleared or a real question
    ''' has been loaded; ClearQuestion acts only at 0.
    ''' </summary>
    Dim clear = 0
    ''' <summary>
    ''' Points the main window's font, style, highlight, color, alignment, container and border
    ''' tools at the clicked container, so their edits apply to this question's text.
    ''' </summary>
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
    ''' <summary>
    ''' p is converted to Integer implicitly, so a non-numeric string throws here instead of falling
    ''' back to 1.
    ''' </summary>
    Sub setPoint(p As String)
        point = p
    End Sub
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        QuestionContainer.my_rtb_child.FontSize = 25
        Canvas.SetLeft(QuestionContainer, 10)
        Canvas.SetTop(QuestionContainer, 30)
        QuestionContainer.Width = 320
        QuestionContainer.Height = 200
        QuestionContainer.my_rtb_child.setTextEdit()
        AddHandler QuestionContainer.my_rtb_child.PreviewMouseDown, AddressOf ClearQuestion
        AddHandler QuestionContainer.PreviewMouseDown, AddressOf setTextEditTarget
        iacanvas.Children.Add(QuestionContainer)

        ' Field initializers have already run, so question and answer are still empty at this
        ' point and these checks show "None" and the placeholder.
        If answer = "" Then
            answerDisplay.Content = "None"
        Else
            answerDisplay.Content = answer
        End If

        If question = "" Then
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}")
        Else
            QuestionContainer.my_rtb_child.setRtf(question)
        End If


    End Sub
    ''' <summary>
    ''' Runs on every mouse press in the rich text box, but replaces the content with an empty
    ''' paragraph only on the first press while clear is 0.
    ''' </summary>
    Private Sub ClearQuestion()
        If (clear = 0) Then
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 \par
}")
            clear = 1
        End If
    End Sub

    ''' <summary>
    ''' For example, "12" sets point to 12, while "", "abc" or a value beyond Integer range makes
    ''' Parse throw, which shows the error label and resets point to 1.
    ''' </summary>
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

    Private Sub Answer_input_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        Dim input As TextBox = TryCast(sender, TextBox)
        answer = input.Text
        If answer = "" Then
            answerDisplay.Content = "None"
        Else
            answerDisplay.Content = answer
        End If
    End Sub

    Sub loadIA(ia As InputAnswerBackend)
        Dim incoming_string As String = ia.questionString
        If (incoming_string = "") Then
            ' A loaded question sets clear to 1 so that the next click does not erase it; an empty
            ' one restores the placeholder and re-arms the first-click clear.
            clear = 0
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}")
        Else
            clear = 1
            QuestionContainer.my_rtb_child.setRtf(incoming_string)
        End If
        If ia.answerString = "" Then
            answerDisplay.Content = "None"
            answer = ""
            answer_input.Text = ia.answerString
        Else
            answerDisplay.Content = ia.answerString
            answer = ia.answerString
            answer_input.Text = ia.answerString
        End If

        point = ia.points
        pointBox.Text = ia.points

    End Sub

    Function IAvalue() As InputAnswerBackend
        Dim IA As New InputAnswerBackend
        ' An exact match with the placeholder RTF is stored as an empty string, which loadIA turns
        ' back into the placeholder.
        If QuestionContainer.my_rtb_child.getRtf() = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}" Then
            IA.questionString = ""
        Else
            IA.questionString = QuestionContainer.my_rtb_child.getRtf()
        End If
        IA.answerString = answer
        IA.points = point

        Return IA
    End Function
    Private Sub Answer_input_TextChanged(sender As Object, e As TextChangedEventArgs) Handles answer_input.TextChanged

    End Sub
End Class
