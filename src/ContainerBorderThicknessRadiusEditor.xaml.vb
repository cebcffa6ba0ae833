' Applies two slider values to the border in targetContainer, one to its corner radius and one to
' its border thickness. Each handler rounds the value and changes the target only when it is an
' InsertControls.ImageContainer or TextContainer, so any other Border, or Nothing, is left as it
' is.
Imports System.Windows
Imports System.Windows.Controls

Public Class ContainerBorderThicknessRadiusEditor

    Public Property targetContainer As Border

    Private Sub Slider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))

        Dim d As InsertControls.ImageContainer = TryCast(targetContainer, InsertControls.ImageContainer)
        Dim c As InsertControls.TextContainer = TryCast(targetContainer, InsertControls.TextContainer)
        ' Math.Round rounds halves to even, so 2.5 gives 2 and 3.5 gives 4, and the same value
        ' goes to all four corners.
        Dim borderValue As Double = Math.Round(borderRadius.Value)
        Console.WriteLine(borderValue)
        If Not d Is Nothing Or Not c Is Nothing Then
            Try
                targetContainer.CornerRadius = New CornerRadius(borderValue)

            Catch
                targetContainer.CornerRadius = New CornerRadius(0)
            End Try

        End If
    End Sub

    Private Sub BorderThickness_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        Dim d As InsertControls.ImageContainer = TryCast(targetContainer, InsertControls.ImageContainer)
        Dim c As InsertControls.TextContainer = TryCast(targetContainer, InsertControls.TextContainer)
        ' Rounded the same way, with one uniform thickness for all four sides.
        Dim borderValue As Double = Math.Round(borderThickness.Value)
        Console.WriteLine(borderValue)
        If Not d Is Nothing Or Not c Is Nothing Then
            Try
                targetContainer.BorderThickness = New Thickness(borderValue)

            Catch
                targetContainer.BorderThickness = New Thickness(0)
            End Try

        End If
    End Sub
End Class
