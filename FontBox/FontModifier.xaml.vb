Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
''' <summary>
''' Font family and size picker. Each list applies to the selection in the rich text box that
''' targetContainer holds as its Child.
''' </summary>
Public Class FontModifier
    ''' <summary>
    ''' A text container of the program; typed Border since this library can't see the program.
    ''' </summary>
    Public Property targetContainer As Border
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        fontFamilyBox.ItemsSource = Fonts.SystemFontFamilies.OrderBy(Function(f) f.Source)
        fontSizeBox.ItemsSource = New Double() {8, 9, 10, 11, 12, 14, 16, 18, 20, 24, 28, 36, 48, 72}
    End Sub
    Private Sub FontFamilyBox_DropDownClosed(sender As Object, e As EventArgs)
        applyToSelection(TextElement.FontFamilyProperty, fontFamilyBox.SelectedItem)
    End Sub
    Private Sub FontSizeBox_DropDownClosed(sender As Object, e As EventArgs)
        applyToSelection(TextElement.FontSizeProperty, fontSizeBox.SelectedItem)
    End Sub
    ''' <summary>
    ''' With no target or nothing picked the selection stays as it is.
    ''' </summary>
    Private Sub applyToSelection(textProperty As DependencyProperty, value As Object)
        Try
            DirectCast(targetContainer.Child, RichTextBox).Selection.ApplyPropertyValue(textProperty, value)
        Catch
        End Try
    End Sub
End Class
