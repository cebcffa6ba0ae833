' Provides two canvas items for a WPF editing surface: a bordered rich-text box and a bordered
' frame. The user can drag each one, resize it from its edges, nudge it with the arrow keys, and
' raise or lower it in the stacking order. Both classes work the same way: while no button is
' held, mouse movement picks a mode from the pointer's position, where a 15-unit band inside each
' edge means resize and the interior means move. While the left button is held, later mouse moves
' apply that mode to Canvas.Left, Canvas.Top, Width and Height. The mode flags and the chosen
' cursor are Shared, so every instance of one class reads and writes the same values, while the
' grab point and the edge being resized are kept per instance. Both classes need their parent to
' be a Canvas and clamp positions against its Width and Height minus margin_end.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Documents
Imports System.IO


''' <summary>
''' Groups the two container classes; it holds no members of its own.
''' </summary>
Public Class InsertControls

    ''' <summary>
    ''' Border whose single child is an rtbChild; the text box fills the frame, so the container
    ''' handles mouse and keys in the preview (tunnelling) phase, before the text box sees the
    ''' input.
    ''' </summary>
    Class TextContainer
        Inherits Border


        ''' <summary>
        ''' Stacking level that moveUp and moveDown step by one and that OnMouseLeftButtonUp
        ''' restores after a press has lifted the element to 99999.
        ''' </summary>
        Public Property zIndex As Integer = 0
        ''' <summary>
        ''' Applies the new level at once; within the same Panel, a lower ZIndex draws beneath
        ''' siblings with a higher one.
        ''' </summary>
        Sub moveDown()
            zIndex -= 1
            Panel.setZIndex(Me, zIndex)


        End Sub
        Sub moveUp()
            zIndex += 1
            Panel.setZIndex(Me, zIndex)
        End Sub

        ''' <summary>
        ''' Shared mode flag: when True, a left-button drag moves the element. Every TextContainer
        ''' reads the same value, so hovering over one container changes the mode seen by all of
        ''' them.
        ''' </summary>
        Public Shared Property move
            Get
                Return _move
            End Get
            Set(value)
                _move = value
            End Set
        End Property

        ''' <summary>
        ''' Shared flag for edge resizing; OnPreviewMouseMove and setMoveable keep it the opposite
        ''' of move, except in text-edit mode, where both are False.
        ''' </summary>
        Public Shared Property resize = False

        ''' <summary>
        ''' Shared flag set by a double-click in the text box through rtbChild.setTextEdit; within
        ''' this class only setMoveable clears it once it is True. While it is True, the edge bands
        ''' are ignored and neither drag nor resize runs.
        ''' </summary>
        Public Shared Property textEdit = False
        ''' <summary>
        ''' Inset from the canvas sides used by the arrow-key, drag and resize clamps; it is
        ''' untyped, so it is an Object holding 0 unless a caller sets it.
        ''' </summary>
        Property margin_end = 0

        ''' <summary>
        ''' Builds a 100 by 40 frame at canvas position (15, 15) holding a transparent text box with
        ''' placeholder text and a dashed one-unit border. Any exception during setup is caught and
        ''' discarded, which can leave the element partly built.
        ''' </summary>
        Sub New()


            Try
                Width = 100
                Height = 40


                Background = Brushes.Transparent

                Dim myRtbChild As New rtbChild


                myRtbChild.AppendText("Text Container")
                myRtbChild.Background = Brushes.Transparent
                Child = myRtbChild

                ' Keeps a typed reference so callers can reach getRtf and setRtf without casting
                ' Child.
                Me.my_rtb_child = myRtbChild

                BorderBrush = Brushes.Transparent

                Dim bw As New ThicknessConverter()
                BorderThickness = CType(bw.ConvertFromString("1,1,1,1"), Thickness)
                Background = Brushes.Transparent


                ' These attached properties only take effect once the element is placed in a
                ' Canvas.
                Canvas.SetLeft(Me, 15)
                Canvas.SetTop(Me, 15)
                dotted(Me)

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Draws the border as a checker pattern. A 100 by 100 drawing with black squares at (0,0)
        ''' and (50,50) is scaled into an 8 by 8 tile, so each tile holds two 4 by 4 black squares
        ''' on one diagonal. Tiled along a one-unit border, this shows alternating black and empty
        ''' 4-unit dashes.
        ''' </summary>
        Sub dotted(ByVal targetBorder As Border)
            Dim rectConverter As New RectConverter()
            Dim db As New DrawingBrush()
            Dim dg As New DrawingGroup()
            Dim gd As New GeometryDrawing()
            Dim gg As New GeometryGroup()
            Dim rg1 As New RectangleGeometry() With {.Rect = CType(rectConverter.ConvertFromString("0,0,50,50"), Rect)}
            Dim rg2 As New RectangleGeometry() With {.Rect = CType(rectConverter.ConvertFromString("50,50,50,50"), Rect)}

            gg.Children.Add(rg1)
            gg.Children.Add(rg2)

            gd.Brush = Brushes.Black
            gd.Geometry = gg
            dg.Children.Add(gd)

            db.Drawing = dg
            db.Viewport = CType(rectConverter.ConvertFromString("0,0,8,8"), Rect)
            ' Absolute units keep each tile 8 units wide whatever the element's size; with
            ' relative units the tile would stretch with the element.
            db.ViewportUnits = BrushMappingMode.Absolute
            db.TileMode = TileMode.Tile

            targetBorder.BorderBrush = db

        End Sub


        ''' <summary>
        ''' Pointer position inside the element at the last press; the drag subtracts it from the
        ''' pointer's canvas position so that the grabbed point stays under the cursor.
        ''' </summary>
        Dim grabOffset As Point = New Point(0, 0)
        ''' <summary>
        ''' Records the grab point on any button press without calling the base handler.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseDown(e As MouseButtonEventArgs)

            grabOffset = Mouse.GetPosition(Me)

        End Sub

        Private Shared _move = True

        ''' <summary>
        ''' Edge chosen by the last hover: N, S, E, W or a two-letter corner. The resize branch of
        ''' OnPreviewMouseMove reads it while the left button is held.
        ''' </summary>
        Dim resizeTarget = "E"
        Private Shared _TextWeightModifier As FontStyleModifier

        ''' <summary>
        ''' Shared object whose loadStyle is called by rtbChild on every selection change; it stays
        ''' Nothing until a caller assigns it.
        ''' </summary>
        Public Shared Property TextWeightModifier As FontStyleModifier
            Get
                Return _TextWeightModifier
            End Get
            Set(value As FontStyleModifier)
                _TextWeightModifier = value
            End Set
        End Property


        ''' <summary>
        ''' Nudges the element one unit per arrow press when move is True, clamped to margin_end at
        ''' the left and top and to the canvas size minus margin_end at the right and bottom. For
        ''' example, with a canvas 500 wide, Width 100, margin_end 0 and Left 399, Right gives 400,
        ''' which meets 400 + 100 &gt;= 500 and is set to 400. The key is not marked handled, so it
        ''' still tunnels on to the text box; after setTextEdit, move is False and the arrows only
        ''' reach the text.
        ''' </summary>
        Protected Overrides Sub OnPreviewKeyDown(ByVal e As KeyEventArgs)

            MyBase.OnPreviewKeyDown(e)
            ' Assumes the parent is a Canvas; the cast fails for any other parent.
            Dim parentCanvas As Canvas = CType(Me.Parent, Canvas)
            If e.Key = Key.Right Then
                If move = True Then
                    Dim cx As Double = Canvas.GetLeft(Me) + 1
                    If cx + Width >= parentCanvas.Width - margin_end Then

                        cx = parentCanvas.Width - Width - margin_end
                    End If

                    Canvas.SetLeft(Me, cx)

                End If
            ElseIf e.Key = Key.Left Then
                If move = True Then
                    Dim cx As Double = Canvas.GetLeft(Me) - 1
                    If cx <= margin_end Then
                        cx = margin_end
                    End If
                    Canvas.SetLeft(Me, cx)
                End If
            ElseIf e.Key = Key.Down Then

                If move = True Then
                    Dim cy As Double = Canvas.GetTop(Me) + 1
                    If cy + Height >= parentCanvas.Height - margin_end Then
                        cy = parentCanvas.Height - Height - margin_end
                    End If
                    Canvas.SetTop(Me, cy)
                End If
            ElseIf e.Key = Key.Up Then
                If move = True Then
                    Dim cy As Double = Canvas.GetTop(Me) - 1
                    If cy <= margin_end Then
                        cy = margin_end
                    End If
                    Canvas.SetTop(Me, cy)
                End If

            End If
        End Sub
        ''' <summary>
        ''' Leaves text-edit mode and returns the shared flags to dragging for every TextContainer.
        ''' </summary>
        Public Sub setMoveable()
            textEdit = False
            move = True
            resize = False
        End Sub
        ''' <summary>
        ''' Lifts the element above its siblings while the left button is held; the stored zIndex is
        ''' left untouched so that the release can restore it.
        ''' </summary>
        Protected Overrides Sub OnMouseLeftButtonDown(e As MouseButtonEventArgs)
            MyBase.OnMouseLeftButtonDown(e)

            Panel.setZIndex(Me, 99999)
        End Sub
        Protected Overrides Sub OnMouseLeftButtonUp(ByVal e As MouseButtonEventArgs)

            MyBase.OnMouseLeftButtonUp(e)

            Panel.SetZIndex(Me, zIndex)

        End Sub
        ''' <summary>
        ''' Cursor picked by the last hover over any TextContainer; rtbChild copies it onto itself
        ''' so the text area shows the same pointer as the frame.
        ''' </summary>
        Private Shared _current_cursor As Cursor

        Private Shared Property current_cursor As Cursor
            Get
                Return _current_cursor
            End Get
            Set(value As Cursor)
                _current_cursor = value
            End Set
        End Property

        ''' <summary>
        ''' Works in two stages on each mouse move. With the left button up, it hit-tests the
        ''' pointer against the edge bands and sets the cursor, the shared flags and resizeTarget.
        ''' With the button down, it applies the mode chosen by the last hover, so the mode stays as
        ''' it was when the button went down.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnPreviewMouseMove(e)
            If e.LeftButton = Input.MouseButtonState.Released Then
                ' Example: with Width 100 and Height 40, a pointer at (95, 5) is north (5 < 15)
                ' and east (95 > 85), so the NE branch runs.
                Dim mp = Mouse.GetPosition(Me)
                Dim isNorth = mp.Y < 15
                Dim isWest = mp.X < 15
                Dim isEast = mp.X > Width - 15
                Dim isSouth = mp.Y > Height - 15


                ' Corners are tested before single edges, so a point inside two bands resizes
                ' diagonally. For frames under 30 units tall, the north and south bands overlap in
                ' the middle, and the earlier branch wins.
                If isNorth And isWest And textEdit = False Then
                    current_cursor = Cursors.SizeNWSE
                    Cursor = Cursors.SizeNWSE
                    move = False
                    resize = True
                    resizeTarget = "NW"
                ElseIf isNorth And isEast And textEdit = False Then
                    current_cursor = Cursors.SizeNESW
                    Me.Cursor = Cursors.SizeNESW
                    move = False
                    resize = True
                    resizeTarget = "NE"
                ElseIf isSouth And isEast And textEdit = False Then
                    current_cursor = Cursors.SizeNWSE
                    Cursor = Cursors.SizeNWSE
                    move = False
                    resize = True
                    resizeTarget = "SE"
                ElseIf isSouth And isWest And textEdit = False Then
                    current_cursor = Cursors.SizeNESW
                    Cursor = Cursors.SizeNESW
                    move = False
                    resize = True
                    resizeTarget = "SW"
                ElseIf isNorth And textEdit = False Then
                    current_cursor = Cursors.SizeNS
                    Cursor = Cursors.SizeNS
                    move = False
                    resize = True
                    resizeTarget = "N"
                ElseIf isWest And textEdit = False Then
                    Me.Cursor = Cursors.SizeWE
                    current_cursor = Cursors.SizeWE

                    move = False
                    resize = True
                    resizeTarget = "W"
                ElseIf isEast And textEdit = False Then
                    current_cursor = Cursors.SizeWE
                    Cursor = Cursors.SizeWE
                    move = False
                    resize = True
                    resizeTarget = "E"
                ElseIf isSouth And textEdit = False Then
                    current_cursor = Cursors.SizeNS
                    Cursor = Cursors.SizeNS
                    move = False
                    resize = True
                    resizeTarget = "S"
                Else
                    ' Interior of the frame: text-edit mode keeps the I-beam and turns off both
                    ' drag and resize; otherwise the interior means drag.
                    If textEdit = True Then
                        move = False
                        resize = False
                        current_cursor = Cursors.IBeam
                        Me.Cursor = Cursors.IBeam
                    Else
                        move = True
                        textEdit = False
                        resize = False
                        current_cursor = Cursors.SizeAll
                        Cursor = Cursors.SizeAll
                    End If


                End If

            End If

            ' Drag: the new top-left is the pointer's canvas position minus grabOffset. For
            ' example, with the element grabbed at (30, 10) and the pointer at (200, 120), the
            ' element goes to (170, 110) before clamping.
            If e.LeftButton = Input.MouseButtonState.Pressed And move = True And resize = False Then
                Dim mousePos = Mouse.GetPosition(Parent)
                Dim parentCanvas As Canvas = CType(Parent, Canvas)

                Dim x = mousePos.X - grabOffset.X
                Dim y = mousePos.Y - grabOffset.Y

                ' check for boundaries

                If x + Me.Width >= parentCanvas.Width - margin_end Then
                    x = parentCanvas.Width - Width - margin_end
                ElseIf x <= margin_end Then
                    x = margin_end
                End If

                ' The top limit here is a fixed 4 units. The bottom test uses the full canvas
                ' height, and when it is met the bottom edge is placed margin_end above the canvas
                ' bottom.
                If y <= 4 Then
                    y = 4
                ElseIf y + Me.Height >= parentCanvas.Height Then
                    y = parentCanvas.Height - Height - margin_end
                End If

                Canvas.SetLeft(Me, x)
                Canvas.SetTop(Me, y)

            ElseIf e.LeftButton = Input.MouseButtonState.Pressed And move = False And resize = True Then
                Dim mousePos = Mouse.GetPosition(Parent)
                Dim parentCanvas As Canvas = CType(Parent, Canvas)


                ' East: the new width is the pointer x plus 5 minus Left. For example, with Left
                ' 50 and Width 100 (right edge 150), a pointer at 180 gives 185 - 150 = 35 more,
                ' so Width becomes 135.
                If resizeTarget = "E" Then

                    Dim right_side = Canvas.GetLeft(Me) + Me.Width
                    Dim currentx = Mouse.GetPosition(parentCanvas).X + 5
                    Dim newwidth = currentx - right_side
                    Dim changeWidth = Width + newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx >= parentCanvas.Width - margin_end Then
                        changeWidth = Width
                    End If

                    Me.Width = changeWidth

                ElseIf resizeTarget = "S" Then


                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height
                    Dim currenty = Mouse.GetPosition(parentCanvas).Y
                    Dim newheight = currenty - bottom_side
                    Dim changeHeight = Height + newheight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty >= parentCanvas.Height - margin_end Then
                        changeHeight = Height
                    End If

                    Height = changeHeight
                ElseIf resizeTarget = "SE" Then
                    Dim right_side = Canvas.GetLeft(Me) + Me.Width
                    Dim currentx = Mouse.GetPosition(parentCanvas).X
                    Dim newwidth = currentx - right_side
                    Dim changeWidth = Width + newwidth

                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height
                    Dim currenty = Mouse.GetPosition(parentCanvas).Y
                    Dim newheight = currenty - bottom_side
                    Dim changeHeight = Height + newheight
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx >= parentCanvas.Width - margin_end Then
                        changeWidth = Width
                    End If

                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty >= parentCanvas.Height - margin_end Then
                        changeHeight = Height
                    End If

                    Width = changeWidth
                    Height = changeHeight

                ElseIf resizeTarget = "W" Then
                    Dim right_side = Canvas.GetLeft(Me) + Me.Width

                    Dim currentx = Mouse.GetPosition(parentCanvas).X
                    Dim newwidth = right_side - currentx
                    Dim changeWidth = newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx <= margin_end Then
                        changeWidth = Width

                    Else
                        Canvas.SetLeft(Me, currentx)
                    End If

                    Me.Width = changeWidth
                ElseIf resizeTarget = "SW" Then
                    Dim right_side = Canvas.GetLeft(Me) + Me.Width

                    Dim currentx = Mouse.GetPosition(parentCanvas).X
                    Dim newwidth = right_side - currentx
                    Dim changeWidth = newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx <= margin_end Then
                        changeWidth = Width

                    Else
                        Canvas.SetLeft(Me, currentx)

                    End If

                    Me.Width = changeWidth

                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height
                    Dim currenty = Mouse.GetPosition(parentCanvas).Y
                    Dim newheight = currenty - bottom_side
                    Dim changeHeight = Height + newheight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty >= parentCanvas.Height - margin_end Then
                        changeHeight = Height
                    End If

                    Me.Height = changeHeight


                ElseIf resizeTarget = "N" Then
                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height

                    Dim currenty = Mouse.GetPosition(parentCanvas).Y
                    Dim newHeight = bottom_side - currenty
                    Dim changeHeight = newHeight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty <= margin_end Then
                        changeHeight = Height

                    Else
                        Canvas.SetTop(Me, currenty)
                    End If

                    Me.Height = changeHeight

                ElseIf resizeTarget = "NW" Then
                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height

                    Dim currenty = Mouse.GetPosition(parentCanvas).Y
                    Dim newHeight = bottom_side - currenty
                    Dim changeHeight = newHeight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty <= margin_end Then
                        changeHeight = Height

                    Else
                        Canvas.SetTop(Me, currenty)
                    End If

                    Me.Height = changeHeight

                    Dim right_side = Canvas.GetLeft(Me) + Me.Width

                    Dim currentx = Mouse.GetPosition(parentCanvas).X
                    Dim newwidth = right_side - currentx
                    Dim changeWidth = newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx <= margin_end Then
                        changeWidth = Width

                    Else
                        Canvas.SetLeft(Me, currentx)
                    End If

                    Me.Width = changeWidth

                ElseIf resizeTarget = "NE" Then
                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height

                    Dim currenty = Mouse.GetPosition(parentCanvas).Y
                    Dim newHeight = bottom_side - currenty
                    Dim changeHeight = newHeight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty <= margin_end Then
                        changeHeight = Height

                    Else
                        Canvas.SetTop(Me, currenty)
                    End If

                    Me.Height = changeHeight

                    Dim right_side = Canvas.GetLeft(Me) + Me.Width
                    Dim currentx = Mouse.GetPosition(parentCanvas).X
                    Dim newwidth = currentx - right_side
                    Dim changeWidth = Width + newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx >= parentCanvas.Width - margin_end Then
                        changeWidth = Width
                    End If

                    Me.Width = changeWidth
                End If

            End If

        End Sub

        ''' <summary>
        ''' Borderless RichTextBox used as the container's content. As a nested class, it reads and
        ''' writes the container's shared flags, cursor and TextWeightModifier directly.
        ''' </summary>
        Class rtbChild
            Inherits RichTextBox

            Sub New()
                BorderThickness = New Thickness(0)
            End Sub
            ''' <summary>
            ''' Calls loadStyle on the shared TextWeightModifier whenever the caret or selection
            ''' moves; if none has been assigned, the resulting exception is caught and ignored.
            ''' </summary>
            Protected Overrides Sub OnSelectionChanged(e As RoutedEventArgs)
                MyBase.OnSelectionChanged(e)
                Try
                    TextWeightModifier.loadStyle() 'load weight'

                Catch ex As Exception

                End Try
            End Sub
            ''' <summary>
            ''' Serializes the whole document, from ContentStart to ContentEnd, as RTF into memory,
            ''' then returns the text after passing it through FormatChanger.changeFormat. The
            ''' return type is undeclared, so callers receive an Object.
            ''' </summary>
            Public Function getRtf()
                Dim range As New TextRange(Me.Document.ContentStart, Me.Document.ContentEnd)
                Dim mem As New System.IO.MemoryStream()
                range.Save(mem, DataFormats.Rtf)
                ' Save leaves the stream positioned at its end; without rewinding, ReadToEnd would
                ' return an empty string.
                mem.Seek(0, SeekOrigin.Begin)
                Dim sr As New StreamReader(mem)
                Dim change As New FormatChanger
                Return change.changeFormat(sr.ReadToEnd)

            End Function
            ''' <summary>
            ''' Replaces the document with the given RTF text, turned into bytes with
            ''' Encoding.Default, so the bytes depend on that platform encoding.
            ''' </summary>
            Public Sub setRtf(ByVal value As String)

                Dim mem As New System.IO.MemoryStream(System.Text.Encoding.Default.GetBytes((value)))
                ' Clearing the blocks first leaves the selection spanning an empty document, so
                ' Load replaces everything instead of inserting at the caret.
                Me.Document.Blocks.Clear()
                Me.Selection.Load(mem, DataFormats.Rtf)
            End Sub


            ''' <summary>
            ''' Switches every TextContainer to text editing through the shared flags and shows the
            ''' I-beam; hovering then keeps that mode until setMoveable is called.
            ''' </summary>
            Public Sub setTextEdit()
                move = False
                textEdit = True
                resize = False


                Me.Cursor = Cursors.IBeam

            End Sub

            ''' <summary>
            ''' The base call runs first, so the text box still handles the double-click itself
            ''' before text-edit mode is set.
            ''' </summary>
            Protected Overrides Sub OnPreviewMouseDoubleClick(e As MouseButtonEventArgs)
                MyBase.OnPreviewMouseDoubleClick(e)
                setTextEdit()


            End Sub

            ''' <summary>
            ''' Preview events tunnel from the container down to the text box, so the container has
            ''' already picked current_cursor by the time it is copied here. Without this copy, the
            ''' text box would show its own cursor over most of the frame.
            ''' </summary>
            Protected Overrides Sub OnPreviewMouseMove(ByVal e As MouseEventArgs)
                MyBase.OnPreviewMouseMove(e)
                Me.Cursor = current_cursor

            End Sub

        End Class

        ''' <summary>
        ''' Same object as Child, set by the constructor.
        ''' </summary>
        Public Property my_rtb_child As rtbChild

    End Class

    ''' <summary>
    ''' Border frame with the same drag, resize, arrow-key and stacking behaviour as TextContainer.
    ''' It differs in having its own shared flags, no text-edit mode, keyboard focus on press, and
    ''' larger pointer offsets when resizing.
    ''' </summary>
    Class ImageContainer
        Inherits Border

        ''' <summary>
        ''' Untyped, so it holds an Object; the constructor sets it to 0 before moveUp or moveDown
        ''' can step it.
        ''' </summary>
        Public Property zIndex
        Sub moveDown()
            zIndex -= 1
            Panel.setZIndex(Me, zIndex)

        End Sub
        Sub moveUp()
            zIndex += 1
            Panel.setZIndex(Me, zIndex)
        End Sub
        Sub New()
            zIndex = 0
            ' Focusable, so a pressed frame takes the arrow keys.
            Focusable = True
            Try

                BorderThickness = New Thickness(1)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Shared by all ImageContainer instances and separate from TextContainer's flags of the
        ''' same names.
        ''' </summary>
        Public Shared Property move = True
        Public Shared Property resize = False
        Dim resizeTarget = "E"

        ''' <summary>
        ''' Inset from the canvas sides used by the arrow-key, drag and resize clamps.
        ''' </summary>
        Public Property margin_end = 0

        Dim grabOffset As Point = New Point(0, 0)

        Private Shared _TextWeightModifier As FontStyleModifier

        Public Shared Property TextWeightModifier As FontStyleModifier
            Get
                Return _TextWeightModifier
            End Get
            Set(value As FontStyleModifier)
                _TextWeightModifier = value
            End Set
        End Property

        Private Shared _current_cursor As Cursor

        Private Shared Property current_cursor As Cursor
            Get
                Return _current_cursor
            End Get
            Set(value As Cursor)
                _current_cursor = value
            End Set
        End Property

        ''' <summary>
        ''' Records the grab point and takes keyboard focus, so later arrow keys reach
        ''' OnPreviewKeyDown.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseDown(e As MouseButtonEventArgs)
            grabOffset = Mouse.GetPosition(Me)
            Focus()
        End Sub

        ''' <summary>
        ''' Same one-unit nudge and clamping as TextContainer; Key.Left through Key.Down are the
        ''' four consecutive arrow values of the Key enumeration, which the range test below relies
        ''' on.
        ''' </summary>
        Protected Overrides Sub OnPreviewKeyDown(ByVal e As KeyEventArgs)

            MyBase.OnPreviewKeyDown(e)
            Dim parentCanvas As Canvas = CType(Me.Parent, Canvas)
            If e.Key = Key.Right Then
                If move = True Then
                    Dim cx As Double = Canvas.GetLeft(Me) + 1
                    If cx + Width >= parentCanvas.Width - margin_end Then

                        cx = parentCanvas.Width - Width - margin_end
                    End If

                    Canvas.SetLeft(Me, cx)

                End If
            ElseIf e.Key = Key.Left Then
                If move = True Then
                    Dim cx As Double = Canvas.GetLeft(Me) - 1
                    If cx <= margin_end Then
                        cx = margin_end
                    End If
                    Canvas.SetLeft(Me, cx)
                End If
            ElseIf e.Key = Key.Down Then

                If move = True Then
                    Dim cy As Double = Canvas.GetTop(Me) + 1
                    If cy + Height >= parentCanvas.Height - margin_end Then
                        cy = parentCanvas.Height - Height - margin_end
                    End If
                    Canvas.SetTop(Me, cy)
                End If
            ElseIf e.Key = Key.Up Then
                If move = True Then
                    Dim cy As Double = Canvas.GetTop(Me) - 1
                    If cy <= margin_end Then
                        cy = margin_end
                    End If
                    Canvas.SetTop(Me, cy)
                End If

            End If
            ' An arrow press is kept here, so keyboard navigation does not move the focus away.
            If e.Key >= Key.Left And e.Key <= Key.Down Then e.Handled = True

        End Sub

        ''' <summary>
        ''' A right-button press forces drag mode, overriding whatever edge the last hover selected.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseRightButtonDown(ByVal e As MouseButtonEventArgs)

            MyBase.OnPreviewMouseRightButtonDown(e)
            If e.RightButton = Input.MouseButtonState.Pressed Then
                move = True
                resize = False
            End If

        End Sub

        ''' <summary>
        ''' Raises the frame above its siblings during a left-button press; the release restores the
        ''' stored zIndex.
        ''' </summary>
        Protected Overrides Sub OnMouseLeftButtonDown(ByVal e As MouseButtonEventArgs)

            MyBase.OnMouseLeftButtonDown(e)
            Panel.SetZIndex(Me, 99999)
        End Sub

        Protected Overrides Sub OnMouseLeftButtonUp(ByVal e As MouseButtonEventArgs)

            MyBase.OnMouseLeftButtonUp(e)

            Panel.SetZIndex(Me, zIndex)

        End Sub

        Public Shared Property fileString As String = ""

        ''' <summary>
        ''' Same two-stage hover and drag logic as TextContainer, without a text-edit case, so the
        ''' interior always selects dragging.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseMove(ByVal e As MouseEventArgs)

            MyBase.OnPreviewMouseMove(e)
            If e.LeftButton = Input.MouseButtonState.Released Then
                Dim mp = Mouse.GetPosition(Me)
                Dim isNorth = mp.Y < 15
                Dim isWest = mp.X < 15
                Dim isEast = mp.X > Width - 15
                Dim isSouth = mp.Y > Height - 15


                If isNorth And isWest Then
                    current_cursor = Cursors.SizeNWSE
                    Cursor = Cursors.SizeNWSE
                    move = False
                    resize = True
                    resizeTarget = "NW"

                ElseIf isNorth And isEast Then
                    current_cursor = Cursors.SizeNESW
                    Me.Cursor = Cursors.SizeNESW
                    move = False
                    resize = True
                    resizeTarget = "NE"
                ElseIf isSouth And isEast Then
                    current_cursor = Cursors.SizeNWSE
                    Cursor = Cursors.SizeNWSE
                    move = False
                    resize = True
                    resizeTarget = "SE"
                ElseIf isSouth And isWest Then
                    current_cursor = Cursors.SizeNESW
                    Cursor = Cursors.SizeNESW
                    move = False
                    resize = True
                    resizeTarget = "SW"
                ElseIf isNorth Then
                    current_cursor = Cursors.SizeNS
                    Cursor = Cursors.SizeNS
                    move = False
                    resize = True
                    resizeTarget = "N"
                ElseIf isWest Then
                    Me.Cursor = Cursors.SizeWE
                    current_cursor = Cursors.SizeWE

                    move = False
                    resize = True
                    resizeTarget = "W"
                ElseIf isEast Then
                    current_cursor = Cursors.SizeWE
                    Cursor = Cursors.SizeWE
                    move = False
                    resize = True
                    resizeTarget = "E"
                ElseIf isSouth Then
                    current_cursor = Cursors.SizeNS
                    Cursor = Cursors.SizeNS
                    move = False
                    resize = True
                    resizeTarget = "S"

                Else
                    move = True
                    resize = False
                    current_cursor = Cursors.SizeAll
                    Cursor = Cursors.SizeAll


                End If

            End If

            If e.LeftButton = Input.MouseButtonState.Pressed And move = True And resize = False Then

                Dim mousePos = Mouse.GetPosition(Parent)
                Dim parentCanvas As Canvas = CType(Parent, Canvas)

                Dim x = mousePos.X - grabOffset.X
                Dim y = mousePos.Y - grabOffset.Y

                If x + Me.Width >= parentCanvas.Width - margin_end Then
                    x = parentCanvas.Width - Width - margin_end
                ElseIf x <= margin_end Then
                    x = margin_end
                End If

                ' The top limit here is margin_end, matching the left clamp.
                If y <= margin_end Then
                    y = margin_end
                ElseIf y + Me.Height >= parentCanvas.Height Then
                    y = parentCanvas.Height - Height - margin_end
                End If


                Canvas.SetLeft(Me, x)
                Canvas.SetTop(Me, y)
                Console.WriteLine(y)
            ElseIf e.LeftButton = Input.MouseButtonState.Pressed And move = False And resize = True Then
                ' Resize rules match TextContainer's, but the pointer is first offset outward by
                ' 20 units for single edges and 10 for corners, so the dragged edge lands that far
                ' beyond the pointer. For example, E with Left 50, Width 100 and the pointer at
                ' 180 uses 200, giving Width 150. The canvas-limit tests use the shifted value as
                ' well.
                Dim mousePos = Mouse.GetPosition(Parent)
                Dim parentCanvas As Canvas = CType(Parent, Canvas)


                If resizeTarget = "E" Then

                    Dim right_side = Canvas.GetLeft(Me) + Me.Width
                    Dim currentx = Mouse.GetPosition(parentCanvas).X + 20
                    Dim newwidth = currentx - right_side
                    Dim changeWidth = Width + newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx >= parentCanvas.Width - margin_end Then
                        changeWidth = Width
                    End If

                    Me.Width = changeWidth

                ElseIf resizeTarget = "S" Then


                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height
                    Dim currenty = Mouse.GetPosition(parentCanvas).Y + 20
                    Dim newheight = currenty - bottom_side
                    Dim changeHeight = Height + newheight

                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty >= parentCanvas.Height - margin_end Then
                        changeHeight = Height
                    End If

                    Height = changeHeight
                    Console.WriteLine(changeHeight)

                ElseIf resizeTarget = "SE" Then
                    Dim right_side = Canvas.GetLeft(Me) + Me.Width
                    Dim currentx = Mouse.GetPosition(parentCanvas).X + 10
                    Dim newwidth = currentx - right_side
                    Dim changeWidth = Width + newwidth

                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height
                    Dim currenty = Mouse.GetPosition(parentCanvas).Y + 10
                    Dim newheight = currenty - bottom_side
                    Dim changeHeight = Height + newheight
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx >= parentCanvas.Width - margin_end Then
                        changeWidth = Width
                    End If

                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty >= parentCanvas.Height - margin_end Then
                        changeHeight = Height
                    End If


                    Width = changeWidth
                    Height = changeHeight

                ElseIf resizeTarget = "W" Then
                    Dim right_side = Canvas.GetLeft(Me) + Me.Width

                    ' West: Left goes to 20 units left of the pointer, and the margin_end test
                    ' uses that shifted position.
                    Dim currentx = Mouse.GetPosition(parentCanvas).X - 20
                    Dim newwidth = right_side - currentx
                    Dim changeWidth = newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx <= margin_end Then
                        changeWidth = Width

                    Else
                        Canvas.SetLeft(Me, currentx)
                    End If

                    Me.Width = changeWidth
                ElseIf resizeTarget = "SW" Then
                    Dim right_side = Canvas.GetLeft(Me) + Me.Width

                    Dim currentx = Mouse.GetPosition(parentCanvas).X - 10
                    Dim newwidth = right_side - currentx
                    Dim changeWidth = newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx <= margin_end Then
                        changeWidth = Width

                    Else
                        Canvas.SetLeft(Me, currentx)

                    End If

                    Me.Width = changeWidth

                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height
                    Dim currenty = Mouse.GetPosition(parentCanvas).Y + 10
                    Dim newheight = currenty - bottom_side
                    Dim changeHeight = Height + newheight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty >= parentCanvas.Height - margin_end Then
                        changeHeight = Height
                    End If

                    Me.Height = changeHeight


                ElseIf resizeTarget = "N" Then
                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height

                    Dim currenty = Mouse.GetPosition(parentCanvas).Y - 20
                    Dim newHeight = bottom_side - currenty
                    Dim changeHeight = newHeight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty <= margin_end Then
                        changeHeight = Height

                    Else
                        Canvas.SetTop(Me, currenty)
                    End If

                    Me.Height = changeHeight

                ElseIf resizeTarget = "NW" Then
                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height

                    Dim currenty = Mouse.GetPosition(parentCanvas).Y - 10
                    Dim newHeight = bottom_side - currenty
                    Dim changeHeight = newHeight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty <= margin_end Then
                        changeHeight = Height

                    Else
                        Canvas.SetTop(Me, currenty)
                    End If

                    Me.Height = changeHeight

                    Dim right_side = Canvas.GetLeft(Me) + Me.Width

                    Dim currentx = Mouse.GetPosition(parentCanvas).X - 10
                    Dim newwidth = right_side - currentx
                    Dim changeWidth = newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx <= margin_end Then
                        changeWidth = Width

                    Else
                        Canvas.SetLeft(Me, currentx)
                    End If

                    Me.Width = changeWidth

                ElseIf resizeTarget = "NE" Then
                    Dim bottom_side = Canvas.GetTop(Me) + Me.Height

                    Dim currenty = Mouse.GetPosition(parentCanvas).Y - 10
                    Dim newHeight = bottom_side - currenty
                    Dim changeHeight = newHeight
                    If changeHeight < 40 Then
                        changeHeight = 40
                    ElseIf currenty <= margin_end Then
                        changeHeight = Height

                    Else
                        Canvas.SetTop(Me, currenty)
                    End If

                    Me.Height = changeHeight

                    Dim right_side = Canvas.GetLeft(Me) + Me.Width
                    Dim currentx = Mouse.GetPosition(parentCanvas).X + 10
                    Dim newwidth = currentx - right_side
                    Dim changeWidth = Width + newwidth
                    If changeWidth < 40 Then
                        changeWidth = 40
                    ElseIf currentx >= parentCanvas.Width - margin_end Then
                        changeWidth = Width
                    End If

                    Me.Width = changeWidth
                End If


            End If

        End Sub

    End Class

End Class
