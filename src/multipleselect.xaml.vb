' Edits one choice row of a multiple-response question held in parentMr, keeping
' parentMr.answersList in step with the row's text while its checkbox is ticked. The row's
' position in myparentstackpanel serves as its index into the parent's choice lists, so rows must
' sit in the panel in the same order as those lists.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class MultipleSelect
    Dim choiceString As String = ""

    Public parentMr As MultipleResponse
    Public myparentstackpanel As StackPanel
    Public checkState = False
    Private Sub Select_string_PreviewKeyUp(sender As Object, e As KeyEventArgs)
        Try
            Dim pe As TextBox = TryCast(sender, TextBox)
            If checkState = True Then
                ' The old text finds the answer before choiceString is overwritten. With duplicate
                ' answer texts the first match is replaced, and if none is found, the assignment
                ' throws and the catch skips the rest of the update.
                Dim ind = parentMr.answersList.IndexOf(choiceString)
                parentMr.answersList(ind) = pe.Text

            End If
            choiceString = pe.Text
            Dim ind2 = myparentstackpanel.Children.IndexOf(Me)
            parentMr.changeChoiceString(ind2, choiceString)
        Catch ex As Exception

        End Try

    End Sub
    Sub setChecked()
        checkState = True
        check_state.IsChecked = True

    End Sub

    Sub setStringValue(val As String)
        select_string.Text = val
        choiceString = val

    End Sub

    Private Sub Select_string_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub selfDestruct()
        ' The panel index is read before the row is removed, since IndexOf would give -1
        ' afterwards.
        parentMr.choiceStringList.RemoveAt(myparentstackpanel.Children.IndexOf(Me))
        myparentstackpanel.Children.Remove(Me)
        If checkState = True Then
            parentMr.answersList.Remove(choiceString)
        End If

    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        selfDestruct()
    End Sub

    ''' <summary>
    ''' Click runs once the checkbox has toggled itself, by mouse or keyboard. checkState flips here
    ''' so that it mirrors the tick.
    ''' </summary>
    Private Sub CheckBox_Click(sender As Object, e As RoutedEventArgs)
        If checkState = True Then
            parentMr.answersList.Remove(choiceString)
            checkState = False
        ElseIf checkState = False Then
            parentMr.answersList.Add(choiceString)
            checkState = True
        End If
    End Sub
End Class
