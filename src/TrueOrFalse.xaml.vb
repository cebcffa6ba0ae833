' Backs an editor panel for a true/false question: a rich-text question box on the canvas, two
' radio buttons that set the answer, a label echoing it and a point value. loadTF fills the panel
' from a TrueOrFalseBackEnd and TFvalue builds one back, with the placeholder question stored as
' an empty string. answer holds the chosen button's text and stays empty until a button is picked
' or an answer is loaded.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports InsertControls
Public Class TrueOrFalse
    Public parentwindow As MainForm
    Public question As String = ""
    Public answer As String = ""
    Public point As Integer = 1
    Dim QuestionContainer As New TextContainer()
    ''' <summary>
    ''' 0 while the placeholder question is shown, 1 once it has been erased or a question has been
    ''' loaded.
    ''' </summary>
    Private clear = 0

    Public Sub setPoint(p As String)
        point = p
    End Sub
    ''' <summary>
    ''' Retargets every formatting tool on the parent window to the clicked container; parentwindow
    ''' must be set before any click.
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
        AddHandler QuestionContainer.my_rtb_child.PreviewMouseDown, AddressOf ClearQuestion
        AddHandler QuestionContainer.PreviewMouseDown, AddressOf setTextEditTarget
        tfcanvas.Children.Add(QuestionContainer)

        ' answer is still empty during construction, so the label always starts as "None".
        If (answer = "") Then
            answerDisplay.Content = "None"
        Else
            answerDisplay.Content = answer
        End If


    End Sub

    ''' <summary>
    ''' Only a non-empty question sets clear to 1; an empty answer string shows "None" in the label
    ''' and clears answer.
    ''' </summary>
    Public Sub loadTF(tf As TrueOrFalseBackEnd)
        Dim questionRtf As String = tf.questionString
        If questionRtf = "" Then
            QuestionContainer.my_rtb_child.setRtf("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}")

        Else
            clear = 1
            QuestionContainer.my_rtb_child.setRtf(questionRtf)
        End If

        If tf.answerString = "" Then
            answerDisplay.Content = "None"
            answer = ""
        Else
            answerDisplay.Content = tf.answerString
            answer = tf.answerString
        End If
        ' Radio buttons change only for "True" or "False"; any other answer leaves them as they
        ' were.
        setChecked(tf.answerString)
        point = tf.points
        pointBox.Text = tf.points
    End Sub
    Private Sub setChecked(answervalue As String)
        If answervalue = "True" Then
            true_radio.IsChecked = True
            false_radio.IsChecked = False
        ElseIf answervalue = "False" Then
            true_radio.IsChecked = False
            false_radio.IsChecked = True

        End If

    End Sub

    Public Function TFvalue() As TrueOrFalseBackEnd
        Dim TF As New TrueOrFalseBackEnd()

        ' Maps the unchanged placeholder RTF to an empty question string, which loadTF turns back
        ' into the placeholder.
        If QuestionContainer.my_rtb_child.getRtf() = "{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}}
{\colortbl ;\red0\green0\blue0;}
{\*\generator Msftedit 5.41.21.2510;}\viewkind4\uc1\pard\cf1\lang1033\f0\fs30 Click here to add question\par
}" Then
            TF.questionString = ""
        Else
            TF.questionString = QuestionContainer.my_rtb_child.getRtf()
        End If
        TF.answerString = answer
        TF.points = point
        Return TF
    End Function

    Private Sub ClearQuestion()
        If clear = 0 Then
            QuestionContainer.my_rtb_child.Document.Blocks.Clear()
            clear = 1
        End If
    End Sub

    ''' <summary>
    ''' Unparsable text, e.g. "" or "2.5", shows the error label and resets point to 1.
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
    ''' Takes the button's content as the answer on mouse down, before the button is checked;
    ''' setChecked recognises only "True" and "False", so the content must match them for a saved
    ''' answer to re-check its button on load.
    ''' </summary>
    Private Sub RadioButton_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim rd As RadioButton = TryCast(sender, RadioButton)
        answer = rd.Content
        answerDisplay.Content = rd.Content
    End Sub

    ''' <summary>
    ''' Does the same as the handler above, for the other radio button.
    ''' </summary>
    Private Sub RadioButton_PreviewMouseDown_1(sender As Object, e As MouseButtonEventArgs)
        Dim rd As RadioButton = TryCast(sender, RadioButton)
        answer = rd.Content
        answerDisplay.Content = rd.Content
    End Sub

    Private Sub RadioButton_Checked(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
