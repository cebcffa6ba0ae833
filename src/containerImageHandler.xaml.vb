' Lets the user pick a JPG, PNG or GIF file through a Windows Forms open dialog and sets it as the
' target Border's background brush. Only a target that is not an ImageContainer gets this; for an
' ImageContainer the click does nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Imports InsertControls
Imports System.Windows.Markup
Imports System.Windows.Forms
Imports System.Drawing

Public Class ContainerImageHandler
    Property targetContainer As Border = New Border
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim targetImageSelector = TryCast(targetContainer, ImageContainer)
        If (targetImageSelector Is Nothing) Then
            Dim targetOfd As OpenFileDialog = New OpenFileDialog
            targetOfd.Filter = "Image Files|*.jpg;*.png;*.gif"
            Dim dr As DialogResult = targetOfd.ShowDialog
            If (dr = DialogResult.OK) Then
                Dim ib As ImageBrush = New ImageBrush
                ' Loading the file is delegated to the main window, which DirectCast requires to
                ' be a MainForm.
                ib.ImageSource = DirectCast(System.Windows.Application.Current.MainWindow, MainForm).loadResourceImage(targetOfd.FileName)
                ' Fill stretches the image to the Border's size without keeping its aspect ratio.
                ib.Stretch = Stretch.Fill
                targetContainer.Background = ib
            Else

            End If
        Else

        End If
    End Sub
End Class
