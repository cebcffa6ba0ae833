' Offers the named colors of System.Drawing.Color, plus a custom last row, in a combo box and
' paints the chosen one as the background of the selected text in the target container's rich text
' box. Rows are rebuilt into colList on load, and the drop-down handler indexes that list
' directly.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Imports System.Windows.Forms
Imports System.Drawing
Public Class FontHighlight
    Dim colorType As Type = GetType(System.Drawing.Color)

    ' Get an array of PropertyInfo objects.
    Dim propInfoList As Reflection.PropertyInfo() =
    colorType.GetProperties(Reflection.BindingFlags.DeclaredOnly Or
    Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)
    Dim colList As List(Of colText) = New List(Of colText)
    Private Class colText
        Property ColName1 As String
        Property ColName2 As String
        Property ColName3 As String
        Property ColName4 As String
        Property ColText As String
        Property ColExample As String
    End Class
    Property targetContainer As InsertControls.TextContainer = New InsertControls.TextContainer
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' A tab's content loads again on every return to it, so the list is built anew each time.
        colList = New List(Of colText)
        ' Each reflected color becomes a row whose four names all hold that color's name, with
        ' "Abcd" as example text.
        For Each info In propInfoList
            If Not info.Name Is "Transparent" Then
                Dim ct As colText = New colText
                Dim nm As String = info.Name
                If info.Name = "Transparent" Then nm = "None"
                ct.ColName1 = info.Name
                ct.ColName2 = info.Name
                ct.ColName3 = info.Name
                ct.ColName4 = info.Name
                ct.ColText = nm
                ct.ColExample = "Abcd"
                colList.Add(ct)
            Else

            End If
        Next
        ' The custom row sets ColText to "More Colors" and four differing names; because it is
        ' last, Count - 1 detects it.
        Dim cTCustomColor As colText = New colText
        cTCustomColor.ColName1 = "Red"
        cTCustomColor.ColName2 = "Green"
        cTCustomColor.ColName3 = "Blue"
        cTCustomColor.ColName4 = "MediumVioletRed"
        cTCustomColor.ColText = "More Colors"
        colList.Add(cTCustomColor)
        ' No row is removed here, so index 0 selects the first reflected color; selecting only
        ' marks the row, and nothing is painted until the drop-down closes.
        fontHighlighter.ItemsSource = colList
        fontHighlighter.SelectedIndex = 0

    End Sub
    Private Sub FontHighlighter_DropDownClosed(sender As Object, e As EventArgs)
        Dim targetFontHighlighter As System.Windows.Controls.ComboBox = DirectCast(sender, System.Windows.Controls.ComboBox)
        Dim converter As BrushConverter = New BrushConverter
        If (targetFontHighlighter.SelectedIndex = (colList.Count - 1)) Then
            Dim cdg As ColorDialog = New ColorDialog
            Dim getcol As DialogResult = cdg.ShowDialog
            If (getcol = DialogResult.OK) Then
                ' The hex format discards alpha, so R=0, G=0, B=255 becomes "#0000FF"; a cancelled
                ' dialog leaves the highlighting as it was.
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.BackgroundProperty, converter.ConvertFrom(String.Format("#{0:X2}{1:X2}{2:X2}", cdg.Color.R, cdg.Color.G, cdg.Color.B)))

            End If
        Else
            ' If the converter rejects the name or applying it fails, the selection falls back to
            ' a Transparent background, which clears the highlight.
            Try
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.BackgroundProperty, converter.ConvertFromString(colList(targetFontHighlighter.SelectedIndex).ColName1.ToString))
            Catch
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.BackgroundProperty, System.Windows.Media.Brushes.Transparent)
            End Try
        End If
    End Sub
End Class
