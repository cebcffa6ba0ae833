' Builds the small preview cards stacked inside a MainForm.orientation_control, and lets the user
' reorder that stack with the mouse. TinyBox is the common base. It sizes each card, shows the
' card's 1-based position in a label and highlights the card on hover. On mouse release it moves
' the parent's selected card next to itself, keeping the parent's AllBoxes list in step with its
' Children. TinyInfo draws a 0.35-scale copy of an InformationBox, which myInfoChild.update
' rebuilds, shrinking the RTF font sizes with shrinkFonts. The TinyQuestion subclasses show one
' fixed icon per question type. A card needs myStackParent set before it is clicked or numbered.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class TinyBoxes


    ''' <summary>
    ''' Base card, a Canvas of 252 by 200 whose position in the parent's Children is what the
    ''' reordering and numbering code reads and writes.
    ''' </summary>
    Public Class TinyBox
        Inherits Canvas
        ''' <summary>
        ''' Backing store for myStackParent; both names read and write the same value, and every
        ''' move and setNumber call goes through it.
        ''' </summary>
        Property _myStackParent As MainForm.orientation_control
        Property _selected = False
        Property _parent_selected_child As TinyBox
        Property myStackParent As MainForm.orientation_control
            Get
                Return _myStackParent
            End Get
            Set(value As MainForm.orientation_control)
                _myStackParent = value
            End Set
        End Property
        Protected Overrides Sub OnPreviewMouseDown(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseDown(e)

        End Sub

        ''' <summary>
        ''' On release over an unselected card, the parent's mySelectedPanel is moved just above
        ''' this card (top half) or just below it (bottom half). AllBoxes is edited first, using
        ''' Children indexes taken before Children changes, so the two lists stay aligned item for
        ''' item.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseUp(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseUp(e)

            Try

                If _selected = False Then
                    Dim myTinyPosition As Point = Mouse.GetPosition(Me)
                    ' The mouse position is measured relative to this card, so Y at most Height /
                    ' 2 means the release landed on the card's upper half.
                    If myTinyPosition.Y <= Me.Height / 2 Then
                        ' If this card sits directly below the selected one, the selected card is
                        ' already above it and nothing moves.
                        If _myStackParent.Children.IndexOf(Me) = _myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel) + 1 Then
                            Exit Sub
                        End If
                        Dim belowSelection As Boolean
                        If _myStackParent.Children.IndexOf(Me) > _myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel) Then
                            belowSelection = True
                        Else
                            belowSelection = False
                        End If

                        ' A card below the selection slides up one place once the selected item is
                        ' removed, so the AllBoxes insert index is lowered by one in that case.
                        Dim indexShift As Integer = 0
                        If belowSelection = True Then
                            indexShift = 1
                        Else
                            indexShift = 0
                        End If

                        Dim movedBox As Boxes = _myStackParent.AllBoxes(_myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel))
                        _myStackParent.AllBoxes.RemoveAt(_myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel))
                        ' Example: Children A,B,C,D with B selected, released on top of D (index
                        ' 3). B is removed from AllBoxes and inserted at 3 - 1 = 2, and B then
                        ' goes into Children at D's new index 2, giving A,C,B,D in both lists.
                        _myStackParent.AllBoxes.Insert((_myStackParent.Children.IndexOf(Me) - indexShift), movedBox)
                        _myStackParent.Children.Remove(_myStackParent.mySelectedPanel)
                        _myStackParent.Children.Insert(_myStackParent.Children.IndexOf(Me), _myStackParent.mySelectedPanel)

                        _myStackParent.setBoxNumber()

                    Else
                        ' Bottom half: if this card is directly above the selected one, the
                        ' selected card is already just below it and nothing moves.
                        If _myStackParent.Children.IndexOf(Me) = _myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel) - 1 Then
                            Exit Sub
                        End If
                        Dim belowSelection As Boolean
                        If _myStackParent.Children.IndexOf(Me) > _myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel) Then
                            belowSelection = True
                        Else
                            belowSelection = False
                        End If
                        Dim indexShift As Integer = 0
                        If belowSelection = True Then
                            indexShift = 1
                        Else
                            indexShift = 1
                        End If
                        If _myStackParent.Children.IndexOf(Me) = _myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel) - 1 Then
                            Exit Sub
                        Else
                            Dim movedBox As Boxes = _myStackParent.AllBoxes(_myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel))
                            _myStackParent.AllBoxes.RemoveAt(_myStackParent.Children.IndexOf(_myStackParent.mySelectedPanel))

                            ' Example: Children A,B,C,D with C selected, released on the bottom of
                            ' A (index 0). C is removed from AllBoxes and inserted at 0 + 1 = 1,
                            ' then goes into Children at A's index + 1 = 1, giving A,C,B,D.
                            ' Released on the bottom of C with B selected, B is inserted at C's
                            ' old index 2 in both.
                            If belowSelection = True Then
                                _myStackParent.AllBoxes.Insert((_myStackParent.Children.IndexOf(Me)), movedBox)
                            Else
                                _myStackParent.AllBoxes.Insert((_myStackParent.Children.IndexOf(Me) + 1), movedBox)
                            End If
                            _myStackParent.Children.Remove(_myStackParent.mySelectedPanel)
                            _myStackParent.Children.Insert(_myStackParent.Children.IndexOf(Me) + indexShift, _myStackParent.mySelectedPanel)


                            ' Renumbers the cards after the move, since their Children indexes
                            ' have changed.
                            _myStackParent.setBoxNumber()
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Hover tint is a light blue at alpha 100 of 255; the selected card keeps its own
        ''' background.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(e As MouseEventArgs)
            MyBase.OnMouseEnter(e)
            If _selected = False Then
                Background = New SolidColorBrush(Color.FromArgb(100, 30, 144, 255))
            End If

        End Sub

        Protected Overrides Sub OnMouseLeave(e As MouseEventArgs)
            MyBase.OnMouseLeave(e)
            If _selected = False Then
                Background = Brushes.Transparent
            End If
        End Sub
        ''' <summary>
        ''' Derived card classes run this constructor first, so each of them also carries this empty
        ''' myShrinkBox and the number label under its own children.
        ''' </summary>
        Public Sub New()
            Width = 252
            Height = 200
            Background = Brushes.Transparent
            Margin = New ThicknessConverter().ConvertFromString("0,10,0,10")
            Children.Add(New myShrinkBox())

            Children.Add(mynum)
        End Sub
    
        Public Sub myType()
        End Sub
        Dim mynum As New Label
        ''' <summary>
        ''' Shows the 1-based position in the parent's Children, so the first card reads 1;
        ''' myStackParent must already be set.
        ''' </summary>
        Public Sub setNumber()
            mynum.Content = (_myStackParent.Children.IndexOf(Me) + 1)
        End Sub
    
        ''' <summary>
        ''' Empty border placed at (70, 10) on the card, the same spot the subclasses use for their
        ''' preview area.
        ''' </summary>
        Public Class myShrinkBox
            Inherits Border
            Public Sub New()


                Canvas.SetLeft(Me, 70)
                Canvas.SetTop(Me, 10)

            End Sub

        End Class
    End Class
    ''' <summary>
    ''' Card for an InformationBox: a scaled copy of the box plus an info icon at (10, 50) on the
    ''' left of the card.
    ''' </summary>
    Public Class TinyInfo
        Inherits TinyBox
        Public Property myShrinkChild As myInfoChild

        Public Sub New(targetMimic As InformationBox)

            Width = 252
            Height = 200
            Background = Brushes.Transparent
            Margin = New ThicknessConverter().ConvertFromString("0,10,0,10")
            myShrinkChild = New myInfoChild(targetMimic)
            Children.Add(myShrinkChild)
            Dim infobuttonimage As New Image()
            ' The icon is loaded from the res folder under the application's base directory, not
            ' from the current working directory.
            infobuttonimage.Source = (New Imaging.BitmapImage(New Uri(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "res/InfoIcon.png"))))
            Canvas.SetTop(infobuttonimage, 50)
            Canvas.SetLeft(infobuttonimage, 10)
            Children.Add(infobuttonimage)
        End Sub

        ''' <summary>
        ''' Border that redraws an InformationBox at 0.35 of its size inside a 119 by 175 area: its
        ''' main border and background, then each text and image item placed on an inner canvas.
        ''' </summary>
        Public Class myInfoChild
            Inherits Border
            Public Sub New(shrink As InformationBox)

                Width = (118.99999999999999)
                Height = (175)
                Canvas.SetLeft(Me, 70)
                Canvas.SetTop(Me, 10)

                BorderBrush = shrink.MainBorderBrush
                BorderThickness = New Thickness(shrink.MainBorderThickness)
                CornerRadius = New CornerRadius(shrink.MainBorderRadius)
                ' A border brush that is a DrawingBrush with a Drawing is replaced with
                ' Transparent instead of being copied.
                If determineTransparent(shrink.MainBorderBrush) Then
                    BorderBrush = Brushes.Transparent
                End If
                ' backgroundType "Color" takes MainBackColor; any other value uses
                ' MainBorderBackgroundImage as the background.
                If shrink.backgroundType = "Color" Then
                    Background = shrink.MainBackColor
                Else
                    Background = shrink.MainBorderBackgroundImage
                End If

                Dim Canvas_internal As New Canvas()

                Canvas_internal.Width = Width
                Canvas_internal.Height = Height



                ' Each item sits in its own Try, so an item that throws is left out and the
                ' remaining items are still drawn.
                For Each targetText In shrink.TextContents


                    Try
                        Dim newText As New ShrinkedTextContainer()


                        newText.setRtf(shrinkFonts(targetText.my_rtb_child.getRtf()))
                        newText.Background = targetText.Background

                        ' Size and position are scaled by the same 0.35 factor, so a text item at
                        ' left 200 with width 300 lands at left 70 with width 105; z-order is
                        ' copied unchanged.
                        newText.Width = targetText.Width * 0.35
                        newText.Height = targetText.Height * 0.35
                        newText.Document.TextAlignment = targetText.my_rtb_child.Document.TextAlignment
                        Canvas.SetLeft(newText, Canvas.GetLeft(targetText) * 0.35)
                        Canvas.SetTop(newText, Canvas.GetTop(targetText) * 0.35)

                        Panel.SetZIndex(newText, targetText.zIndex)
                        Canvas_internal.Children.Add(newText)
                    Catch : End Try
                Next

                ' Images are drawn only as borders filled with the item's background brush, scaled
                ' and layered like the text items.
                For Each shrinkedImage In shrink.ImageContents

                    Dim myZindex As Integer = shrinkedImage.zIndex
                    Try
                        Dim newShapebyshape As New Border
                        newShapebyshape.Background = shrinkedImage.Background
                        Panel.SetZIndex(newShapebyshape, myZindex)

                        newShapebyshape.Width = shrinkedImage.Width * 0.35
                        newShapebyshape.Height = shrinkedImage.Height * 0.35
                        newShapebyshape.BorderBrush = Brushes.Transparent
                        Canvas.SetLeft(newShapebyshape, Canvas.GetLeft(shrinkedImage) * 0.35)
                        Canvas.SetTop(newShapebyshape, Canvas.GetTop(shrinkedImage) * 0.35)
                        Canvas_internal.Children.Add(newShapebyshape)
                    Catch : End Try
                Next

                Me.Child = Canvas_internal

            End Sub
            ''' <summary>
            ''' Returns True only for a DrawingBrush whose Drawing is set; a solid brush, any other
            ''' brush type or Nothing gives False.
            ''' </summary>
            Public Function determineTransparent(targetbrush As Brush)
                Dim DrawingBrushTesting = TryCast(targetbrush, DrawingBrush)
                Dim returnBoolean As Boolean = False
                If DrawingBrushTesting IsNot Nothing Then

                    If DrawingBrushTesting.Drawing IsNot Nothing Then
                        returnBoolean = True
                    End If

                End If
                Return returnBoolean
            End Function

            ''' <summary>
            ''' Rebuilds the whole preview from the current state of the InformationBox, replacing
            ''' Child with a new canvas. Unlike the constructor, it wraps each text in its own
            ''' scaled border.
            ''' </summary>
            Public Sub update(shrink As InformationBox)
                Width = (117.94999999999999)
                Height = (175)
                Canvas.SetLeft(Me, 70)
                Canvas.SetTop(Me, 10)

                BorderBrush = shrink.MainBorderBrush
                BorderThickness = New Thickness(shrink.MainBorderThickness)
                CornerRadius = New CornerRadius(shrink.MainBorderRadius)
                If determineTransparent(shrink.MainBorderBrush) Then
                    BorderBrush = Brushes.Transparent
                End If
                If shrink.backgroundType = "Color" Then
                    Background = shrink.MainBackColor
                Else
                    Background = shrink.MainBorderBackgroundImage
                End If
                Dim Canvas_internal As New Canvas()

                Canvas_internal.Width = Width
                Canvas_internal.Height = Height
                For Each targetText In shrink.TextContents



                    Try

                        ' Only the bottom edge thickness is read, scaled and rounded up, then used
                        ' for all four sides; a thickness of 4 gives 1.4, which becomes 2. The
                        ' corner radius below is taken from the top-right corner in the same way.
                        Dim borderThickness As Double = Nothing
                        borderThickness = targetText.BorderThickness.Bottom * 0.35
                        borderThickness = Math.Ceiling(borderThickness)


                        Dim cornerRadius As Double = Nothing
                        cornerRadius = targetText.CornerRadius.TopRight * 0.35
                        cornerRadius = Math.Ceiling(cornerRadius)

                        Dim textBorder As New Border()
                        textBorder.BorderThickness = New Thickness(borderThickness)
                        textBorder.CornerRadius = New CornerRadius(cornerRadius)
                        textBorder.Background = targetText.Background
                        textBorder.Width = targetText.Width * 0.35
                        textBorder.Height = targetText.Height * 0.35
                        textBorder.BorderBrush = targetText.BorderBrush
                        If determineTransparent(textBorder.BorderBrush) Then
                            textBorder.BorderBrush = Brushes.Transparent
                        End If
                        ' Items are offset by 1 to the left and 2 upward from their scaled
                        ' position.
                        Canvas.SetLeft(textBorder, Canvas.GetLeft(targetText) * 0.35 - 1)
                        Canvas.SetTop(textBorder, Canvas.GetTop(targetText) * 0.35 - 2)
                        Panel.SetZIndex(textBorder, targetText.zIndex)

                        ' The text box now fills the sized border, so it takes no size or position
                        ' of its own and stays transparent to show the border's background.
                        Dim newText As New ShrinkedTextContainer()

                        newText.setRtf(shrinkFonts(targetText.my_rtb_child.getRtf()))
                        newText.Background = Brushes.Transparent

                        newText.Document.TextAlignment = targetText.my_rtb_child.Document.TextAlignment
                        textBorder.Child = newText

                        Canvas_internal.Children.Add(textBorder)
                    Catch : End Try
                Next

                For Each shrinkedImage In shrink.ImageContents

                    Dim myZindex As Integer = shrinkedImage.zIndex


                    Try

                        Dim borderThickness As Double = Nothing
                        borderThickness = shrinkedImage.BorderThickness.Bottom * 0.35
                        borderThickness = Math.Ceiling(borderThickness)


                        Dim cornerRadius As Double = Nothing
                        cornerRadius = shrinkedImage.CornerRadius.TopRight * 0.35
                        cornerRadius = Math.Ceiling(cornerRadius)

                        Dim newShapebyshape As New Border()
                        newShapebyshape.Background = shrinkedImage.Background
                        newShapebyshape.BorderBrush = shrinkedImage.BorderBrush
                        newShapebyshape.BorderThickness = New Thickness(borderThickness)
                        newShapebyshape.CornerRadius = New CornerRadius(cornerRadius)
                        If determineTransparent(newShapebyshape.BorderBrush) Then
                            newShapebyshape.BorderBrush = Brushes.Transparent

                        End If
                        Panel.SetZIndex(newShapebyshape, myZindex)
                        newShapebyshape.Width = shrinkedImage.Width * 0.35
                        newShapebyshape.Height = shrinkedImage.Height * 0.35
                        Canvas.SetLeft(newShapebyshape, Canvas.GetLeft(shrinkedImage) * 0.35 - 1)
                        Canvas.SetTop(newShapebyshape, Canvas.GetTop(shrinkedImage) * 0.35 - 2)
                        Canvas_internal.Children.Add(newShapebyshape)

                    Catch : End Try
                Next

                Me.Child = Canvas_internal

            End Sub

            ''' <summary>
            ''' Scales every RTF font size (the \fs control word, in half-points) for the small
            ''' preview. Each \fs being handled is first renamed to the marker \z so the loop moves
            ''' on to the next one. All markers are turned back into \fs once none are left.
            ''' </summary>
            Public Function shrinkFonts(rtf As String)

                While rtf.Contains("\fs")
                    Dim targetstring As String = ""
                    Dim indexofFs As Integer = rtf.IndexOf("\fs")
                    Dim i As Integer = 3


                    ' Scans from the second digit after \fs until a backslash, a space or a CR or
                    ' LF character; this assumes at least one character follows \fs. For \fs24
                    ' followed by a space, i ends at 4.
                    While (rtf.Substring(indexofFs + i + 1, 1) <> "\") And (rtf.Substring(indexofFs + i + 1, 1) <> " ") And Not vbNewLine.Contains(rtf.Substring(indexofFs + i + 1, 1))
                        i += 1
                    End While
                    ' After the rename the token is one character shorter, so Substring(indexofFs,
                    ' i) covers exactly \z and the digits, for example \z24.
                    rtf = replaceFirst(rtf, "\fs", "\z")
                    targetstring = rtf.Substring(indexofFs, i)
                    Dim fontsize As Double = Double.Parse(targetstring.Replace("\z", ""))

                    ' Example: 24 gives Floor(6.48) = 6, below 10, so 7; 48 gives Floor(12.96) =
                    ' 12, so 16. Small sizes get +1 and larger ones +4 to stay readable.
                    fontsize = Math.Floor(fontsize * (0.27))
                    If fontsize < 10 Then
                        fontsize += 1
                    Else
                        fontsize += 4
                    End If

                    ' Replaced where it stands: an earlier, already shrunk size may read the same.
                    rtf = rtf.Remove(indexofFs, i).Insert(indexofFs, "\z" + fontsize.ToString())

                End While


                rtf = rtf.Replace("\z", "\fs")

                Return rtf
            End Function

            ''' <summary>
            ''' Replaces only the first occurrence. When rep is absent, IndexOf returns -1,
            ''' Substring throws, and the text comes back unchanged.
            ''' </summary>
            Private Function replaceFirst(targetText As String, rep As String, newtext As String)
                Try
                    Dim i As Integer = targetText.IndexOf(rep)
                    Dim result As String = targetText.Substring(0, i)
                    Dim result2 As String = targetText.Substring(i + rep.Length, targetText.Length - (i + rep.Length))
                    Return result + newtext + result2

                Catch
                    Return targetText
                End Try
            End Function
            Public Sub mimicShrink(target As InformationBox)
            End Sub
            ''' <summary>
            ''' Display-only rich text box: it takes no focus and has no border, no context menu and
            ''' no text cursor.
            ''' </summary>
            Private Class ShrinkedTextContainer
                Inherits RichTextBox
                Public Sub New()

                    Focusable = False
                    BorderThickness = New Thickness(0)
                    ContextMenu = Nothing
                    Cursor = Cursors.Arrow


                End Sub

                ''' <summary>
                ''' The string is encoded with Encoding.Default and loaded as RTF into the selection
                ''' of the just-cleared document, so the new content replaces everything.
                ''' </summary>
                Public Sub setRtf(value As String)
                    Dim stream As New MemoryStream(System.Text.Encoding.Default.GetBytes(value))
                    Document.Blocks.Clear()
                    Selection.Load(stream, DataFormats.Rtf)
                End Sub

            End Class

        End Class


    End Class
    ''' <summary>
    ''' Common base for the question cards, so they can be told apart from TinyInfo cards while
    ''' sharing TinyBox behaviour.
    ''' </summary>
    Public Class TinyQuestion
        Inherits TinyBox

    End Class
    ''' <summary>
    ''' Question card showing a fixed true-or-false icon on a white 119 by 175 panel at (70, 10),
    ''' the same area TinyInfo uses.
    ''' </summary>
    Public Class tiny_true_or_false
        Inherits TinyQuestion

        Public Sub New()
            Width = (252)
            Height = (200)
            Background = Brushes.Transparent
            Margin = New ThicknessConverter().ConvertFromString("0,10,0,10")
            Dim container = New Canvas With {.Width = (118.99999999999999), .Height = 175, .Background = Brushes.White}
            Canvas.SetLeft(container, 70)
            Canvas.SetTop(container, 10)
            Children.Add(container)
            Dim paint_image = New Image With {.Width = 80, .Height = 70, .Source = New BitmapImage(New Uri(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "res/trueorfalse.jpg")))}
            Canvas.SetTop(paint_image, 50)
            ' Centres the icon horizontally: (119 - 80) / 2 = 19.5; the top stays fixed at 50.
            Canvas.SetLeft(paint_image, (container.Width - paint_image.Width) / 2)
            container.Children.Add(paint_image)
        End Sub
    End Class

    Public Class tiny_multiple_choice
        Inherits TinyQuestion

        Public Sub New()
            Width = (252)
            Height = (200)
            Background = Brushes.Transparent
            Margin = New ThicknessConverter().ConvertFromString("0,10,0,10")
            Dim container = New Canvas With {.Width = (118.99999999999999), .Height = 175, .Background = Brushes.White}
            Canvas.SetLeft(container, 70)
            Canvas.SetTop(container, 10)
            Children.Add(container)
            Dim paint_image = New Image With {.Width = 120, .Height = 110, .Source = New BitmapImage(New Uri(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "res/MultipleChoice.png")))}
            Canvas.SetTop(paint_image, 50)
            ' The 120-wide icon is wider than the 119-wide panel, so it starts at -0.5, while its
            ' top stays fixed at 50.
            Canvas.SetLeft(paint_image, (container.Width - paint_image.Width) / 2)
            container.Children.Add(paint_image)
        End Sub


    End Class
    Public Class tiny_multiple_response
        Inherits TinyQuestion

        Public Sub New()
            Width = (252)
            Height = (200)
            Background = Brushes.Transparent
            Margin = New ThicknessConverter().ConvertFromString("0,10,0,10")
            Dim container = New Canvas With {.Width = (118.99999999999999), .Height = 175, .Background = Brushes.White}
            Canvas.SetLeft(container, 70)
            Canvas.SetTop(container, 10)
            Children.Add(container)
            Dim paint_image = New Image With {.Width = 120, .Height = 110, .Source = New BitmapImage(New Uri(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "res/MultipleResponse.png")))}
            ' Centres the icon both ways: (175 - 110) / 2 = 32.5 from the top and (119 - 120) / 2
            ' = -0.5 from the left.
            Canvas.SetTop(paint_image, (container.Height - paint_image.Height) / 2)
            Canvas.SetLeft(paint_image, (container.Width - paint_image.Width) / 2)
            container.Children.Add(paint_image)
        End Sub

    End Class
    ''' <summary>
    ''' Same layout as tiny_multiple_response, with the input-answer icon.
    ''' </summary>
    Public Class tiny_input_answer

        Inherits TinyQuestion

        Public Sub New()
            Width = (252)
            Height = (200)
            Background = Brushes.Transparent
            Margin = New ThicknessConverter().ConvertFromString("0,10,0,10")
            Dim container = New Canvas With {.Width = (118.99999999999999), .Height = 175, .Background = Brushes.White}
            Canvas.SetLeft(container, 70)
            Canvas.SetTop(container, 10)
            Children.Add(container)
            Dim paint_image = New Image With {.Width = 120, .Height = 110, .Source = New BitmapImage(New Uri(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "res/InputAnswer.png")))}
            Canvas.SetTop(paint_image, (container.Height - paint_image.Height) / 2)
            Canvas.SetLeft(paint_image, (container.Width - paint_image.Width) / 2)
            container.Children.Add(paint_image)
        End Sub

    End Class
End Class
