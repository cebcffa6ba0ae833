' Fills a colour drop-down with the named colours of System.Drawing.Color and paints the
' background of targetContainer with the one picked. The list is rebuilt on each load and ends
' with a "More Colors" entry. Closing the drop-down on that entry opens a Windows Forms colour
' dialog, whose choice ToHex turns into a hex string. The drop-down's index is used directly as an
' index into colList, so the two must stay in the same order.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class ContainerFormatter
    Dim colorType As Type = GetType(System.Drawing.Color)
    ''' <summary>
    ''' The static public properties declared on Color are its named colours; this reflection runs
    ''' once per instance, while colList is refilled on every load.
    ''' </summary>
    Dim propInfoList As PropertyInfo() = colorType.GetProperties(BindingFlags.Static Or BindingFlags.DeclaredOnly Or BindingFlags.Public)
    Dim colList As New List(Of colText)
    ''' <summary>
    ''' One drop-down row: each ColName field holds the same colour name, ColText is the label and
    ''' ColExample the sample text.
    ''' </summary>
    Private Class colText
        Public Property ColName1 As String
        Public Property ColName2 As String
        Public Property ColName3 As String
        Public Property ColName4 As String
        Public Property ColText As String
        Public Property ColExample As String
    End Class


    Public Property targetContainer As New Border
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' A tab's content loads again on every return to it, so the list is built anew each time.
        colList = New List(Of colText)

        For Each prop As PropertyInfo In propInfoList
            If Not prop.Name Is "Transparent" Then
                Dim cText As New colText
                Dim textName As String = prop.Name
                If prop.Name = "Transparent" Then
                    textName = "None"
                End If
                cText.ColName1 = prop.Name
                cText.ColName2 = prop.Name
                cText.ColName3 = prop.Name
                cText.ColName4 = prop.Name
                cText.ColText = textName
                cText.ColExample = "Abcd"
                colList.Add(cText)
            End If

        Next
        ' Added last so that its index is colList.Count - 1, which DropDownClosed tests to open
        ' the dialog; that branch comes first, so its ColName1 is never converted.
        Dim moreColor As New colText
        moreColor.ColName1 = "Transparent"
        moreColor.ColText = "More Colors"
        colList.Add(moreColor)
        ContainerBackgroundFormatter.ItemsSource = colList

        ContainerBackgroundFormatter.SelectedIndex = 0
    End Sub



    Private Sub ContainerBackgroundFormatter_DropDownClosed(sender As Object, e As EventArgs)
        Dim cmbx As ComboBox = DirectCast(sender, ComboBox)

        Dim bc As BrushConverter = New BrushConverter()
        ' The check runs on every close, even when the selection did not change, so closing the
        ' list again reapplies the colour or reopens the dialog.
        If cmbx.SelectedIndex = colList.Count - 1 Then

            Dim colorDialog As New Forms.ColorDialog()
            If colorDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                targetContainer.Background = bc.ConvertFrom(ToHex(colorDialog.Color))
            End If

        Else
            Try
                Dim d As InsertControls.ImageContainer = TryCast(targetContainer, InsertControls.ImageContainer)
                Dim c As InsertControls.TextContainer = TryCast(targetContainer, InsertControls.TextContainer)

                ' An ImageContainer target is left unchanged; a plain Border maps the name
                ' Transparent to White, while a TextContainer takes the named colour as it is.
                If d Is Nothing Then
                    If c Is Nothing Then
                        If colList(cmbx.SelectedIndex).ColName1.ToString = "Transparent" Then
                            targetContainer.Background = bc.ConvertFromString("White")
                        Else
                            targetContainer.Background = bc.ConvertFromString(colList(cmbx.SelectedIndex).ColName1.ToString)
                        End If
                    Else
                        targetContainer.Background = bc.ConvertFromString(colList(cmbx.SelectedIndex).ColName1.ToString)
                    End If

                End If
            Catch

                targetContainer.Background = Brushes.Transparent
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds #AARRGGBB, which BrushConverter accepts: A=255, R=0, G=128, B=255 gives #FF0080FF.
    ''' </summary>
    Private Function ToHex(color As System.Drawing.Color) As String
        Return "#" & color.A.ToString("X2") & color.R.ToString("X2") & color.G.ToString("X2") & color.B.ToString("X2")
    End Function

    Private Sub StackPanel_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

    End Sub


End Class
