' Main editor window of a quiz authoring tool. It has a side strip of numbered thumbnails, each
' paired by position with a backend box (an information page or one of four question kinds), and a
' central canvas where the selected box is edited. Selecting a thumbnail first stores the canvas
' into the box selected until then, then rebuilds the canvas from the new box, so the list entry
' for the box in view lags behind until a save step runs. Each session owns a random folder under
' Backend and Frontend: pictures go to its resources folder, Structure.xml to its structure folder
' and the HTML previews to the Frontend views folder; saving zips the Backend session folder and
' closing deletes both. A background counter refreshes the selected thumbnail and open previews
' once the user rests, and copy and paste of page elements and whole boxes pass XML text through
' the system clipboard under custom format names.
Imports System.IO.File
Imports System.IO
Imports System.Xml
Imports System.Diagnostics
Imports System.IO.Compression
Imports System.Linq
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media


<Serializable>
Partial Public Class MainForm
    Inherits Window


    ''' <summary>
    ''' Thumbnail strip that keeps two parallel lists: Children holds the TinyBox thumbnails and
    ''' AllBoxes the backend boxes, and position i in one belongs to position i in the other. Any
    ''' code that adds, removes or moves a box must change both lists at the same index, because the
    ''' window finds a thumbnail's data as AllBoxes(Children.IndexOf(thumbnail)).
    ''' </summary>
    Class orientation_control
        Inherits StackPanel
        ''' <summary>
        ''' Thumbnail currently highlighted; new thumbnails receive it as _parent_selected_child
        ''' when they are created, so each sees the selection as it stood at that moment.
        ''' </summary>
        Public Property mySelectedPanel As TinyBoxes.TinyBox
        ''' <summary>
        ''' Backend data for each thumbnail, in the same order as Children. The save methods below
        ''' replace entries whole rather than editing them.
        ''' </summary>
        Public Property AllBoxes As List(Of Boxes) = New List(Of Boxes)
        ''' <summary>
        ''' Entry of AllBoxes whose content is in the editor. The save methods find its slot with
        ''' IndexOf, so it must be the very object stored in the list; after a replacement the
        ''' window points it at the new entry.
        ''' </summary>
        Public Property selected_box As Boxes
        Public Property targetCopy As TinyBoxes.TinyBox

        Public Sub paste()


        End Sub
        Public Sub setSelectedBox(sender As Object, e As MouseEventArgs)


        End Sub


        ''' <summary>
        ''' Appends a blank information page to AllBoxes only; createFrontEndInformationBox adds the
        ''' matching thumbnail. The page starts white with a one-pixel square frame.
        ''' </summary>
        Public Sub createBackEndInformationBox()
            ' Builds a tiled gray checker brush: two 50 by 50 squares at opposite corners of a 100
            ' by 100 drawing, shrunk into an 8 by 8 pixel tile, so each gray square is 4 pixels
            ' wide and the frame reads as a dotted line. dotted builds the same brush.
            Dim rectc As New RectConverter
            Dim myBrush As New DrawingBrush()
            Dim myBrushDrawing As New DrawingGroup()
            Dim myBrushRectangle As New GeometryDrawing()
            Dim myGeometryGroup As New GeometryGroup()
            Dim myRectangleGeometry As New RectangleGeometry()
            myRectangleGeometry.Rect = rectc.ConvertFromString("0,0,50,50")
            Dim myRectangleGeometry2 As New RectangleGeometry()
            myRectangleGeometry2.Rect = rectc.ConvertFromString("50,50,50,50")
            myGeometryGroup.Children.Add(myRectangleGeometry)
            myGeometryGroup.Children.Add(myRectangleGeometry2)
            myBrushRectangle.Brush = Brushes.Gray
            myBrushRectangle.Geometry = myGeometryGroup
            myBrushDrawing.Children.Add(myBrushRectangle)
            myBrush.Drawing = myBrushDrawing
            myBrush.Viewport = rectc.ConvertFromString("0,0,8,8")
            myBrush.ViewportUnits = BrushMappingMode.Absolute
            myBrush.TileMode = TileMode.Tile


            Dim bc As New BrushConverter
            Dim targetInfoBox As New InformationBox
            targetInfoBox.MainBorderColor = "Transparent"
            targetInfoBox.MainBorderBrush = Brushes.Black
            targetInfoBox.MainBorderRadius = 0
            targetInfoBox.MainBorderThickness = 1
            targetInfoBox.MainBackColor =
                bc.ConvertFromString("White")
            targetInfoBox.backgroundType = "Color"
            ' Overrides the Black set above; the last assignment wins, so information pages start
            ' with the dotted frame.
            targetInfoBox.MainBorderBrush = myBrush
            AllBoxes.Add(targetInfoBox)
        End Sub
        ''' <summary>
        ''' Appends a blank question box to AllBoxes: 1 true-or-false, 2 multiple choice, 3 multiple
        ''' response, 4 input answer. Any other value adds nothing, and createFrontEndQuestionBox
        ''' then adds no thumbnail either, so the two lists stay aligned.
        ''' </summary>
        Public Sub createBackendQuestionBox(ByVal type As Integer)
            ' Same checker brush as in createBackEndInformationBox; here each branch overwrites it
            ' with Black right after assigning it.
            Dim rectc As New RectConverter
            Dim myBrush As New DrawingBrush()
            Dim myBrushDrawing As New DrawingGroup()
            Dim myBrushRectangle As New GeometryDrawing()
            Dim myGeometryGroup As New GeometryGroup()
            Dim myRectangleGeometry As New RectangleGeometry()
            myRectangleGeometry.Rect = rectc.ConvertFromString("0,0,50,50")
            Dim myRectangleGeometry2 As New RectangleGeometry()
            myRectangleGeometry2.Rect = rectc.ConvertFromString("50,50,50,50")
            myGeometryGroup.Children.Add(myRectangleGeometry)
            myGeometryGroup.Children.Add(myRectangleGeometry2)
            myBrushRectangle.Brush = Brushes.Gray
            myBrushRectangle.Geometry = myGeometryGroup
            myBrushDrawing.Children.Add(myBrushRectangle)
            myBrush.Drawing = myBrushDrawing
            myBrush.Viewport = rectc.ConvertFromString("0,0,8,8")
            myBrush.ViewportUnits = BrushMappingMode.Absolute
            myBrush.TileMode = TileMode.Tile

            Dim bc As New BrushConverter


            If type = 1 Then

                Dim targetQuestionBox As New TrueOrFalseBackEnd
                targetQuestionBox.answerString = ""
                targetQuestionBox.MainBorderColor = "Transparent"
                targetQuestionBox.MainBackColor =
                bc.ConvertFromString("White")
                targetQuestionBox.backgroundType = "Color"
                targetQuestionBox.MainBorderBrush = myBrush
                ' Assigned after the checker brush, so question boxes start with a solid black
                ' frame, the reverse of information pages.
                targetQuestionBox.MainBorderBrush = Brushes.Black
                targetQuestionBox.MainBorderRadius = 0
                targetQuestionBox.MainBorderThickness = 1
                AllBoxes.Add(targetQuestionBox)
            ElseIf type = 2 Then

                Dim targetQuestionBox As New MultipleChoiceBackEnd
                targetQuestionBox.answerString = ""
                targetQuestionBox.MainBorderColor = "Transparent"
                targetQuestionBox.MainBackColor =
bc.ConvertFromString("White")
                targetQuestionBox.backgroundType = "Color"
                targetQuestionBox.MainBorderBrush = myBrush
                targetQuestionBox.MainBorderBrush = Brushes.Black
                targetQuestionBox.MainBorderRadius = 0
                targetQuestionBox.MainBorderThickness = 1
                AllBoxes.Add(targetQuestionBox)

            ElseIf type = 3 Then

                Dim targetQuestionBox As New MultipleResponseBackend
                targetQuestionBox.answerString = ""
                targetQuestionBox.MainBorderColor = "Transparent"
                targetQuestionBox.MainBackColor =
bc.ConvertFromString("White")
                targetQuestionBox.backgroundType = "Color"
                targetQuestionBox.MainBorderBrush = myBrush
                targetQuestionBox.MainBorderBrush = Brushes.Black
                targetQuestionBox.MainBorderRadius = 0
                targetQuestionBox.MainBorderThickness = 1
                AllBoxes.Add(targetQuestionBox)

            ElseIf type = 4 Then

                Dim targetQuestionBox As New InputAnswerBackend
                targetQuestionBox.answerString = ""
                targetQuestionBox.MainBorderColor = "Transparent"
                targetQuestionBox.MainBackColor =
bc.ConvertFromString("White")
                targetQuestionBox.backgroundType = "Color"
                targetQuestionBox.MainBorderBrush = myBrush
                targetQuestionBox.MainBorderBrush = Brushes.Black
                targetQuestionBox.MainBorderRadius = 0
                targetQuestionBox.MainBorderThickness = 1
                AllBoxes.Add(targetQuestionBox)

            End If


        End Sub
        ''' <summary>
        ''' Backend first, then front end: the new TinyInfo is built from the last AllBoxes entry,
        ''' which is the page just appended, and it is added as the last child, so both lists grow
        ''' at the same index.
        ''' </summary>
        Public Sub createFrontEndInformationBox()
            createBackEndInformationBox()
            Dim targetTinyInfoBox As New TinyBoxes.TinyInfo(AllBoxes(AllBoxes.Count - 1))
            targetTinyInfoBox.myStackParent = Me
            targetTinyInfoBox._parent_selected_child = mySelectedPanel
            Me.Children.Add(targetTinyInfoBox)
            targetTinyInfoBox.setNumber()

        End Sub
        ''' <summary>
        ''' Appends the backend question first and then a thumbnail of the same kind at the end of
        ''' Children. Unlike TinyInfo, the question thumbnails take no box in their constructor; the
        ''' window reaches their data through the shared index.
        ''' </summary>
        Public Sub createFrontEndQuestionBox(ByVal type As Integer)
            createBackendQuestionBox(type)
            If type = 1 Then

                Dim targetQuestionBox As New TinyBoxes.tiny_true_or_false
                targetQuestionBox.myStackParent = Me
                targetQuestionBox._parent_selected_child = mySelectedPanel
                Me.Children.Add(targetQuestionBox)
                targetQuestionBox.setNumber()
            ElseIf type = 2 Then


                Dim targetQuestionBox As New TinyBoxes.tiny_multiple_choice
                targetQuestionBox.myStackParent = Me
                targetQuestionBox._parent_selected_child = mySelectedPanel
                Me.Children.Add(targetQuestionBox)
                targetQuestionBox.setNumber()
            ElseIf type = 3 Then


                Dim targetQuestionBox As New TinyBoxes.tiny_multiple_response
                targetQuestionBox.myStackParent = Me
                targetQuestionBox._parent_selected_child = mySelectedPanel
                Me.Children.Add(targetQuestionBox)
                targetQuestionBox.setNumber()
            ElseIf type = 4 Then


                Dim targetQuestionBox As New TinyBoxes.tiny_input_answer
                targetQuestionBox.myStackParent = Me
                targetQuestionBox._parent_selected_child = mySelectedPanel
                Me.Children.Add(targetQuestionBox)
                targetQuestionBox.setNumber()

            End If

        End Sub

        ''' <summary>
        ''' Adds a thumbnail alone: no AllBoxes entry is appended and _parent_selected_child is left
        ''' unset.
        ''' </summary>
        Public Sub createFrontEndTrueOrFalse()
            Dim targetTrueOrFalse As New TinyBoxes.tiny_true_or_false
            targetTrueOrFalse.myStackParent = Me
            Me.Children.Add(targetTrueOrFalse)
            targetTrueOrFalse.setNumber()


        End Sub
        ''' <summary>
        ''' Same as createFrontEndTrueOrFalse, for a multiple-choice thumbnail.
        ''' </summary>
        Public Sub createFrontEndMultipleChoice()
            Dim targetMultipleChoice As New TinyBoxes.tiny_multiple_choice
            targetMultipleChoice.myStackParent = Me
            Me.Children.Add(targetMultipleChoice)
            targetMultipleChoice.setNumber()


        End Sub
        ''' <summary>
        ''' Adds a thumbnail for a page that is already in AllBoxes without touching the list;
        ''' loadAll uses it to rebuild the strip.
        ''' </summary>
        Public Sub loadInfoBox(ByVal target As InformationBox)

            Dim targetTinyBox As New TinyBoxes.TinyInfo(target)
            targetTinyBox.myStackParent = Me
            targetTinyBox._parent_selected_child = mySelectedPanel
            Me.Children.Add(targetTinyBox)
            targetTinyBox.setNumber()

        End Sub

        ''' <summary>
        ''' Removes the thumbnails only; AllBoxes keeps all of its entries.
        ''' </summary>
        Public Sub clearAll()
            Me.Children.Clear()

        End Sub
        ''' <summary>
        ''' Rebuilds the strip from AllBoxes. The loop variable is typed InformationBox, so each
        ''' entry is converted to it and the loop expects only information pages.
        ''' </summary>
        Public Sub loadAll()


            For Each i As InformationBox In AllBoxes
                loadInfoBox(i)
            Next


        End Sub
        ''' <summary>
        ''' Replaces the selected entry with newInfoBox when that entry is an information page;
        ''' otherwise the list is untouched. If selected_box is not in the list, IndexOf gives -1
        ''' and the indexer throws, which this method swallows, while the four question versions
        ''' below let it propagate.
        ''' </summary>
        Public Sub saveInfoBox(ByVal newInfoBox As InformationBox)
            Try
                Dim duplicateFind As InformationBox = TryCast(selected_box, InformationBox)
                'send in a backSaved infoBox to the selected validate type box
                If duplicateFind IsNot Nothing Then
                    Dim index As Integer = AllBoxes.IndexOf(selected_box)
                    AllBoxes(index) = newInfoBox
                End If
            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Same replacement rule for a true-or-false box: the new object takes the slot only when
        ''' the selected entry is of that kind, so a value from one editor cannot overwrite a box of
        ''' another type.
        ''' </summary>
        Public Sub saveTrueOrFalse(ByVal newTf As TrueOrFalseBackEnd)
            Dim duplicateFind As TrueOrFalseBackEnd = TryCast(selected_box, TrueOrFalseBackEnd)
            'send in a TF to the selected validate type box
            If duplicateFind IsNot Nothing Then
                Dim index As Integer = AllBoxes.IndexOf(selected_box)
                AllBoxes(index) = newTf
            End If
        End Sub

        Public Sub saveMultipleChoice(ByVal newMc As MultipleChoiceBackEnd)
            Dim duplicateFind As MultipleChoiceBackEnd = TryCast(selected_box, MultipleChoiceBackEnd)
            'send in a mC to the selected validate type box
            If duplicateFind IsNot Nothing Then
                Dim index As Integer = AllBoxes.IndexOf(selected_box)
                AllBoxes(index) = newMc
            End If
        End Sub

        Public Sub saveMultipleResponse(ByVal newMr As MultipleResponseBackend)
            Dim duplicateFind As MultipleResponseBackend = TryCast(selected_box, MultipleResponseBackend)
            'send in a Mr to the selected validate type box
            If duplicateFind IsNot Nothing Then
                Dim index As Integer = AllBoxes.IndexOf(selected_box)
                AllBoxes(index) = newMr
            End If
        End Sub

        Public Sub saveInputAnswer(ByVal newIA As InputAnswerBackend)
            Dim duplicateFind As InputAnswerBackend = TryCast(selected_box, InputAnswerBackend)

            'send in a IA to the selected validate type box
            If duplicateFind IsNot Nothing Then
                Dim index As Integer = AllBoxes.IndexOf(selected_box)
                AllBoxes(index) = newIA
            End If
        End Sub


        ''' <summary>
        ''' Light tint behind the strip: DodgerBlue's 30, 144, 255 at alpha 50 of 255, about 20
        ''' percent opacity, so the solid DodgerBlue of a selected thumbnail stands out.
        ''' </summary>
        Public Sub New()
            Me.Background = New SolidColorBrush(Color.FromArgb(50, 30, 144, 255))
        End Sub


        ''' <summary>
        ''' Runs setNumber on every thumbnail after the order of Children changes, as removeBox and
        ''' insertPasteBox do. Each child is cast to TinyBox, so Children must hold only thumbnails.
        ''' </summary>
        Public Sub setBoxNumber()
            Dim i As TinyBoxes.TinyBox
            For Each i In Children
                i.setNumber()
            Next

        End Sub
    End Class

    ''' <summary>
    ''' Last Border on the canvas that received a mouse press, set by setTargetElement; the context
    ''' menu commands act on it.
    ''' </summary>
    Private element_target As Border
    ''' <summary>
    ''' Set only through set_insert_controls_ClipBoard.
    ''' </summary>
    Private insert_controls_clipboard As Border
    ''' <summary>
    ''' Set to Information_Box when a thumbnail added through addInformationBox is pressed.
    ''' </summary>
    Public Property selected_box_type As String
    ''' <summary>
    ''' The thumbnail strip; Window_Loaded places it inside orientation_scroll.
    ''' </summary>
    Private flow As New orientation_control
    ''' <summary>
    ''' Name of this session's folders under Backend and Frontend. It is drawn once when the window
    ''' is built and replaced only if initialize_backend cannot create the folders.
    ''' </summary>
    Public folderProcess = randomString()
    Public main_directory = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Turned on by a press inside the strip; scrollingMachine scrolls only while it is set.
    ''' </summary>
    Private flowFocus As Boolean = False
    Private Sub button_click1(sender As Object, e As RoutedEventArgs)

        Dim htmlConvert As New HTMLConverter.RTF_To_HTML_2
    End Sub
    ''' <summary>
    ''' Returns 31 letters, for index 0 to 30. Random.Next excludes its upper bound, so each code
    ''' lies in 65 to 89, the capitals A through Y.
    ''' </summary>
    Public Function randomString()
        Dim stringstorage As String = ""
        Dim generator As New Random
        For index = 0 To 30
            Dim letter = generator.Next(65, 90)
            stringstorage = stringstorage & Chr(letter)
        Next
        Return stringstorage
    End Function
    ''' <summary>
    ''' Prepares the working folders, which are relative to the process's current directory. Backend
    ''' is wiped only when no other copy of the program is running, because running copies keep
    ''' their own session folders in it; Frontend is never wiped here. Each run then adds its
    ''' session folder, with structure and resources under Backend and views under Frontend.
    ''' </summary>
    Private Sub initialize_backend()
        ' GetProcessesByName also returns this process, so more than one match means another copy
        ' is running.
        Dim other_instance_running As Boolean = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location)).Count > 1
        If Not other_instance_running AndAlso Directory.Exists("Backend") Then
            Directory.Delete("Backend", True)
        End If
        If Not Directory.Exists("Backend") Then
            Directory.CreateDirectory("Backend")
        End If
        If Not Directory.Exists("Frontend") Then

            Directory.CreateDirectory("FrontEnd")

        End If
        ' If the session folders cannot be created, a new name is drawn and tried once; a second
        ' failure is not caught here.
        Try


            Directory.CreateDirectory(Path.Combine("Backend", folderProcess))
            Directory.CreateDirectory(Path.Combine("Frontend", folderProcess))
        Catch ex As Exception
            folderProcess = randomString()
            Directory.CreateDirectory(Path.Combine("Backend", folderProcess))
            Directory.CreateDirectory(Path.Combine("Frontend", folderProcess))

        End Try


        Dim savedFolder = Path.Combine("Backend", folderProcess)
        Dim savedFolderFrontEnd = Path.Combine("Frontend", folderProcess)

        ' These three folders are the targets used later: resources by loadResourceImage,
        ' structure by createStructureXml, views by createBoxView and createTotalView. savefile
        ' zips the Backend session folder, so the file holds structure and resources.
        Dim [structure] As DirectoryInfo = Directory.CreateDirectory(Path.Combine(savedFolder, "structure"))
        Dim resources As DirectoryInfo = Directory.CreateDirectory(Path.Combine(savedFolder, "resources"))
        Dim frontEndstructure As DirectoryInfo = Directory.CreateDirectory(Path.Combine(savedFolderFrontEnd, "views"))

    End Sub

    ''' <summary>
    ''' The startup order matters: the folders exist before anything is written, the strip is in
    ''' place before the first page is made, and that page is selected and loaded so the editor
    ''' begins on a box. The first thumbnail is highlighted here by hand, since loadCanvas has not
    ''' run yet.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Me.initialize_backend()
        main_control_group.SelectedIndex = 1
        ' The container tools start out pointed at the page itself, until a text or picture is
        ' pressed.
        containerManipulator.targetContainer = main_editor_border
        borderFormat.targetContainer = main_editor_border
        BorderAdjuster.targetContainer = main_editor_border
        BackgroundImageHandler.targetContainer = main_editor_border
        ' A selection change in any text container sets B, I and U from the selected text.
        InsertControls.TextContainer.TextWeightModifier = FontStyleEditorMain
        orientation_scroll.Content = flow
        flow.createFrontEndInformationBox()

        ' The page just created is the last child and, at startup, the only one, which is why
        ' AllBoxes(0) below is its data.
        Dim targetBox As TinyBoxes.TinyBox = TryCast(flow.Children(flow.Children.Count - 1), TinyBoxes.TinyBox)
        AddHandler targetBox.PreviewMouseDown, AddressOf loadCanvas
        Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
        targetBox.ContextMenu = myCM
        targetBox.Background = Brushes.DodgerBlue
        targetBox._selected = True
        flow.selected_box = flow.AllBoxes(0)
        flow.mySelectedPanel = targetBox

        ' Dragging inside the strip scrolls it near its edges; see scrollingMachine.
        AddHandler flow.MouseMove, AddressOf scrollingMachine
        AddHandler flow.MouseDown, AddressOf setFlowfocus


        ' Draws the blank first page on the canvas; this is the window's loadInfoBox, not the
        ' strip's.
        loadInfoBox(DirectCast(flow.AllBoxes(0), InformationBox))

    End Sub


    Private Sub setFlowfocus(sender As Object, e As MouseEventArgs)

        flowFocus = True
    End Sub

    ''' <summary>
    ''' Auto-scrolls the strip while the left button is held after a press in it. cursorY is
    ''' measured against the strip's content, so subtracting VerticalOffset gives the distance from
    ''' the top of the visible area. Scrolling happens once per mouse move event, so it advances
    ''' only while the pointer keeps moving.
    ''' </summary>
    Private Sub scrollingMachine(sender As Object, e As MouseEventArgs)
        'check if scrolling condition is met 
        If flowFocus And e.LeftButton = MouseButtonState.Pressed Then
            Dim cursorY As Double = e.GetPosition(flow).Y
            Dim boundary As Double = 60
            Dim speed As Double = 0.4
            Dim scrollOffset = orientation_scroll.VerticalOffset


            ' Worked example with ActualHeight 500: a pointer 30 from the top scrolls up 0.4, at
            ' 10 up 0.7; at 460 it scrolls down 0.4 and at 490 down 0.7; anywhere from 60 to 440
            ' nothing happens.
            If (cursorY - scrollOffset) < boundary Then
                If ((cursorY - scrollOffset) < 20) Then
                    Dim adjustedSpeed As Double = speed + 0.3
                    orientation_scroll.ScrollToVerticalOffset(orientation_scroll.VerticalOffset - adjustedSpeed)

                Else
                    orientation_scroll.ScrollToVerticalOffset(orientation_scroll.VerticalOffset - speed)
                End If

            ElseIf (cursorY - scrollOffset) > (orientation_scroll.ActualHeight - boundary) Then
                If ((cursorY - scrollOffset) > (orientation_scroll.ActualHeight - 20)) Then
                    Dim adjustedSpeed As Double = speed + 0.3
                    orientation_scroll.ScrollToVerticalOffset(orientation_scroll.VerticalOffset + adjustedSpeed)

                Else
                    orientation_scroll.ScrollToVerticalOffset(orientation_scroll.VerticalOffset + speed)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Removes this session's files and folders at exit. Files are deleted one by one, each in its
    ''' own Try, so a locked file does not stop the rest. Directory.Delete without the recursive
    ''' flag needs an empty folder, so folders go innermost first; if any file survived, that Delete
    ''' throws, the outer Catch ends the method and the remaining folders stay. The shared Backend
    ''' and Frontend folders are left for other running copies.
    ''' </summary>
    Public Sub closeProcess()
        Try
            Dim resourceFolder = Path.Combine("Backend", folderProcess)
            Dim frontEndFolder = Path.Combine("Frontend", folderProcess)
            Dim savedFolder = Path.Combine(resourceFolder, "resources")
            Dim structureFolder = Path.Combine(resourceFolder, "structure")
            Dim resourceFolderFrontEnd = Path.Combine(frontEndFolder, "views")
            Dim fileList As String() = Directory.GetFiles(savedFolder)
            Dim structureList As String() = Directory.GetFiles(structureFolder)
            Dim resourceFolderFrontList As String() = Directory.GetFiles(resourceFolderFrontEnd)
            For Each savePath As String In fileList
                Try
                    Delete(savePath)
                Catch ex As Exception

                End Try

            Next
            For Each structureStorage As String In structureList
                Try
                    Delete(structureStorage)
                Catch ex As Exception

                End Try
            Next
            For Each pageStorage As String In resourceFolderFrontList
                Try
                    Delete(pageStorage)

                Catch ex As Exception

                End Try
            Next
            'get all the resources folder and delete it
            Directory.Delete(savedFolder)
            Directory.Delete(structureFolder)
            Directory.Delete(resourceFolderFrontEnd)
            Directory.Delete(resourceFolder)
            Directory.Delete(frontEndFolder)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Runs as the window closes, so the session folders do not outlive it.
    ''' </summary>
    Private Sub MainWindowControl_Closing(sender As Object, e As ComponentModel.CancelEventArgs)
        closeProcess()
    End Sub


    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)



    End Sub


    ''' <summary>
    ''' Lets the user pick a picture and puts it on the canvas as a 100 by 40 ImageContainer at
    ''' 15,15 with the dotted frame. The container is built before the dialog but added only after
    ''' OK, so a cancelled dialog leaves the canvas as it was. Any failure, such as an unreadable
    ''' file, is written to the console and nothing is added.
    ''' </summary>
    Private Sub setImage(sender As Object, e As RoutedEventArgs)
        ' Resets the idle counter, so the preview refresh waits until the user stops working; see
        ' addtime.
        timing = 0
        Try
            Dim imageOBJ As New InsertControls.ImageContainer
            Dim imageSelector As New System.Windows.Forms.OpenFileDialog
            imageSelector.Filter = "Image Files|*.jpg;*.png;*.gif"
            Dim imageCheckResult As System.Windows.Forms.DialogResult = imageSelector.ShowDialog

            ' One above the number of elements, so the new picture is drawn over the existing
            ' ones: with 3 elements on the canvas it gets 4.
            imageOBJ.zIndex = main_editor_canvas.Children.Count + 1
            Canvas.SetZIndex(imageOBJ, imageOBJ.zIndex)
            If imageCheckResult = Forms.DialogResult.OK Then
                'load into the resources folder in order for future saves
                Dim myCM As ContextMenu = TryCast(Me.FindResource("ImageContainerMenuStrip"), ContextMenu)
                imageOBJ.ContextMenu = myCM
                ' A press with either button makes it the context menu target; releasing a button
                ' points the border tools at it.
                AddHandler imageOBJ.PreviewMouseRightButtonDown, AddressOf setTargetElement
                AddHandler imageOBJ.PreviewMouseLeftButtonDown, AddressOf setTargetElement
                AddHandler imageOBJ.PreviewMouseUp, AddressOf setTargetImage
                imageOBJ.Width = 100
                imageOBJ.Height = 40
                imageOBJ.Background = Brushes.Transparent
                Dim finalImage As New ImageBrush
                Dim currentFile As New FileInfo(imageSelector.FileName)
                Dim inMemoryImage = loadResourceImage(imageSelector.FileName)
                finalImage.ImageSource = inMemoryImage
                finalImage.Stretch = Stretch.Fill
                imageOBJ.Background = finalImage
                Canvas.SetLeft(imageOBJ, 15)
                Canvas.SetTop(imageOBJ, 15)
                dotted(imageOBJ)
                main_editor_canvas.Children.Add(imageOBJ)

            End If
        Catch ex As Exception
            Console.WriteLine(ex)
        End Try

    End Sub


    ''' <summary>
    ''' The picture is copied into the resources folder so the zipped quiz carries it, and loaded
    ''' from that copy's full path, whose file URI the previews show (a relative Uri would be
    ''' looked up among the program's own resources). A file with the same name is overwritten,
    ''' and if the write fails, the copy already there is used.
    ''' </summary>
    Public Function loadResourceImage(ByVal fileName As String) As System.Windows.Media.Imaging.BitmapImage
        Dim filebytes As Byte() = File.ReadAllBytes(fileName)
        Dim savedFolder = Path.Combine(Path.Combine("Backend", folderProcess), "resources")
        Dim savePath = Path.Combine(savedFolder, Path.GetFileName(fileName))
        Try
            File.WriteAllBytes(savePath, filebytes)
        Catch ex As Exception
            'dont save the file again
        End Try
        Dim resourceImage As New System.Windows.Media.Imaging.BitmapImage()
        resourceImage.BeginInit()
        ' Read whole at once, so the copy is not held open and can still be replaced or deleted.
        resourceImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        resourceImage.UriSource = New Uri(Path.GetFullPath(savePath))
        resourceImage.EndInit()
        Return resourceImage
    End Function

    ''' <summary>
    ''' Handler for presses on thumbnails made by addInformationBox; it runs after loadCanvas
    ''' because it was attached second.
    ''' </summary>
    Private Sub setBoxTypeInformation(sender As Object, e As MouseEventArgs)
        selected_box_type = "Information_Box"

    End Sub


    ''' <summary>
    ''' Adds a blank page at the end of the strip and wires its thumbnail. The new page is not
    ''' selected; pressing it later calls loadCanvas, which stores the current page first.
    ''' </summary>
    Private Sub addInformationBox()
        flow.createFrontEndInformationBox()


        Dim targetBox As TinyBoxes.TinyBox = TryCast(flow.Children(flow.Children.Count - 1), TinyBoxes.TinyBox)

        AddHandler targetBox.PreviewMouseDown, AddressOf loadCanvas
        Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
        targetBox.ContextMenu = myCM
        AddHandler targetBox.PreviewMouseDown, AddressOf setBoxTypeInformation
    End Sub

    Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        addInformationBox()
    End Sub
    ''' <summary>
    ''' Adds a question of the kind chosen in QuestionTypeSelector, mapping positions 0 to 3 to
    ''' types 1 to 4. With nothing selected SelectedIndex is -1, mytype becomes 0, and
    ''' createFrontEndQuestionBox adds no box.
    ''' </summary>
    Private Sub addQuestionBox()
        Dim mytype As Integer = QuestionTypeSelector.SelectedIndex + 1
        flow.createFrontEndQuestionBox(mytype)
        Dim targetBox As TinyBoxes.TinyBox = TryCast(flow.Children(flow.Children.Count - 1), TinyBoxes.TinyBox)

        Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
        targetBox.ContextMenu = myCM
        ' loadModifier takes no parameters; Visual Basic's relaxed delegate conversion lets it
        ' serve as this handler.
        AddHandler targetBox.PreviewMouseDown, AddressOf loadModifier

        AddHandler targetBox.PreviewMouseDown, AddressOf loadCanvas


    End Sub
    Private Sub loadModifier()

    End Sub
    ''' <summary>
    ''' Copies the page in the editor into boxSave and returns it: background, frame, and a fresh
    ''' copy of every text and picture on the canvas. The frame is read from one corner and one
    ''' side, because loadInfoBox applies a single radius and thickness all round. On any exception
    ''' it returns boxSave with whatever was filled in so far, so a caller can receive a partly
    ''' copied page.
    ''' </summary>
    Private Function SaveInfoBoxProgress(ByVal boxSave As InformationBox) As InformationBox
        'this function corresponds to save progress of a main infobox or just a canvas
        Try
            Dim bc As New BrushConverter
            ' An ImageBrush background is kept as an image; any other brush, including Nothing, is
            ' stored as the page color.
            Dim background As ImageBrush = TryCast(main_editor_border.Background, ImageBrush)
            Dim BorderBackgroundTypeBack As String
            If background Is Nothing Then
                BorderBackgroundTypeBack = "Color"
            Else
                BorderBackgroundTypeBack = "Image"
            End If
            If BorderBackgroundTypeBack = "Color" Then
                boxSave.backgroundType = "Color"
                Try
                    Dim bg As Brush
                    bg = main_editor_border.Background
                    boxSave.MainBackColor = bg
                Catch ex As Exception
                    boxSave.MainBackColor = bc.ConvertFromString("Transparent")
                End Try

            Else
                boxSave.backgroundType = "Image"
                Try
                    Dim bg As ImageBrush
                    bg = TryCast(main_editor_border.Background, ImageBrush)

                    boxSave.MainBorderBackgroundImage = bg
                Catch ex As Exception


                End Try

            End If


            boxSave.MainBorderRadius = main_editor_border.CornerRadius.BottomLeft
            boxSave.MainBorderThickness = main_editor_border.BorderThickness.Right
            boxSave.MainBorderBrush = main_editor_border.BorderBrush

            ' New containers are made instead of storing the ones on the canvas, because a WPF
            ' element can have only one parent: the originals stay on the canvas, and loadInfoBox
            ' can add the copies to it later once it has been cleared.
            Dim savedListTextBorder As New List(Of InsertControls.TextContainer)
            Dim savedListImageBorder As New List(Of InsertControls.ImageContainer)
            ' The loop variable is typed Border, so a canvas child that is not a Border throws
            ' here and the Catch returns the page unfinished.
            For Each i As Border In main_editor_canvas.Children
                Dim TextS As InsertControls.TextContainer = TryCast(i, InsertControls.TextContainer)
                Dim imageS As InsertControls.ImageContainer = TryCast(i, InsertControls.ImageContainer)
                'convert the 2 borders which contains something to save
                If Not TextS Is Nothing Then

                    ' The copy gets the same context menu and handlers that addTextBox gives a new
                    ' box, so it behaves the same when loadInfoBox puts it back.
                    Dim child As New InsertControls.TextContainer
                    child.zIndex = TextS.zIndex

                    Dim myCM As ContextMenu = TryCast(Me.FindResource("TextContainerMenuStrip"), ContextMenu)
                    child.my_rtb_child.ContextMenu = myCM


                    ' Content is carried across as RTF text, which gives the copy its own
                    ' document.
                    child.my_rtb_child.setRtf(TextS.my_rtb_child.getRtf())
                    child.Background = TextS.Background
                    ' dotted sets the checker frame, which the next line replaces with the
                    ' original's brush, so the copy keeps whatever frame the original had.
                    dotted(child)
                    child.BorderBrush = TextS.BorderBrush
                    child.CornerRadius = TextS.CornerRadius
                    child.BorderThickness = TextS.BorderThickness


                    child.Width = TextS.Width
                    child.Height = TextS.Height


                    child.my_rtb_child.Document.TextAlignment =
                        TextS.my_rtb_child.Document.TextAlignment
                    Canvas.SetLeft(child, Canvas.GetLeft(TextS))
                    Canvas.SetTop(child, Canvas.GetTop(TextS))
                    AddHandler child.PreviewMouseDown, AddressOf setTextEditTarget



                    'add the container on the textElement
                    AddHandler child.PreviewMouseRightButtonDown, AddressOf setTargetElement
                    AddHandler child.PreviewMouseLeftButtonDown, AddressOf setTargetElement
                    savedListTextBorder.Add(child)
                End If
                If Not imageS Is Nothing Then
                    ' Picture copies take the original's size, frame, position and background
                    ' brush; their z-order comes back from zIndex when loadInfoBox adds them.
                    Dim child As New InsertControls.ImageContainer
                    child.zIndex = imageS.zIndex
                    Dim myCM As ContextMenu = TryCast(Me.FindResource("ImageContainerMenuStrip"), ContextMenu)
                    child.ContextMenu = myCM
                    AddHandler child.PreviewMouseRightButtonDown, AddressOf setTargetElement
                    AddHandler child.PreviewMouseLeftButtonDown, AddressOf setTargetElement

                    child.BorderBrush = imageS.BorderBrush
                    child.CornerRadius = imageS.CornerRadius
                    child.BorderThickness = imageS.BorderThickness
                    child.Background = imageS.Background


                    child.Width = imageS.Width
                    child.Height = imageS.Height

                    Canvas.SetLeft(child, Canvas.GetLeft(imageS))
                    Canvas.SetTop(child, Canvas.GetTop(imageS))
                    savedListImageBorder.Add(child)
                End If
            Next
            boxSave.TextContents = savedListTextBorder
            boxSave.ImageContents = savedListImageBorder

            Return boxSave

        Catch ex As Exception
            Return boxSave
        End Try

    End Function

    ''' <summary>
    ''' Returns the editor to an empty page: no elements, transparent, no frame. loadInfoBox starts
    ''' from this so nothing of the previous page remains.
    ''' </summary>
    Private Sub Totalclear()
        Dim bc As New BrushConverter
        main_editor_canvas.Children.Clear()
        main_editor_border.Background = bc.ConvertFromString("Transparent")
        main_editor_border.BorderThickness = New Thickness(0)
        main_editor_border.CornerRadius = New CornerRadius(0)
        main_editor_border.BorderBrush = bc.ConvertFromString("black")
    End Sub

    ''' <summary>
    ''' Shows a stored page in the editor. The containers held by the box are added to the canvas
    ''' themselves, not copies, so edits made afterwards change those stored objects until the next
    ''' save replaces the box.
    ''' </summary>
    Private Sub loadInfoBox(ByVal boxRead As InformationBox)

        Totalclear()
        main_editor_border.BorderBrush = boxRead.MainBorderBrush
        main_editor_border.BorderThickness = New Thickness(boxRead.MainBorderThickness)
        main_editor_border.CornerRadius = New CornerRadius(boxRead.MainBorderRadius)
        ' Any backgroundType other than Color is treated as an image.
        If boxRead.backgroundType = "Color" Then
            main_editor_border.Background = boxRead.MainBackColor
        Else
            main_editor_border.Background = boxRead.MainBorderBackgroundImage
        End If

        'if a textBox exist it will load the textBox
        For Each i As InsertControls.TextContainer In boxRead.TextContents

            ' The copy made in SaveInfoBoxProgress carries no Canvas.ZIndex value of its own, only
            ' zIndex, so the z-order is applied again here.
            Dim savedIndex As Integer = i.zIndex
            ' A container that cannot be added, for example one that still has a parent, is
            ' skipped and the rest still load.
            Try

                Canvas.SetZIndex(i, savedIndex)
                AddHandler i.PreviewMouseLeftButtonDown,
                AddressOf setTextEditTarget
                AddHandler i.PreviewMouseRightButtonDown, AddressOf setTargetElement
                AddHandler i.PreviewMouseLeftButtonDown, AddressOf setTargetElement
                'add the container on the textElement
                main_editor_canvas.Children.Add(i)

            Catch ex As Exception

            End Try


        Next
        For Each i As InsertControls.ImageContainer In boxRead.ImageContents

            Dim savedIndex As Integer = i.zIndex
            Try

                Canvas.SetZIndex(i, savedIndex)
                ' Pictures get only the mouse-up handler here; the copy from SaveInfoBoxProgress
                ' already carries the two press handlers.
                AddHandler i.PreviewMouseUp, AddressOf setTargetImage
                main_editor_canvas.Children.Add(i)


            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Saves the quiz: writes Structure.xml into the Backend session folder, then zips that whole
    ''' folder, structure and pictures, into the .dgq file the user picks. A cancelled dialog leaves
    ''' FileName empty, so nothing is written.
    ''' </summary>
    Private Sub savefile()

        'save the structure of the current box


        createStructureXml()

        Dim savedFolder = Path.Combine("Backend", folderProcess)

        Dim save_file_dialogue As New System.Windows.Forms.SaveFileDialog
        save_file_dialogue.Filter = "digital quiz Files|*.dgq;"
        save_file_dialogue.ShowDialog()
        If Not String.IsNullOrEmpty(save_file_dialogue.FileName) Then
            Try
                'save the files here


                If File.Exists(save_file_dialogue.FileName) Then
                    File.Delete(save_file_dialogue.FileName)
                End If

                ' The archive holds the folder's contents at its root, structure and resources,
                ' without the session folder's own name.
                ZipFile.CreateFromDirectory(savedFolder, save_file_dialogue.FileName)
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try

        End If

    End Sub

    Private Sub set_insert_controls_ClipBoard(target_insert As Border)
        insert_controls_clipboard = target_insert
    End Sub

    ''' <summary>
    ''' Context menu command: removes element_target when it is a text container; any other element
    ''' is left alone.
    ''' </summary>
    Private Sub removeTextContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.TextContainer = TryCast(element_target, InsertControls.TextContainer)
        If Not targetBorder Is Nothing Then
            main_editor_canvas.Children.Remove(targetBorder)
        End If
    End Sub
    Private Sub transformTextContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.TextContainer = TryCast(element_target, InsertControls.TextContainer)
        If Not targetBorder Is Nothing Then

            targetBorder.setMoveable()

        End If
    End Sub
    ''' <summary>
    ''' Puts the text container on the clipboard as XML text under the custom format name
    ''' TextContainer, which pasteContainer looks for.
    ''' </summary>
    Private Sub copyTextContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.TextContainer = TryCast(element_target, InsertControls.TextContainer)
        If Not targetBorder Is Nothing Then
            Dim myConverter As New XMLConverter()
            Dim temp = myConverter.convertTextContainerToXML(targetBorder, True)

            System.Windows.Clipboard.SetData("TextContainer", temp)
        End If

    End Sub
    ''' <summary>
    ''' Pastes from the clipboard, trying TextContainer before ImageContainer, so when both formats
    ''' are present only the text is pasted. The parsed object serves only as a source of values: a
    ''' new container is built and wired like those from addTextBox and setImage, then placed on top
    ''' with zIndex one above the element count.
    ''' </summary>
    Private Sub pasteContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim myConverter As New XMLConverter()
        If System.Windows.Clipboard.ContainsData("TextContainer") Then
            Dim textXml As Object = System.Windows.Clipboard.GetData("TextContainer")
            Dim targetTextContainer As InsertControls.TextContainer = myConverter.parseTextContainer(textXml, True)
            If Not targetTextContainer Is Nothing Then
                Dim child As New InsertControls.TextContainer

                child.zIndex = main_editor_canvas.Children.Count + 1
                Canvas.SetZIndex(child, child.zIndex)

                Dim myCM As ContextMenu = TryCast(Me.FindResource("TextContainerMenuStrip"), ContextMenu)

                child.my_rtb_child.ContextMenu = myCM


                child.my_rtb_child.setRtf(targetTextContainer.my_rtb_child.getRtf())
                child.Background = targetTextContainer.Background
                child.BorderBrush = targetTextContainer.BorderBrush
                child.CornerRadius = targetTextContainer.CornerRadius
                child.BorderThickness = targetTextContainer.BorderThickness


                child.Width = targetTextContainer.Width
                child.Height = targetTextContainer.Height


                child.my_rtb_child.Document.TextAlignment =
targetTextContainer.my_rtb_child.Document.TextAlignment
                ' Same left and top as the copied element, so the paste lands exactly over the
                ' original if that is still on the canvas.
                Canvas.SetLeft(child, Canvas.GetLeft(targetTextContainer))
                Canvas.SetTop(child, Canvas.GetTop(targetTextContainer))
                AddHandler child.PreviewMouseDown, AddressOf setTextEditTarget



                'add the container on the textElement
                AddHandler child.PreviewMouseRightButtonDown, AddressOf setTargetElement
                AddHandler child.PreviewMouseLeftButtonDown, AddressOf setTargetElement
                main_editor_canvas.Children.Add(child)
            End If
        ElseIf System.Windows.Clipboard.ContainsData("ImageContainer") Then
            Dim imageXml As Object = System.Windows.Clipboard.GetData("ImageContainer")
            Dim targetImageContainer As InsertControls.ImageContainer = myConverter.parseImageContainer(imageXml, True)
            If Not targetImageContainer Is Nothing Then

                Dim child As New InsertControls.ImageContainer

                child.zIndex = main_editor_canvas.Children.Count + 1
                Canvas.SetZIndex(child, child.zIndex)

                Dim myCM As ContextMenu = TryCast(Me.FindResource("ImageContainerMenuStrip"), ContextMenu)

                child.ContextMenu = myCM


                'add the container on the textElement
                AddHandler child.PreviewMouseRightButtonDown, AddressOf setTargetElement
                AddHandler child.PreviewMouseLeftButtonDown, AddressOf setTargetElement
                AddHandler child.PreviewMouseUp, AddressOf setTargetImage


                If targetImageContainer.BorderBrush Is Nothing Then

                    System.Console.WriteLine("Hello")
                End If
                child.BorderBrush = targetImageContainer.BorderBrush
                child.Background = targetImageContainer.Background


                child.Width = targetImageContainer.Width
                child.Height = targetImageContainer.Height

                Canvas.SetLeft(child, Canvas.GetLeft(targetImageContainer))
                Canvas.SetTop(child, Canvas.GetTop(targetImageContainer))


                main_editor_canvas.Children.Add(child)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Raises the element's z-order through its own moveUp; the resulting zIndex is printed to the
    ''' console.
    ''' </summary>
    Private Sub sendFrontTextContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.TextContainer =
            TryCast(element_target, InsertControls.TextContainer)
        If Not targetBorder Is Nothing Then
            targetBorder.moveUp()
            Console.WriteLine(targetBorder.zIndex)
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of sendFrontTextContainer, using moveDown.
    ''' </summary>
    Private Sub sendBackTextContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.TextContainer = TryCast(element_target, InsertControls.TextContainer)
        If Not targetBorder Is Nothing Then
            targetBorder.moveDown()
            Console.WriteLine(targetBorder.zIndex)

        End If

    End Sub
    Private Sub removeImageContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.ImageContainer = TryCast(element_target, InsertControls.ImageContainer)
        If Not targetBorder Is Nothing Then
            main_editor_canvas.Children.Remove(targetBorder)
        End If
    End Sub
    ''' <summary>
    ''' Replaces the picture in place: size, position and frame stay and only the background brush
    ''' changes. loadResourceImage also copies the new file into resources.
    ''' </summary>
    Private Sub ChangePictureImageContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.ImageContainer = TryCast(element_target, InsertControls.ImageContainer)

        If Not targetBorder Is Nothing Then
            Dim imageSelector As New System.Windows.Forms.OpenFileDialog
            imageSelector.Filter = "Image Files|*.jpg;*.png;*.gif"
            Dim imageCheckResult As System.Windows.Forms.DialogResult = imageSelector.ShowDialog
            If imageCheckResult = Forms.DialogResult.OK Then
                Dim finalImage As New ImageBrush
                Dim inMemoryImage = loadResourceImage(imageSelector.FileName)
                finalImage.ImageSource = inMemoryImage
                finalImage.Stretch = Stretch.Fill
                targetBorder.Background = finalImage
            End If
        End If

    End Sub

    ''' <summary>
    ''' Picture counterpart of copyTextContainer, under the format name ImageContainer.
    ''' </summary>
    Private Sub copyImageContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.ImageContainer = TryCast(element_target, InsertControls.ImageContainer)
        If Not targetBorder Is Nothing Then
            Dim myConverter As New XMLConverter()
            Dim temp = myConverter.convertImageContainerToXml(targetBorder, True)
            System.Windows.Clipboard.SetData("ImageContainer", temp)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected box and selects a neighbour: the next box, or the previous one when the
    ''' selected box is last. Example with four boxes: removing index 0 selects 1, removing 3
    ''' selects 2, removing 1 selects 2, which becomes index 1 after the removal. The editor loads
    ''' the neighbour before the removal, so unstored edits of the removed box are dropped.
    ''' </summary>
    Public Sub removeBox(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBox As TinyBoxes.TinyBox = flow.mySelectedPanel

        'get the next selected panel
        Dim nextIndex As Integer = 0
        If flow.Children.IndexOf(targetBox) = 0 Then
            nextIndex = 1
        Else
            If flow.Children.IndexOf(targetBox) = flow.Children.Count - 1 Then
                nextIndex = flow.Children.IndexOf(targetBox) - 1
            Else
                nextIndex = flow.Children.IndexOf(targetBox) + 1
            End If
        End If
        ' With a single box, nextIndex 1 is out of range; the Catch leaves the selection as it was
        ' and the box is still removed.
        Try
            Dim newTargetBox As TinyBoxes.TinyBox = TryCast(flow.Children(nextIndex), TinyBoxes.TinyBox)
            flow.mySelectedPanel = newTargetBox
            newTargetBox.Background = Brushes.DodgerBlue
            newTargetBox._selected = True
            flow.selected_box = flow.AllBoxes(nextIndex)
            loadBox(flow.AllBoxes(nextIndex))
        Catch ex As Exception

        End Try
        'load the new selected panel

        flow.AllBoxes.RemoveAt(flow.Children.IndexOf(targetBox))
        ' AllBoxes lost its entry on the line above while targetBox could still be found in
        ' Children; the thumbnail goes only now, so both lists drop the same position.
        flow.Children.Remove(targetBox)
        ' Positions after the removed one have shifted down by one, so every thumbnail is
        ' renumbered.
        flow.setBoxNumber()

    End Sub
    ''' <summary>
    ''' Copies the selected box to the clipboard as XML under the format name Box. The kind comes
    ''' from the thumbnail's type, checked in turn so the last match wins, and anything unmatched
    ''' counts as an information page; the data is the AllBoxes entry at the thumbnail's position.
    ''' That entry holds the box as last stored, so edits in view that no save step has stored are
    ''' not copied.
    ''' </summary>
    Public Sub copyBox(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBox As TinyBoxes.TinyBox = flow.mySelectedPanel
        Dim myConverter As New XMLConverter
        Dim boxKind = 0
        Try
            Dim info As TinyBoxes.TinyInfo = TryCast(targetBox, TinyBoxes.TinyInfo)

            If info IsNot Nothing Then
                boxKind = 0
            End If
        Catch ex As Exception

        End Try
        Try
            Dim _tf As TinyBoxes.tiny_true_or_false = TryCast(targetBox, TinyBoxes.tiny_true_or_false)

            If _tf IsNot Nothing Then
                boxKind = 1
            End If
        Catch ex As Exception

        End Try
        Try
            Dim mc As TinyBoxes.tiny_multiple_choice = TryCast(targetBox, TinyBoxes.tiny_multiple_choice)

            If mc IsNot Nothing Then
                boxKind = 2
            End If
        Catch ex As Exception

        End Try
        Try
            Dim mr As TinyBoxes.tiny_multiple_response = TryCast(targetBox, TinyBoxes.tiny_multiple_response)

            If mr IsNot Nothing Then
                boxKind = 3
            End If
        Catch ex As Exception

        End Try
        Try
            Dim ia As TinyBoxes.tiny_input_answer = TryCast(targetBox, TinyBoxes.tiny_input_answer)

            If ia IsNot Nothing Then
                boxKind = 4
            End If
        Catch ex As Exception

        End Try

        If boxKind = 0 Then

            Dim temp = myConverter.convertInformationBoxToXML(flow.AllBoxes(flow.Children.IndexOf(targetBox)), True)
            System.Windows.Clipboard.SetData("Box", temp)
        ElseIf boxKind = 1 Then
            Dim temp = myConverter.convertTrueOrFalseToXML(flow.AllBoxes(flow.Children.IndexOf(targetBox)), True)
            System.Windows.Clipboard.SetData("Box", temp)
        ElseIf boxKind = 2 Then
            Dim temp = myConverter.convertMultipleChoiceToXML(flow.AllBoxes(flow.Children.IndexOf(targetBox)), True)
            System.Windows.Clipboard.SetData("Box", temp)
        ElseIf boxKind = 3 Then
            Dim temp = myConverter.convertMultipleResponseToXML(flow.AllBoxes(flow.Children.IndexOf(targetBox)), True)
            System.Windows.Clipboard.SetData("Box", temp)
        ElseIf boxKind = 4 Then
            Dim temp = myConverter.convertInputAnswerToXML(flow.AllBoxes(flow.Children.IndexOf(targetBox)), True)
            System.Windows.Clipboard.SetData("Box", temp)

        End If
    End Sub
    ''' <summary>
    ''' Adds the clipboard box at the end of the strip, appending to AllBoxes and Children together
    ''' so the pair shares one index. The text of the BoxType element chooses the parser; an unknown
    ''' name adds nothing. The pasted box is not selected.
    ''' </summary>
    Public Sub pasteBox(sender As MenuItem, e As RoutedEventArgs)

        Dim myConverter As New XMLConverter()
        If System.Windows.Clipboard.ContainsData("Box") Then
            Dim boxXml As Object = System.Windows.Clipboard.GetData("Box")
            Console.WriteLine(System.Windows.Clipboard.GetData("Box"))
            Dim boxDoc As XmlDocument = New XmlDocument()
            ' If the XML has no BoxType element, the node list's (0) is Nothing and reading
            ' InnerText throws out of this method.
            boxDoc.LoadXml(boxXml)
            Dim boxTypeName As String
            boxTypeName = boxDoc.GetElementsByTagName("BoxType")(0).InnerText
            If boxTypeName = "InformationBox" Then
                Dim targetInformationBox As InformationBox = myConverter.parseInformationBox(System.Windows.Clipboard.GetData("Box"))
                flow.AllBoxes.Add(targetInformationBox)

                Dim targetTinyBox As New TinyBoxes.TinyInfo(targetInformationBox)
                targetTinyBox.myStackParent = flow
                targetTinyBox._parent_selected_child = flow.mySelectedPanel
                flow.Children.Add(targetTinyBox)
                targetTinyBox.setNumber()
                AddHandler targetTinyBox.PreviewMouseDown,
                    AddressOf loadCanvas
                Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
                targetTinyBox.ContextMenu = myCM

            ElseIf boxTypeName = "TrueOrFalse" Then

                Dim targetTrueOrFalse As TrueOrFalseBackEnd = myConverter.parseTrueOrFalseBox(System.Windows.Clipboard.GetData("Box"))
                flow.AllBoxes.Add(targetTrueOrFalse)

                Dim targetTinyBox As New TinyBoxes.tiny_true_or_false
                targetTinyBox.myStackParent = flow
                targetTinyBox._parent_selected_child = flow.mySelectedPanel
                flow.Children.Add(targetTinyBox)
                targetTinyBox.setNumber()
                AddHandler targetTinyBox.PreviewMouseDown,
                    AddressOf loadCanvas
                Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
                targetTinyBox.ContextMenu = myCM


            ElseIf boxTypeName = "MultipleChoice" Then
                Dim targetMultipleChoice As MultipleChoiceBackEnd = CType(myConverter.parseMultipleChoice(System.Windows.Clipboard.GetData("Box")), MultipleChoiceBackEnd)
                flow.AllBoxes.Add(targetMultipleChoice)
                Dim targetTinyBox As New TinyBoxes.tiny_multiple_choice
                targetTinyBox.myStackParent = flow
                targetTinyBox._parent_selected_child = flow.mySelectedPanel
                flow.Children.Add(targetTinyBox)
                targetTinyBox.setNumber()
                AddHandler targetTinyBox.PreviewMouseDown,
                        AddressOf loadCanvas
                Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
                targetTinyBox.ContextMenu = myCM


            ElseIf boxTypeName = "MultipleResponse" Then
                Dim targetMultipleResponse As MultipleResponseBackend =
                    CType(myConverter.parseMultipleResponse(System.Windows.Clipboard.GetData("Box")), MultipleResponseBackend)
                flow.AllBoxes.Add(targetMultipleResponse)
                Dim targetTinyBox As New TinyBoxes.tiny_multiple_response
                targetTinyBox.myStackParent = flow
                targetTinyBox._parent_selected_child = flow.mySelectedPanel
                flow.Children.Add(targetTinyBox)
                targetTinyBox.setNumber()
                AddHandler targetTinyBox.PreviewMouseDown,
                    AddressOf loadCanvas
                Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
                targetTinyBox.ContextMenu = myCM


            ElseIf boxTypeName = "InputAnswer" Then
                Dim targetInputAnswer As InputAnswerBackend = myConverter.parseInputAnswerBox(System.Windows.Clipboard.GetData("Box"))
                flow.AllBoxes.Add(targetInputAnswer)
                Dim targetTinyBox As New TinyBoxes.tiny_input_answer
                targetTinyBox.myStackParent = flow
                targetTinyBox._parent_selected_child = flow.mySelectedPanel
                flow.Children.Add(targetTinyBox)
                targetTinyBox.setNumber()
                AddHandler targetTinyBox.PreviewMouseDown,
                    AddressOf loadCanvas
                Dim myCM As ContextMenu = TryCast(Me.FindResource("BoxContainerMenuStrip"), ContextMenu)
                targetTinyBox.ContextMenu = myCM
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pastes as pasteBox does, then moves the new last entry of both lists to just after the
    ''' selected box.
    ''' </summary>
    Public Sub insertPasteBox()
        ' The count before the paste is the index the new pair takes if the paste adds one.
        ' Example: four boxes with index 1 selected; the paste lands at 4, is removed there and
        ' inserted at 2, and the old boxes 2 and 3 move to 3 and 4.
        Dim count As Integer = flow.Children.Count
        pasteBox(Nothing, Nothing)
        ' Nothing moves when the paste added no box, for example on an unknown BoxType.
        If flow.Children.Count > count Then
            ' Found before the removal below; that removal lies after the selected box, so its
            ' position stays valid. If the selected thumbnail is not in the strip, IndexOf gives
            ' -1 and the box goes to the front.
            Dim index As Integer = flow.Children.IndexOf(flow.mySelectedPanel) + 1
            Dim pastedPanel As UIElement = flow.Children(count)
            Dim pastedBox As Boxes = flow.AllBoxes(count)
            flow.Children.RemoveAt(count)
            flow.AllBoxes.RemoveAt(count)
            flow.Children.Insert(index, pastedPanel)
            flow.AllBoxes.Insert(index, pastedBox)
            flow.setBoxNumber()
        End If
    End Sub
    Public Sub insertBox()

    End Sub

    ''' <summary>
    ''' Opens the Format tab with the page itself as the target, as a press on the page does.
    ''' </summary>
    Public Sub formatBox()
        main_control_group.SelectedIndex = 1
        ' Main_editor_border_MouseDown reads only its sender, so no event data is needed.
        Main_editor_border_MouseDown(main_editor_border, Nothing)
    End Sub

    ''' <summary>
    ''' Gives a Border the dotted gray frame, the same 8-pixel tiled checker brush built for new
    ''' information pages.
    ''' </summary>
    Public Sub dotted(ByVal targetBorder As Border)
        Dim rectc As New RectConverter
        Dim myBrush As New DrawingBrush()
        Dim myBrushDrawing As New DrawingGroup()
        Dim myBrushRectangle As New GeometryDrawing()
        Dim myGeometryGroup As New GeometryGroup()
        Dim myRectangleGeometry As New RectangleGeometry()
        myRectangleGeometry.Rect = rectc.ConvertFromString("0,0,50,50")
        Dim myRectangleGeometry2 As New RectangleGeometry()
        myRectangleGeometry2.Rect = rectc.ConvertFromString("50,50,50,50")
        myGeometryGroup.Children.Add(myRectangleGeometry)
        myGeometryGroup.Children.Add(myRectangleGeometry2)
        myBrushRectangle.Brush = Brushes.Gray
        myBrushRectangle.Geometry = myGeometryGroup
        myBrushDrawing.Children.Add(myBrushRectangle)
        myBrush.Drawing = myBrushDrawing
        myBrush.Viewport = rectc.ConvertFromString("0,0,8,8")
        myBrush.ViewportUnits = BrushMappingMode.Absolute
        myBrush.TileMode = TileMode.Tile
        targetBorder.BorderBrush = myBrush
    End Sub
    ''' <summary>
    ''' Adds a blank text container and resets the idle counter.
    ''' </summary>
    Private Sub Button_Click_5(sender As Object, e As RoutedEventArgs)
        addTextBox()
        timing = 0
    End Sub

    Private Sub sendFrontImageContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.ImageContainer = TryCast(element_target, InsertControls.ImageContainer)
        If Not targetBorder Is Nothing Then
            targetBorder.moveUp()
            Console.WriteLine(targetBorder.zIndex)
        End If
    End Sub

    Private Sub sendBackImageContainer(sender As MenuItem, e As RoutedEventArgs)
        Dim targetBorder As InsertControls.ImageContainer = TryCast(element_target, InsertControls.ImageContainer)
        If Not targetBorder Is Nothing Then
            targetBorder.moveDown()
            Console.WriteLine(targetBorder.zIndex)
        End If
    End Sub

    ''' <summary>
    ''' A picture has no text, so only the container, frame and border tools are pointed at it; the
    ''' text tools keep their previous target.
    ''' </summary>
    Private Sub setTargetImage(sender As Object, e As MouseButtonEventArgs)
        'set the context menus to target the Image Container
        Dim targetBorder As InsertControls.ImageContainer = TryCast(sender, InsertControls.ImageContainer)
        containerManipulator.targetContainer = targetBorder
        BorderAdjuster.targetContainer = targetBorder
        borderFormat.targetContainer = targetBorder
    End Sub
    ''' <summary>
    ''' Records the pressed element for the context menu commands; a sender that is not a Border
    ''' leaves the previous target.
    ''' </summary>
    Private Sub setTargetElement(sender As Object, e As MouseButtonEventArgs)
        'set the targetElement to the particular sender
        Dim targetElement As Border = TryCast(sender, Border)
        If Not targetElement Is Nothing Then
            element_target = targetElement
        End If
    End Sub

    ''' <summary>
    ''' A new text container sits at the canvas's top-left, since no position is set, with zIndex
    ''' one above the current element count, so it appears on top.
    ''' </summary>
    Private Sub addTextBox()
        'insert the text target to the target border
        Dim textOBJ As New InsertControls.TextContainer
        Dim myCM As ContextMenu = TryCast(Me.FindResource("TextContainerMenuStrip"), ContextMenu)
        textOBJ.my_rtb_child.ContextMenu = myCM
        textOBJ.zIndex = main_editor_canvas.Children.Count + 1
        AddHandler textOBJ.PreviewMouseDown, AddressOf setTextEditTarget
        AddHandler textOBJ.PreviewMouseRightButtonDown, AddressOf setTargetElement
        AddHandler textOBJ.PreviewMouseLeftButtonDown, AddressOf setTargetElement
        Canvas.SetZIndex(textOBJ, textOBJ.zIndex)
        main_editor_canvas.Children.Add(textOBJ)

    End Sub
    ''' <summary>
    ''' Points every text and container tool at the pressed text container. The DirectCast throws
    ''' for any other sender type, so the handler is attached only to text containers.
    ''' </summary>
    Private Sub setTextEditTarget(sender As Object, e As MouseButtonEventArgs)
        Dim textContainer As InsertControls.TextContainer = DirectCast(sender, InsertControls.TextContainer)
        FontEditorMain.targetContainer = textContainer
        FontStyleEditorMain.targetContainer = textContainer
        HighLighter.targetContainer = textContainer
        ForePainter.targetContainer = textContainer
        TextAligner.targetContainer = textContainer
        containerManipulator.targetContainer = textContainer
        BorderAdjuster.targetContainer = textContainer
        borderFormat.targetContainer = textContainer
    End Sub


    ''' <summary>
    ''' Clears the canvas elements only; frame and background stay, and the stored box changes only
    ''' at the next save.
    ''' </summary>
    Private Sub Button_Click_3(sender As Object, e As RoutedEventArgs)
        main_editor_canvas.Children.Clear()
    End Sub


    ''' <summary>
    ''' Debug output: each AllBoxes entry is passed to the HTML converter and the result printed.
    ''' </summary>
    Private Sub Button_Click_4(sender As Object, e As RoutedEventArgs)
        Dim info As New HTMLConverter.boxTranslator.informationBoxToHTML
        For i = 0 To flow.AllBoxes.Count - 1
            Console.WriteLine(info.convert(flow.AllBoxes(i)))
        Next

    End Sub

    ''' <summary>
    ''' Separate from flow.selected_box; the methods in this file read and write flow.selected_box.
    ''' </summary>
    Public Property selected_box As TinyBoxes.TinyBox

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Loads a box into the editor after the selection has moved to it. The kind is taken from
    ''' target, but the box loaded is flow.selected_box, so callers set that to the same box first,
    ''' as removeBox does. Information pages enable the insert buttons and questions disable them.
    ''' </summary>
    Private Sub loadBox(ByVal target As Boxes)
        'determine the target type
        Dim boxKind = 0
        Try
            Dim infoTarget As InformationBox = TryCast(target, InformationBox)
            If Not infoTarget Is Nothing Then
                boxKind = 0
            End If
        Catch ex As Exception

        End Try
        Try
            Dim qTarget As TrueOrFalseBackEnd = TryCast(target, TrueOrFalseBackEnd)
            If Not qTarget Is Nothing Then
                boxKind = 1
            End If
        Catch ex As Exception

        End Try
        Try
            Dim mcTarget As MultipleChoiceBackEnd = TryCast(target, MultipleChoiceBackEnd)
            If Not mcTarget Is Nothing Then
                boxKind = 2
            End If
        Catch ex As Exception

        End Try
        Try
            Dim mrTarget As MultipleResponseBackend = TryCast(target, MultipleResponseBackend)
            If Not mrTarget Is Nothing Then
                boxKind = 3
            End If
        Catch ex As Exception

        End Try
        Try
            Dim iaTarget As InputAnswerBackend = TryCast(target, InputAnswerBackend)
            If Not iaTarget Is Nothing Then
                boxKind = 4
            End If
        Catch ex As Exception

        End Try

        If boxKind = 0 Then

            loadInfoBox(flow.selected_box)
            enableInsert()
        ElseIf boxKind = 1 Then
            loadTrueOrFalse(flow.selected_box)
            disableInsert()
        ElseIf boxKind = 2 Then
            loadMultipleChoice(flow.selected_box)
            disableInsert()
        ElseIf boxKind = 3 Then
            loadMultipleresponse(flow.selected_box)
            disableInsert()
        ElseIf boxKind = 4 Then
            loadInputAnswer(flow.selected_box)
            disableInsert()
        End If

    End Sub

    ''' <summary>
    ''' Handler for a thumbnail press. The order is essential: the page in view is stored into the
    ''' box selected so far, and only then does the selection move, because saveSelectedBox writes
    ''' into flow.selected_box; moving first would store the old page into the newly pressed box.
    ''' Pressing the thumbnail already selected stores and reloads the same box.
    ''' </summary>
    Private Sub loadCanvas(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim boxKind = 0
        Try
            Dim infoTarget As TinyBoxes.TinyInfo = TryCast(sender, TinyBoxes.TinyInfo)
            If Not infoTarget Is Nothing Then
                boxKind = 0
            End If
        Catch ex As Exception

        End Try
        Try
            Dim qTarget As TinyBoxes.tiny_true_or_false = TryCast(sender, TinyBoxes.tiny_true_or_false)
            If Not qTarget Is Nothing Then
                boxKind = 1
            End If
        Catch ex As Exception

        End Try
        Try

            Dim mcTarget As TinyBoxes.tiny_multiple_choice = TryCast(sender, TinyBoxes.tiny_multiple_choice)
            If Not mcTarget Is Nothing Then
                boxKind = 2
            End If
        Catch ex As Exception

        End Try
        Try

            Dim mrTarget As TinyBoxes.tiny_multiple_response = TryCast(sender, TinyBoxes.tiny_multiple_response)
            If Not mrTarget Is Nothing Then
                boxKind = 3
            End If
        Catch ex As Exception

        End Try
        Try


            Dim iaTarget As TinyBoxes.tiny_input_answer = TryCast(sender, TinyBoxes.tiny_input_answer)
            If Not iaTarget Is Nothing Then
                boxKind = 4
            End If
        Catch ex As Exception

        End Try

        saveSelectedBox()

        'save the prev Main information box
        'extract the target type

        Dim targetBox As TinyBoxes.TinyBox = TryCast(sender, TinyBoxes.TinyBox)
        If Not targetBox Is Nothing Then
            Dim myindex As Integer = flow.Children.IndexOf(targetBox)
            ' The thumbnail's position gives the data's position; see orientation_control.
            flow.selected_box = flow.AllBoxes(myindex)
        End If
        'saving complete
        'update the selectedBox

        Dim previousBox As TinyBoxes.TinyBox = flow.mySelectedPanel
        'return the default color of the previous selected_box
        If Not previousBox Is Nothing Then
            ' The previous thumbnail loses its highlight before the new one gains it.
            previousBox.Background = Brushes.Transparent
            previousBox._selected = False
        End If
        targetBox.Background = Brushes.DodgerBlue
        flow.mySelectedPanel = targetBox
        targetBox._selected = True

        If boxKind = 0 Then

            loadInfoBox(flow.selected_box)
            enableInsert()
        ElseIf boxKind = 1 Then
            loadTrueOrFalse(flow.selected_box)
            disableInsert()
        ElseIf boxKind = 2 Then
            loadMultipleChoice(flow.selected_box)
            disableInsert()
        ElseIf boxKind = 3 Then
            loadMultipleresponse(flow.selected_box)
            disableInsert()
        ElseIf boxKind = 4 Then
            loadInputAnswer(flow.selected_box)
            disableInsert()
        End If


    End Sub
    ''' <summary>
    ''' Stores the page or question editor in view into the selected box. loadCanvas calls it on a
    ''' switch; Save Structure, Save and Total View call it so they read the edits in view.
    ''' </summary>
    Private Sub saveSelectedBox()
        ' The index is taken before any save, because a save replaces the object and IndexOf on
        ' the old one would then give -1.
        Dim savedIndex As Integer = flow.AllBoxes.IndexOf(flow.selected_box)
        Dim infoB As InformationBox = TryCast(flow.selected_box, InformationBox)
        'save the box type of the prev box, if it differes from the current box, do not replace
        Dim tfBox As TrueOrFalseBackEnd = TryCast(flow.selected_box, TrueOrFalseBackEnd)
        Dim mcBox As MultipleChoiceBackEnd = TryCast(flow.selected_box, MultipleChoiceBackEnd)
        Dim mrBox As MultipleResponseBackend = TryCast(flow.selected_box, MultipleResponseBackend)
        Dim iaBox As InputAnswerBackend = TryCast(flow.selected_box, InputAnswerBackend)


        'find the numbers of control element in the main canvas and save it
        If Not tfBox Is Nothing Then
            ' A question editor is a control on the canvas; its current value object replaces the
            ' stored box. The load methods leave one editor on the canvas, so one replacement is
            ' made.
            For i = 0 To main_editor_canvas.Children.Count - 1

                Dim elements As TrueOrFalse = TryCast(main_editor_canvas.Children(i), TrueOrFalse)
                If Not elements Is Nothing Then
                    flow.saveTrueOrFalse(elements.TFvalue)
                End If
            Next
        ElseIf Not mcBox Is Nothing Then
            For i = 0 To main_editor_canvas.Children.Count - 1

                Dim elements As MultipleChoice = TryCast(main_editor_canvas.Children(i), MultipleChoice)
                If Not elements Is Nothing Then
                    flow.saveMultipleChoice(elements.MCValue)
                End If
            Next
        ElseIf Not mrBox Is Nothing Then
            For i = 0 To main_editor_canvas.Children.Count - 1

                Dim elements As MultipleResponse = TryCast(main_editor_canvas.Children(i), MultipleResponse)
                If Not elements Is Nothing Then
                    flow.saveMultipleResponse(elements.MRValue)
                End If
            Next

        ElseIf Not iaBox Is Nothing Then
            For i = 0 To main_editor_canvas.Children.Count - 1

                Dim elements As InputAnswer = TryCast(main_editor_canvas.Children(i), InputAnswer)
                If Not elements Is Nothing Then
                    flow.saveInputAnswer(elements.IAvalue)
                End If
            Next
        ElseIf Not infoB Is Nothing Then

            'if select box
            Dim targetInformationBox As New InformationBox
            ' A fresh box is filled from the canvas and then takes the whole slot, rather than the
            ' stored object being changed field by field.
            targetInformationBox = SaveInfoBoxProgress(targetInformationBox)
            flow.saveInfoBox(targetInformationBox)

        End If
        ' A save replaces the entry, so selected_box moves to the new one.
        If savedIndex >= 0 Then flow.selected_box = flow.AllBoxes(savedIndex)
    End Sub


    ''' <summary>
    ''' Shows a true-or-false box in its editor control, which gets the window as parentwindow. Only
    ''' canvas children are cleared; the page frame and background stay as the previous page left
    ''' them. A box of another kind leaves the canvas untouched.
    ''' </summary>
    Public Sub loadTrueOrFalse(ByVal targetBox As Boxes)

        Dim tf As TrueOrFalseBackEnd = TryCast(targetBox, TrueOrFalseBackEnd)
        If tf IsNot Nothing Then
            'clear the screen of the main_editor_canvas
            main_editor_canvas.Children.Clear()
            Dim myTrueOrFalse As New TrueOrFalse
            myTrueOrFalse.parentwindow = Me
            myTrueOrFalse.loadTF(tf)
            main_editor_canvas.Children.Add(myTrueOrFalse)

        End If

    End Sub
    ''' <summary>
    ''' Multiple-choice counterpart of loadTrueOrFalse; loadMultipleresponse and loadInputAnswer
    ''' below follow the same pattern with their own editor controls.
    ''' </summary>
    Public Sub loadMultipleChoice(ByVal targetBox As Boxes)

        Dim mc As MultipleChoiceBackEnd = TryCast(targetBox, MultipleChoiceBackEnd)
        If mc IsNot Nothing Then
            'clear the screen of the main_editor_canvas
            main_editor_canvas.Children.Clear()
            Dim myMultipleChoice As New MultipleChoice
            myMultipleChoice.parentwindow = Me
            myMultipleChoice.loadMC(mc)
            main_editor_canvas.Children.Add(myMultipleChoice)

        End If

    End Sub

    Public Sub loadMultipleresponse(ByVal targetBox As Boxes)
        Dim mr As MultipleResponseBackend = TryCast(targetBox, MultipleResponseBackend)
        If mr IsNot Nothing Then
            'clear the screen of the main_editor_canvas
            main_editor_canvas.Children.Clear()
            Dim myMultipleResponse As New MultipleResponse
            myMultipleResponse.parentwindow = Me
            myMultipleResponse.loadMR(mr)
            main_editor_canvas.Children.Add(myMultipleResponse)

        End If
    End Sub
    Public Sub loadInputAnswer(ByVal targetBox As Boxes)
        Dim ia As InputAnswerBackend = TryCast(targetBox, InputAnswerBackend)
        If ia IsNot Nothing Then
            'clear the screen of the main_editor_canvas
            main_editor_canvas.Children.Clear()
            Dim myInputAnswer As New InputAnswer
            myInputAnswer.parentwindow = Me
            myInputAnswer.loadIA(ia)
            main_editor_canvas.Children.Add(myInputAnswer)

        End If
    End Sub
    ''' <summary>
    ''' Both insert buttons turn off together while a question is shown.
    ''' </summary>
    Public Sub disableInsert()
        insert_text.IsEnabled = False
        insert_image.IsEnabled = False
    End Sub
    ''' <summary>
    ''' Reverse of disableInsert, used when an information page is loaded.
    ''' </summary>
    Public Sub enableInsert()
        insert_text.IsEnabled = True
        insert_image.IsEnabled = True
    End Sub
    ''' <summary>
    ''' Called from the idle timer thread, so the work is marshalled to the UI thread. If the
    ''' selected thumbnail is not a TinyInfo, infoTarget is Nothing and the swallowed exception means
    ''' no refresh happens. Open previews are refreshed after the thumbnail.
    ''' </summary>
    Public Sub updateTarget()
        ' Invoke blocks the timer's worker thread until the refresh has run on the UI thread,
        ' where the canvas may be read.
        Dispatcher.Invoke(Sub()

                              Dim infoTarget As TinyBoxes.TinyInfo = TryCast(flow.mySelectedPanel, TinyBoxes.TinyInfo)
                              Try


                                  Dim ibox As New InformationBox
                                  ' The snapshot goes into a new box used only for the thumbnail
                                  ' and the previews; AllBoxes is not changed.
                                  infoTarget.myShrinkChild.update(SaveInfoBoxProgress(ibox))
                                  updateMobile()

                              Catch ex As Exception

                              End Try
                          End Sub
                           )
    End Sub
    ''' <summary>
    ''' Points the container, background-image and frame tools at the page border. e is not read,
    ''' which lets formatBox call this with Nothing.
    ''' </summary>
    Private Sub Main_editor_border_MouseDown(sender As Object, e As MouseButtonEventArgs)
        timing = 0
        Dim targetcontainer As Border = DirectCast(sender, Border)
        'update the target Border
        containerManipulator.targetContainer = targetcontainer

        BackgroundImageHandler.targetContainer = targetcontainer


        borderFormat.targetContainer = targetcontainer

    End Sub
    Private Sub Button_Click_6(sender As Object, e As RoutedEventArgs)
        flow.clearAll()
    End Sub
    'function to increase time when the user stops typing, if the user haven't typed in 2 seconds update the selected target
    Dim backgroundUpdate As Thread


    ''' <summary>
    ''' Idle counter on its own thread: timing rises by one about every second and the UI resets it
    ''' to 0 on activity. When it reaches exactly 2, one refresh thread starts, so a refresh follows
    ''' 1 to 2 seconds of rest: a reset just before an increment reaches 2 a second later, a reset
    ''' just after reaches it in about two. In this file timing is only set to 0 or increased, so
    ''' the loop runs until the process ends.
    ''' </summary>
    Private Sub addtime()

        While timing >= 0
            timing += 1
            If timing = 2 Then
                ' A new thread each time, so the counter keeps ticking while updateTarget waits
                ' for the UI thread.
                backgroundUpdate = New Thread(AddressOf updateTarget)
                backgroundUpdate.Start()
            End If
            Thread.Sleep(1000)
        End While

    End Sub
    ' A background thread, so the endless loop ends with the program.
    Dim timerHandler As New Thread(AddressOf addtime) With {.IsBackground = True}
    ''' <summary>
    ''' Shared by the UI and timer threads; every activity handler sets it to 0 to postpone the
    ''' refresh.
    ''' </summary>
    Dim timing = 0
    ''' <summary>
    ''' The first left release on the page starts the timer. IsAlive guards the Start because a
    ''' thread can be started only once; once running, its loop keeps it alive.
    ''' </summary>
    Private Sub Main_editor_border_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)

        'update the control
        timing = 0
        If e.ChangedButton = MouseButton.Left And Not timerHandler.IsAlive = True Then
            timerHandler.Start()

        End If
    End Sub
    ''' <summary>
    ''' Preview windows that are open; view adds each one and its Closed handler removes it.
    ''' </summary>
    Private mobileList As New List(Of BrowserTotalView)
    ''' <summary>
    ''' Rewrites boxView.html from the page in view and tells each open preview to reload from the
    ''' views folder. totalView.html is not rebuilt here, so it stays as view last wrote it. With no
    ''' previews open nothing is written.
    ''' </summary>
    Public Sub updateMobile()
        Dim savedFolderFrontEnd = Path.Combine("Frontend", folderProcess)
        Dim resourceFolderFrontEnd = Path.Combine(savedFolderFrontEnd, "views")

        If mobileList.Count > 0 Then

            'recreate the boxview and inforator
            'create the page here
            createBoxView()

            Dim fullpath As String = Path.GetFullPath(resourceFolderFrontEnd)

            For i = 0 To mobileList.Count - 1
                mobileList(i).updatePage(fullpath.ToString)

            Next

        End If

    End Sub
    ''' <summary>
    ''' Opens a preview window. Both HTML pages are written before the window receives the full path
    ''' of the views folder, so updatePage finds them.
    ''' </summary>
    Public Sub view()
        'view here
        Dim MyView As New BrowserTotalView


        MyView.Show()
        MyView.view = False
        MyView.Topmost = True
        createBoxView()
        createTotalView()

        Dim savedFolder = Path.Combine("Frontend", folderProcess)
        Dim resourceFolder = Path.Combine(savedFolder, "views")

        Dim fullpath As String = Path.GetFullPath(resourceFolder)

        'create the page here
        MyView.mypath = fullpath
        MyView.updatePage(fullpath.ToString)
        mobileList.Add(MyView)
        ' A closed preview leaves the list, so updateMobile reaches only open ones.
        AddHandler MyView.Closed, Sub() mobileList.Remove(MyView)


    End Sub
    Private Sub Button_Click_8(sender As Object, e As RoutedEventArgs)

        view()


    End Sub

    ''' <summary>
    ''' Writes boxView.html, a phone-sized 337 by 503 pixel frame around the page in view. Below 337
    ''' pixels of width the CSS stretches the div to full width, and the script scales every span's
    ''' inline font size by width / 337: at 300 pixels a 16px span becomes about 14.24px. A span
    ''' without an inline size yields NaNpx, which the browser ignores.
    ''' </summary>
    Private Sub createBoxView()
        Dim page = "<!DOCTYPE html><html><head>
<meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">
<style>
* {
  box-sizing: border-box;
}
body{margin:0;}
div{width:337px;height:503px; }

@media only screen and (max-width: 337px) {


  div {
    width:100%;
	overflow:hidden;
  }

}</style>

<script>
function resizeAllText(){

if (window.innerWidth < 337){


	var allSpan = document.getElementsByTagName('span') ; //get all span elements
	for(var i = 0 ; i < allSpan.length;i++){

	var fontSize = parseFloat(allSpan[i].style.fontSize);	
	var percent = window.innerWidth / 337;
	fontSize = fontSize * percent;
	
	//reduce the size of the text
	allSpan[i].style.fontSize = fontSize.toString() + ""px"";

	

		


}
	








}









}


</script>
</head><body>"


        Dim newdiv As HTMLConverter.boxTranslator.informationBoxToHTML
        newdiv = New HTMLConverter.boxTranslator.informationBoxToHTML


        Dim infoRead As New InformationBox
        ' The page comes from a fresh snapshot of the editor, not from AllBoxes, so edits not yet
        ' stored appear.
        page = page + newdiv.convert(SaveInfoBoxProgress(infoRead))
        page = page & "<script>
resizeAllText();

</script>
</body>
</html>"
        Dim savedFolder = Path.Combine("Frontend", folderProcess)
        ' The Windows file APIs accept the forward slash as a separator, so the file lands in the
        ' session's views folder.
        WriteAllText(Path.Combine(savedFolder, "views/boxView.html"), page)


    End Sub
    ''' <summary>
    ''' Writes totalView.html with each page in its own 337 by 503 frame, 10 pixels apart on narrow
    ''' screens, and the same font scaling as boxView under the name mobileView.
    ''' </summary>
    Private Sub createTotalView()
        Dim page = "<!DOCTYPE html><html><head>
<meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">
<style>
* {
  box-sizing: border-box;
}
body{margin:0;}
div{width:337px;height:503px; }

@media only screen and (max-width: 337px) {


  div {
    width:100%;
	overflow:hidden;
    margin-bottom:10px;
    margin-top:10px;




  }

}</style>

<script>
function mobileView(){

if (window.innerWidth < 337){


	var allSpan = document.getElementsByTagName('span') ; //get all span elements
	for(var i = 0 ; i < allSpan.length;i++){

	var fontSize = parseFloat(allSpan[i].style.fontSize);	
	var percent = window.innerWidth / 337;
	fontSize = fontSize * percent;
	
	//reduce the size of the text
	allSpan[i].style.fontSize = fontSize.toString() + ""px"";



    }



		


}
	


















}


</script>
</head><body>"
        Dim newdiv As HTMLConverter.boxTranslator.informationBoxToHTML
        newdiv = New HTMLConverter.boxTranslator.informationBoxToHTML
        ' Built from AllBoxes once the box in view is stored into it. Question boxes are left out.
        saveSelectedBox()
        For Each i As Boxes In flow.AllBoxes
            Dim newInfo As InformationBox = TryCast(i, InformationBox)

            If Not newInfo Is Nothing Then
                page = page + newdiv.convert(newInfo)
            End If
        Next

        page = page & "<script>
                    mobileView();

</script>
</body>
</html>"
        Dim savedFolder = Path.Combine("Frontend", folderProcess)
        WriteAllText(Path.Combine(savedFolder, "views/totalView.html"), page)
    End Sub

    ''' <summary>
    ''' The box in view is stored first. Each box is written by its kind's converter. The converter
    ''' output is joined as a fragment and parsed by InnerXml, which throws if it is not well-formed.
    ''' </summary>
    Public Sub createStructureXml()
        saveSelectedBox()
        Dim savedFolder = Path.Combine("Backend", folderProcess)
        Dim strucPath = Path.Combine(savedFolder, "structure/Structure.xml")
        Dim structureXml = "<?xml version=""1.0"" encoding=""utf-16""?><Assessment></Assessment>"
        Dim xmlTotal As XmlDocument = New XmlDocument()
        xmlTotal.LoadXml(structureXml)

        ' Example: a page followed by a true-or-false box gives the two converter outputs back to
        ' back, which become the two children of Assessment in list order.
        Dim boxesXml As String = ""
        For Each i As Boxes In flow.AllBoxes
            ' The kinds are checked in turn so the last match wins; an entry of no listed kind
            ' keeps 0 and goes to the information-page converter.
            Dim typeValidate = 0
            Try
                Dim vtarget As InformationBox = TryCast(i, InformationBox)
                If Not vtarget Is Nothing Then
                    typeValidate = 0
                End If
            Catch ex As Exception

            End Try
            Try
                Dim vtarget As TrueOrFalseBackEnd = TryCast(i, TrueOrFalseBackEnd)
                If Not vtarget Is Nothing Then
                    typeValidate = 1
                End If
            Catch ex As Exception

            End Try
            Try
                Dim vtarget As MultipleChoiceBackEnd = TryCast(i, MultipleChoiceBackEnd)
                If Not vtarget Is Nothing Then
                    typeValidate = 2
                End If
            Catch ex As Exception

            End Try
            Try
                Dim vtarget As MultipleResponseBackend = TryCast(i, MultipleResponseBackend)
                If Not vtarget Is Nothing Then
                    typeValidate = 3
                End If
            Catch ex As Exception

            End Try
            Try
                Dim vtarget As InputAnswerBackend = TryCast(i, InputAnswerBackend)
                If Not vtarget Is Nothing Then
                    typeValidate = 4
                End If
            Catch ex As Exception

            End Try
            Dim newconverter As New XMLConverter
            If typeValidate = 0 Then

                boxesXml = boxesXml + newconverter.convertInformationBoxToXML(i, False)
            ElseIf typeValidate = 1 Then
                boxesXml = boxesXml + newconverter.convertTrueOrFalseToXML(i, False)
            ElseIf typeValidate = 2 Then
                boxesXml = boxesXml + newconverter.convertMultipleChoiceToXML(i, False)
            ElseIf typeValidate = 3 Then
                boxesXml = boxesXml + newconverter.convertMultipleResponseToXML(i, False)
            ElseIf typeValidate = 4 Then
                boxesXml = boxesXml + newconverter.convertInputAnswerToXML(i, False)
            End If


        Next
        xmlTotal.DocumentElement.InnerXml = boxesXml
        structureXml = xmlTotal.OuterXml
        ' Written in the UTF-16 that the declaration names, so XML readers take it.
        WriteAllText(strucPath, structureXml, System.Text.Encoding.Unicode)
    End Sub
    ''' <summary>
    ''' Returns True only for a DrawingBrush that has a Drawing, such as the checker brush from
    ''' dotted; a solid color, an image or Nothing gives False. The result is returned as Object.
    ''' </summary>
    Public Function determineTransparent(ByVal targetbrush As Brush)
        Dim bool As Boolean = False
        Dim bg As DrawingBrush
        bg = TryCast(targetbrush, DrawingBrush)
        If Not bg Is Nothing Then
            If Not bg.Drawing Is Nothing Then
                bool = True
            End If

        End If
        Return bool
    End Function

    Private Sub MyCM_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub


    Private Sub MyCM_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim CM As ContextMenu = TryCast(sender, ContextMenu)

        Dim pasteBo As MenuItem = TryCast(Me.Resources.FindName("PasteCon"), MenuItem)
        If Not pasteBo Is Nothing Then
            MessageBox.Show("Hello")
        End If
        If Not CM Is Nothing Then
            If CM.IsVisible = True Then

                If Not System.Windows.Clipboard.ContainsData("TextContainer") Or Not System.Windows.Clipboard.ContainsData("ImageContainer") Then

                End If

            End If


        End If




    End Sub

    ''' <summary>
    ''' Any pointer movement over the canvas counts as activity and postpones the refresh.
    ''' </summary>
    Private Sub Main_editor_canvas_MouseMove(sender As Object, e As MouseEventArgs)
        timing = 0
    End Sub

    ''' <summary>
    ''' Adds a QuestionBoxTrueOrFalseFrontEnd straight onto the canvas, outside both box lists,
    ''' handing it the canvas in its constructor.
    ''' </summary>
    Private Sub Button_Click_7(sender As Object, e As RoutedEventArgs)
        'true or false question
        Dim tfq As New QuestionBoxFrontEnd.QuestionBoxTrueOrFalseFrontEnd(main_editor_canvas)
        main_editor_canvas.Children.Add(tfq)

    End Sub

    Private Sub BackgroundImageHandler_Loaded(sender As Object, e As RoutedEventArgs) Handles BackgroundImageHandler.Loaded

    End Sub

    Private Sub Button_Click_9(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub Button_Click_10(sender As Object, e As RoutedEventArgs)
        formatBox()
    End Sub

    Private Sub Button_Click_11(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Fixes the selector at position 1, so this button adds a multiple-choice box, type 2.
    ''' </summary>
    Private Sub Button_Click_12(sender As Object, e As RoutedEventArgs)
        QuestionTypeSelector.SelectedIndex = 1
        addQuestionBox()
    End Sub

    Private Sub Button_Click_13(sender As Object, e As RoutedEventArgs)
        savefile()
    End Sub

    ''' <summary>
    ''' Writes Structure.xml without creating the zipped file.
    ''' </summary>
    Private Sub Button_Click_14(sender As Object, e As RoutedEventArgs)
        createStructureXml()
    End Sub
End Class
