' Lists the named colors of System.Drawing.Color in a combo box, with a custom row last, and
' applies the chosen one as the foreground of the selection in the target container's rich text
' box. The load handler builds colList and the drop-down handler reads it by index, so a load must
' have run first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media


Imports System.Windows.Forms
Public Class FontColorPainter

    ''' <summary>
    ''' Reflecting the public static properties declared on the color type gives one property per
    ''' named color, and their order sets the row positions.
    ''' </summary>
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
        ' The custom row goes last, where the drop-down handler finds it at Count - 1; it sets
        ' ColExample but leaves ColText unset.
        Dim cTCustomColor As colText = New colText
        cTCustomColor.ColName1 = "Black"
        cTCustomColor.ColName2 = "Green"
        cTCustomColor.ColName3 = "Blue"
        cTCustomColor.ColName4 = "MediumVioletRed"
        cTCustomColor.ColExample = "More Colors"
        colList.Add(cTCustomColor)
        ' Dropping the first reflected row shifts every later index down by one, so index 7 below
        ' names the row that was at 8.
        colList.RemoveAt(0)
        fontPainter.ItemsSource = colList
        fontPainter.SelectedIndex = 7


    End Sub
    Private Sub FontPainter_DropDownClosed(sender As Object, e As EventArgs)
        Dim targetFontPainter As System.Windows.Controls.ComboBox = DirectCast(sender, System.Windows.Controls.ComboBox)
        Dim converter As BrushConverter = New BrushConverter
        ' This runs on every close, even without a new choice, so the current row is applied
        ' again; only the last row opens the color dialog.
        If (targetFontPainter.SelectedIndex = (colList.Count - 1)) Then
            Dim cdg As ColorDialog = New ColorDialog
            Dim getcol As DialogResult = cdg.ShowDialog
            If (getcol = DialogResult.OK) Then
                ' Only red, green and blue are formatted, so alpha is dropped: R=255, G=128, B=0
                ' gives "#FF8000"; cancelling changes nothing.
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, converter.ConvertFrom(String.Format("#{0:X2}{1:X2}{2:X2}", cdg.Color.R, cdg.Color.G, cdg.Color.B)))
            End If
        Else
            Try
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, converter.ConvertFromString(colList(targetFontPainter.SelectedIndex).ColName1.ToString))
            Catch
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, System.Windows.Media.Brushes.Transparent)
            End Try
        End If
    End Sub
End Class
