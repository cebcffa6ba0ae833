' Aligns the text of the document held by targetContainer and marks the chosen alignment button.
' Each of the four handlers sets one TextAlignment value, then paints its own button yellow and
' the other three transparent, so exactly one button looks selected after a successful click.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Public Class TextALigner
    ''' <summary>
    ''' Handlers read this at each click, so assigning another container redirects every later
    ''' alignment change to it.
    ''' </summary>
    Public Property targetContainer As InsertControls.TextContainer = New InsertControls.TextContainer
    Private Sub LeftAlign(sender As Object, e As RoutedEventArgs)
        Try
            ' If my_rtb_child or its Document is missing, control jumps to the empty Catch before
            ' any background changes, leaving the previous highlight in place.
            Me.targetContainer.my_rtb_child.Document.TextAlignment = TextAlignment.Left
            LeftAlignment.Background = Brushes.Yellow
            RightAlignment.Background = Brushes.Transparent
            CenterAlignment.Background = Brushes.Transparent
            JustifyAlignment.Background = Brushes.Transparent
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Follows the same order as LeftAlign: alignment first, highlight second.
    ''' </summary>
    Private Sub CenterAlign(sender As Object, e As RoutedEventArgs)
        Try
            Me.targetContainer.my_rtb_child.Document.TextAlignment = TextAlignment.Center
            LeftAlignment.Background = Brushes.Transparent
            RightAlignment.Background = Brushes.Transparent
            CenterAlignment.Background = Brushes.Yellow
            JustifyAlignment.Background = Brushes.Transparent
        Catch

        End Try
    End Sub
    Private Sub RightAlign(sender As Object, e As RoutedEventArgs)
        Try
            Me.targetContainer.my_rtb_child.Document.TextAlignment = TextAlignment.Right
            LeftAlignment.Background = Brushes.Transparent
            RightAlignment.Background = Brushes.Yellow
            CenterAlignment.Background = Brushes.Transparent
            JustifyAlignment.Background = Brushes.Transparent
        Catch

        End Try
    End Sub
    Private Sub JustifyAlign(sender As Object, e As RoutedEventArgs)
        Try
            Me.targetContainer.my_rtb_child.Document.TextAlignment = TextAlignment.Justify
            LeftAlignment.Background = Brushes.Transparent
            RightAlignment.Background = Brushes.Transparent
            CenterAlignment.Background = Brushes.Transparent
            JustifyAlignment.Background = Brushes.Yellow
        Catch

        End Try
    End Sub
End Class
