' Fills the ContainerBorderFormatter combo box with one entry per public static property declared
' on System.Drawing.Color, followed by a final "More Colors" entry. When the drop-down closes, the
' chosen entry is applied as targetContainer's BorderBrush. The handler finds entries by index in
' colList, so the list order must match the combo's items. The last index opens a color dialog. A
' name the brush converter cannot parse falls back to a dotted, tiled gray brush.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class BorderFormatter
    Private colorType As Type = GetType(System.Drawing.Color)
    Private propInfoList As System.Reflection.PropertyInfo() = colorType.GetProperties(Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.[Static] Or Reflection.BindingFlags.[Public])
    Private colList As New List(Of colText)
    ''' <summary>
    ''' Starts as a new Border that is in no visual tree, so brush changes show nowhere until a
    ''' caller assigns the border it wants formatted.
    ''' </summary>
    Public Property targetContainer As New Border
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' A tab's content loads again on every return to it, so the list is built anew each time.
        colList = New List(Of colText)

        For Each c In propInfoList
            ' Is compares references, and a reflected name is not this literal's string, so
            ' Transparent is listed, labelled None, and the selection handler draws it dotted.
            If c.Name Is "Transparent" Then

            Else
                Dim cText As New colText
                Dim textName As String = c.Name
                If c.Name = "Transparent" Then textName = "None"
                ' ColName1 is the only name field the selection handler reads; it converts it into
                ' the brush.
                cText.ColName1 = c.Name
                cText.ColName2 = c.Name
                cText.ColName3 = c.Name
                cText.ColName4 = c.Name
                cText.ColText = textName
                cText.ColExample = "Abcd"
                colList.Add(cText)
            End If
        Next
        Dim moreColor As New colText
        ' This entry's ColName1 is never converted, because selecting the last index opens the
        ' color dialog instead.
        moreColor.ColName1 = "#635e5e"
        moreColor.ColText = "More Colors"
        colList.Add(moreColor)

        ContainerBorderFormatter.ItemsSource = colList
        ' Selecting the first item here does not change the border; only DropDownClosed applies a
        ' brush.
        ContainerBorderFormatter.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Two 50-unit gray squares sit on opposite corners of a 100-unit drawing, and the drawing is
    ''' squeezed into an 8-unit absolute tile. Each square therefore covers about 4x4 units, and
    ''' repeating the tile gives a checkered, dotted-looking edge.
    ''' </summary>
    Public Sub dotted(targetBorder As Border)

        Dim converterRect As New RectConverter
        Dim myDrawingBrush As New DrawingBrush()
        Dim myDrawingGroup As New DrawingGroup()
        Dim MyGeometryDrawing As New GeometryDrawing()

        Dim myGeometryGroup As New GeometryGroup()
        Dim firstGeometry As New RectangleGeometry With {
                    .Rect = converterRect.ConvertFromString("0,0,50,50")
        }
        Dim secondGeometry As New RectangleGeometry With {
                    .Rect = converterRect.ConvertFromString("50,50,50,50")
        }
        myGeometryGroup.Children.Add(firstGeometry)
        myGeometryGroup.Children.Add(secondGeometry)

        MyGeometryDrawing.Brush = Brushes.Gray
        MyGeometryDrawing.Geometry = myGeometryGroup
        myDrawingGroup.Children.Add(MyGeometryDrawing)
        myDrawingBrush.Drawing = myDrawingGroup

        myDrawingBrush.Viewport = converterRect.ConvertFromString("0,0,8,8")
        myDrawingBrush.ViewportUnits = BrushMappingMode.Absolute
        myDrawingBrush.TileMode = TileMode.Tile
        targetBorder.BorderBrush = myDrawingBrush
    End Sub
    Private Sub ContainerBorderFormatter_DropDownClosed(sender As Object, e As EventArgs)

        Dim cb As ComboBox = CType(sender, ComboBox)

        Dim converter As New BrushConverter

        ' This relies on More Colors being appended last. If the dialog is cancelled, the border
        ' keeps its current brush.
        If cb.SelectedIndex = colList.Count - 1 Then
            Dim myColorDialog As New System.Windows.Forms.ColorDialog
            If myColorDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                targetContainer.BorderBrush = converter.ConvertFrom(ToHex(myColorDialog.Color))
            End If
        Else
            ' With no selection, SelectedIndex is -1, so colList(-1) throws. That error, like any
            ' name the converter rejects, ends in the Catch and draws the dotted border.
            Try
                If colList(cb.SelectedIndex).ColName1.ToString = "Transparent" Then
                    dotted(targetContainer)
                Else
                    targetContainer.BorderBrush = converter.ConvertFromString(colList(cb.SelectedIndex).ColName1.ToString)
                End If
            Catch
                dotted(targetContainer)

            End Try
        End If
    End Sub

    Private Function ToHex(color As System.Drawing.Color) As String
        ' Builds #AARRGGBB, the form BrushConverter reads. For example, alpha 255, red 0, green
        ' 128, blue 255 gives "#FF0080FF".
        Return "#" + color.A.ToString("X2") + color.R.ToString("X2") + color.G.ToString("X2") + color.B.ToString("X2")
    End Function

    Private Class colText

        Public Property ColName1 As String
        Public Property ColName2 As String
        Public Property ColName3 As String
        Public Property ColName4 As String
        Public Property ColText As String
        Public Property ColExample As String

    End Class
End Class
