' Edits one choice row of a single-answer question held in parentMc: a radio button labelled with
' the identifier given to the constructor, and a text box for the choice text. Ticking the button
' makes that identifier and text the parent's answer. Typing reports the text back by the row's
' index in myparentstackpanel. Deleting a row has the parent rebuild every row from the remaining
' strings.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class singleSelectItem
    Dim choiceString As String = ""
    Public parentMc As MultipleChoice
    Public myparentstackpanel As StackPanel
    Public checkState = False
    ''' <summary>
    ''' 0 while the box still shows its starting text; the first focus clears it, and
    ''' setChoiceString sets 1 so that loaded text survives focus.
    ''' </summary>
    Dim clear = 0
    Sub New(choice_identifier As String)
        MyBase.New()
        ' This call is required by the designer.
        InitializeComponent()
        choice_pick.Content = choice_identifier
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Sub setChecked()
        checkState = True
        choice_pick.IsChecked = True

    End Sub
    Private Sub RadioButton_Checked(sender As Object, e As RoutedEventArgs)
        Dim rb As RadioButton = TryCast(sender, RadioButton)
        parentMc.setAnswer(rb.Content)
        parentMc.setAnswerString(select_string.Text)
        checkState = True
    End Sub
    Sub setAsCorrectAnswer(cid As String)
        parentMc.setAnswer(cid)
        ' Setting IsChecked raises Checked only if the button was not already ticked, and that
        ' handler then also passes the current text as the answer string.
        checkState = True
        choice_pick.IsChecked = True
    End Sub

    Sub setChoiceString(cstring As String)
        choiceString = cstring
        select_string.Text = ""
        select_string.Text = cstring
        select_string.Foreground = Brushes.Black
        clear = 1


    End Sub
    Private Sub Select_string_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        Try
            Dim pe As TextBox = TryCast(sender, TextBox)
            choiceString = pe.Text
            Dim ind = myparentstackpanel.Children.IndexOf(Me)
            parentMc.changeChoiceString(ind, choiceString)
            ' The ticked row's text is the answer text, so it follows the typing.
            If choice_pick.IsChecked Then parentMc.setAnswerString(choiceString)
        Catch ex As Exception

        End Try

    End Sub


    Private Sub Select_string_GotFocus(sender As Object, e As RoutedEventArgs)
        If clear = 0 Then
            Dim choiceBox = TryCast(sender, TextBox)

            choiceBox.Text = ""
            choiceBox.Foreground = Brushes.Black
            clear = 1

        End If
    End Sub

    Private Sub selfDestruct()
        ' The index is read while the row is still in the panel, and the copied strings stay the
        ' same even if respawnAll changes the parent's list.
        Dim index = myparentstackpanel.Children.IndexOf(Me)
        parentMc.removeChoice(index)
        Dim tempstringlist As New List(Of String)
        For i = 0 To parentMc.choiceStringList.Count - 1
            tempstringlist.Add(parentMc.choiceStringList(i))
        Next
        parentMc.respawnAll(tempstringlist)


    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        selfDestruct()
    End Sub

    Private Sub Select_string_TextChanged(sender As Object, e As TextChangedEventArgs) Handles select_string.TextChanged

    End Sub
End Class
