' Toggles bold, italic and underline on the selection of the rich text box held by a
' TextContainer, and highlights each matching button yellow while its style is on. The bold,
' italic and underline flags record each toggle's state; each click handler reads its flag to
' decide whether to apply or remove the style, then flips it. loadStyle sets the flags and
' highlights from the current selection, so the next click starts from what is actually selected.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports InsertControls
Public Class FontStyleModifier
    Public Property targetContainer As TextContainer
    Public Property bold As Boolean = False
    Public Property italic As Boolean = False
    Public Property underline As Boolean = False
    Public Property strike As Boolean = False
    ''' <summary>
    ''' Sender is cast to Button, so the handler expects to be wired to a button; any exception,
    ''' such as a failed cast or a container without a box, is swallowed and leaves the flag and
    ''' background unchanged.
    ''' </summary>
    Private Sub ChangeToBold(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim target As Button = sender
            ' The flag, not the selection's real weight, decides the direction, so if the flag is
            ' stale a click repeats the current style; loadStyle keeps the flag in step with the
            ' selection.
            If Not bold Then
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.FontWeightProperty, FontWeights.Bold)
                bold = True
                target.Background = Brushes.Yellow
            Else
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.FontWeightProperty, FontWeights.Normal)
                bold = False
                target.Background = Brushes.Transparent
            End If
        Catch

        End Try
    End Sub
    Private Sub ChangeToItalic(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim target As Button = sender
            If Not italic Then
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.FontStyleProperty, FontStyles.Italic)
                target.Background = Brushes.Yellow
                italic = True
            Else
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(TextElement.FontStyleProperty, FontStyles.Normal)
                target.Background = Brushes.Transparent
                italic = False
            End If
        Catch

        End Try
    End Sub
    Private Sub ChangeToUnderline(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Try
            Dim target As Button = sender
            If Not underline Then
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(Documents.Inline.TextDecorationsProperty, TextDecorations.Underline)
                target.Background = Brushes.Yellow
                underline = True
            Else
                ' The string "None" is converted by WPF into an empty decoration set, which clears
                ' the underline on the selected text.
                targetContainer.my_rtb_child.Selection.ApplyPropertyValue(Documents.Inline.TextDecorationsProperty, "None")
                target.Background = Brushes.Transparent
                underline = False
            End If
        Catch

        End Try
    End Sub
    Public Sub loadStyle()
        ' Reads the selection's style so each flag and highlight match it; the next click then
        ' applies the opposite. A selection of mixed styles gives an unset value, which counts as
        ' neither bold nor italic.
        Dim fontWeight As Object = targetContainer.my_rtb_child.Selection.GetPropertyValue(TextElement.FontWeightProperty)
        If FontWeights.Bold.Equals(fontWeight) Then
            bold = True
            BoldButton.Background = Brushes.Yellow
        Else
            bold = False
            BoldButton.Background = Brushes.Transparent
        End If
        Dim fontStyle As Object = targetContainer.my_rtb_child.Selection.GetPropertyValue(TextElement.FontStyleProperty)
        If FontStyles.Italic.Equals(fontStyle) Then
            italic = True
            ItalicButton.Background = Brushes.Yellow
        Else
            italic = False
            ItalicButton.Background = Brushes.Transparent
        End If

        Dim hasTextDecoration As Boolean = False
        ' A new range over the selection's ends reads the decorations; on text with mixed
        ' decorations the value is not a collection, so TryCast yields Nothing and underline
        ' counts as off.
        Dim textRange = New TextRange(targetContainer.my_rtb_child.Selection.Start, targetContainer.my_rtb_child.Selection.End)
        Dim obj = textRange.GetPropertyValue(TextBlock.TextDecorationsProperty)

        Dim textDecorations = TryCast(obj, TextDecorationCollection)
        If textDecorations IsNot Nothing Then

            For Each td As TextDecoration In textDecorations

                ' Any underline entry is enough; other entries in the same collection, such as
                ' strikethrough, do not set the flag.
                If td.Location = TextDecorationLocation.Underline Then hasTextDecoration = True
            Next
        End If
        If hasTextDecoration Then
            underline = True
            UnderlineButton.Background = Brushes.Yellow
        Else
            underline = False
            UnderlineButton.Background = Brushes.Transparent
        End If

    End Sub
End Class
