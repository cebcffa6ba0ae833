' Converts the editor's canvas controls (image containers, text containers, information boxes and
' four kinds of question box) to XML strings and back again. Each convert method fills a template
' root with one child element per property, written as text. It returns either the whole document
' with its utf-16 declaration (standalone) or only the root element. The matching parse method
' builds a new control from the same element names, first prepending the declaration or wrapping
' the text in a root when needed. Information boxes nest the container methods: they embed their
' non-standalone output in two list elements and parse those children back the same way. A dotted
' gray border is not stored as a brush but as the colour text #00FFFFFF, which the parse side
' turns back into the tiled checker brush.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml
Imports System.Windows.Media
Imports InsertControls

''' <summary>
''' The class has no fields; every method works only on its arguments and on objects it creates, so
''' one instance can serve any number of calls in any order.
''' </summary>
Public Class XMLConverter


    ''' <summary>
    ''' Replaces the border's brush with a gray checker pattern, which makes the border look dotted
    ''' when drawn. The parse methods apply it whenever the stored border colour is the #00FFFFFF
    ''' marker.
    ''' </summary>
    Sub dotted(targetBorder As Border)

        ' RectConverter reads strings in the form "x,y,width,height", so "0,0,50,50" is a 50 by 50
        ' square at the origin.
        Dim rectCon As Windows.RectConverter = New Windows.RectConverter

        ' set the main bordder as a dotted line

        Dim dotBrush As DrawingBrush = New DrawingBrush
        Dim dg As DrawingGroup = New DrawingGroup
        Dim gd As GeometryDrawing = New GeometryDrawing
        Dim geometrygroup As GeometryGroup = New GeometryGroup
        ' Together with the square at 50,50 this covers the upper-left and lower-right quarters of
        ' a 100 by 100 area, forming a two-by-two checker with two gray and two empty cells.
        Dim tl As RectangleGeometry = New RectangleGeometry With {
                    .Rect = rectCon.ConvertFromString("0,0,50,50")
                }
        Dim tr As RectangleGeometry = New RectangleGeometry With {
                    .Rect = rectCon.ConvertFromString("50,50,50,50")
                }

        geometrygroup.Children.Add(tl)
        geometrygroup.Children.Add(tr)
        gd.Brush = System.Windows.Media.Brushes.Gray
        gd.Geometry = geometrygroup

        dg.Children.Add(gd)
        dotBrush.Drawing = dg

        ' The 100 by 100 drawing is scaled into an 8 by 8 pixel tile, so each square becomes 4 by
        ' 4 pixels. Tiling repeats it every 8 pixels, giving alternating 4-pixel gray and empty
        ' runs along the border.
        dotBrush.Viewport = rectCon.ConvertFromString("0,0,8,8")
        dotBrush.ViewportUnits = BrushMappingMode.Absolute
        dotBrush.TileMode = TileMode.Tile

        ' Any brush already on the border is overwritten. determineTransparent later recognises
        ' this brush because it is a DrawingBrush whose Drawing is set.
        targetBorder.BorderBrush = dotBrush
    End Sub

    ''' <summary>
    ''' Returns True only for a DrawingBrush that has a Drawing, which is the form the dotted
    ''' checker brush takes. A solid colour, any other brush type and Nothing all give False.
    ''' </summary>
    Function determineTransparent(targetbrush As Media.Brush)
        ' this is to check whether we need to make a border transparent
        Dim transparent As Boolean = False
        ' TryCast yields Nothing instead of throwing when the brush is of another type or is
        ' itself Nothing, so the check below covers both cases.
        Dim brush As System.Windows.Media.DrawingBrush = TryCast(targetbrush, System.Windows.Media.DrawingBrush)
        If brush IsNot Nothing Then
            ' A DrawingBrush with no Drawing counts as not dotted, and its border colour is
            ' written through ToString instead.
            If brush.Drawing IsNot Nothing Then
                transparent = True
            End If
        End If
        Return transparent
    End Function

    ''' <summary>
    ''' Serialises an image container whose background is an ImageBrush: its image path, z-order,
    ''' size, canvas position and border settings, each as one text element under ImageContainer.
    ''' </summary>
    Function convertImageContainerToXml(target As InsertControls.ImageContainer, standalone As Boolean)
        ' When target is Nothing, or its background is not an ImageBrush, this template is
        ' returned unchanged, with its declaration, whatever standalone says.
        Dim xmlString As String = "<?xml version=""1.0"" encoding=""utf-16""?><ImageContainer></ImageContainer>"
        Dim xdoc As XmlDocument = New XmlDocument()
        xdoc.LoadXml(xmlString)

        If target IsNot Nothing Then


            ' TryCast gives Nothing for a solid-colour or missing background, which skips the
            ' whole block below.
            Dim backgroundImage As System.Windows.Media.ImageBrush = TryCast(target.Background, ImageBrush)
            Dim thickness As System.Windows.ThicknessConverter = New ThicknessConverter
            Dim borderradius As System.Windows.CornerRadiusConverter = New CornerRadiusConverter

            If backgroundImage IsNot Nothing Then
                ' set up backgroungd image
                Dim Fbackground As String = backgroundImage.ImageSource.ToString()

                ' Each number is written with ToString under the current culture, and the parse
                ' side reads it back with Integer.Parse or Double.Parse under the same culture.
                Dim Fzindex As String = target.zIndex.ToString()
                ' An element whose width was never set has Width NaN, and that value is written
                ' out as its text form.
                Dim Fwidth As String = target.Width.ToString()
                Dim Fheight As String = target.Height.ToString()
                ' Canvas.GetLeft returns a Double, converted here to String implicitly. A
                ' container never placed on a canvas gives NaN.
                Dim Fleft As String = Windows.Controls.Canvas.GetLeft(target)
                Dim Ftop As String = Windows.Controls.Canvas.GetTop(target)
                ' ThicknessConverter writes all four sides, so a uniform thickness of 1 becomes
                ' "1,1,1,1". CornerRadiusConverter writes its four corners the same way.
                Dim FborderThickness As String = thickness.ConvertToString(target.BorderThickness)
                Dim FborderRadius As String = borderradius.ConvertToString(target.CornerRadius)
                Dim fBorderColor As String
                ' A dotted border has no colour to record, so the fixed text #00FFFFFF stands in
                ' its place. It is the only marker of a dotted border: any border whose text is
                ' exactly this value comes back dotted when parsed.
                If determineTransparent(target.BorderBrush) Then
                    ' If the background image is set
                    ' then we must make the inner border transparent
                    ' and the mainborder dashed

                    fBorderColor = "#00FFFFFF"
                Else
                    ' A SolidColorBrush prints as #AARRGGBB, for example #FF000000 for opaque
                    ' black, which ColorConverter reads back on the parse side.
                    fBorderColor = target.BorderBrush.ToString
                End If
                ' create XML
                Dim filepath As XmlElement = xdoc.CreateElement("FilePath")
                filepath.InnerText = Fbackground
                Dim zindex As XmlElement = xdoc.CreateElement("ZIndex")
                zindex.InnerText = Fzindex
                Dim width As XmlElement = xdoc.CreateElement("Width")
                width.InnerText = Fwidth
                Dim height As XmlElement = xdoc.CreateElement("Height")
                height.InnerText = Fheight
                Dim positionx As XmlElement = xdoc.CreateElement("PositionX")
                positionx.InnerText = Fleft
                Dim positiony As XmlElement = xdoc.CreateElement("PositionY")
                positiony.InnerText = Ftop
                Dim borderThickness As XmlElement = xdoc.CreateElement("BorderThickness")
                borderThickness.InnerText = FborderThickness
                Dim borderradiusElement As XmlElement = xdoc.CreateElement("BorderRadius")
                borderradiusElement.InnerText = FborderRadius
                Dim bordercolor As XmlElement = xdoc.CreateElement("BorderColor")
                bordercolor.InnerText = fBorderColor

                ' The append order fixes the element order in the output. The parse side finds
                ' each element by name, so changing the order here does not affect reading.
                xdoc.DocumentElement.AppendChild(filepath)
                xdoc.DocumentElement.AppendChild(zindex)
                xdoc.DocumentElement.AppendChild(width)
                xdoc.DocumentElement.AppendChild(height)
                xdoc.DocumentElement.AppendChild(positionx)
                xdoc.DocumentElement.AppendChild(positiony)
                xdoc.DocumentElement.AppendChild(borderThickness)
                xdoc.DocumentElement.AppendChild(borderradiusElement)
                xdoc.DocumentElement.AppendChild(bordercolor)
                ' The standalone form includes the utf-16 declaration. The other form is only the
                ' root element, which another document can embed.
                If standalone Then
                    xmlString = xdoc.OuterXml
                Else
                    xmlString = xdoc.DocumentElement.OuterXml
                End If
            End If
        End If
        Return xmlString
    End Function

    ''' <summary>
    ''' Rebuilds an image container from the XML written by convertImageContainerToXml. All nine
    ''' elements must be present, because a missing one makes SelectSingleNode return Nothing and
    ''' the InnerText read then fails.
    ''' </summary>
    Function parseImageContainer(xmlstring As String, standAlone As Boolean) As InsertControls.ImageContainer

        ' So we turn an XML into an Image Container
        Dim newXML
        ' Add the XML header if not there
        If Not standAlone Then
            ' Non-standalone text is the bare root element, so the declaration is put back in
            ' front. Standalone text already begins with one, and adding a second would make
            ' LoadXml fail.
            newXML = "<?xml version=""1.0"" encoding=""utf-16""?>" + xmlstring
        Else
            newXML = xmlstring
        End If

        ' Create a XMLdoc from string
        Dim finalContainer As InsertControls.ImageContainer = New InsertControls.ImageContainer()
        Dim doc As XmlDocument = New XmlDocument()
        ' Malformed text raises an XmlException here; this method does not catch it.
        doc.LoadXml(newXML)
        ' The lookups are relative to the root element, so the root's own name is never checked.
        Dim sFilePath As String = doc.DocumentElement.SelectSingleNode("FilePath").InnerText
        Dim sZIndex As String = doc.DocumentElement.SelectSingleNode("ZIndex").InnerText
        Dim swidth As String = doc.DocumentElement.SelectSingleNode("Width").InnerText
        Dim sHeight As String = doc.DocumentElement.SelectSingleNode("Height").InnerText
        Dim sPositionx As String = doc.DocumentElement.SelectSingleNode("PositionX").InnerText
        Dim sPositiony As String = doc.DocumentElement.SelectSingleNode("PositionY").InnerText
        Dim sBorderThickness As String = doc.DocumentElement.SelectSingleNode("BorderThickness").InnerText
        Dim sBorderRadius As String = doc.DocumentElement.SelectSingleNode("BorderRadius").InnerText
        Dim sBorderColor As String = doc.DocumentElement.SelectSingleNode("BorderColor").InnerText

        ' A new ImageBrush is always used, so the container gets its own brush rather than one
        ' shared with the source control.
        Dim backgroundImage As System.Windows.Media.ImageBrush = New ImageBrush
        Dim imageConverter As System.Windows.Media.ImageSourceConverter = New ImageSourceConverter
        Dim thickness As System.Windows.ThicknessConverter = New ThicknessConverter
        Dim borderradius As System.Windows.CornerRadiusConverter = New CornerRadiusConverter

        ' Now we must figure out a way of converting these strings into the desired attributes

        backgroundImage.ImageSource = imageConverter.ConvertFromString(sFilePath)
        ' ImageSourceConverter resolves the FilePath text (whatever ImageSource.ToString produced
        ' when writing) into an image source, which then becomes the background.
        finalContainer.Background = backgroundImage
        ' Integer.Parse throws a FormatException on text that is not a whole number, such as an
        ' empty element.
        finalContainer.zIndex = Integer.Parse(sZIndex)
        finalContainer.Width = Double.Parse(swidth)
        finalContainer.Height = Double.Parse(sHeight)
        ' Canvas.Left and Canvas.Top are attached properties, so the position only takes effect
        ' once the container is placed in a Canvas.
        Windows.Controls.Canvas.SetLeft(finalContainer, Double.Parse(sPositionx))
        Windows.Controls.Canvas.SetTop(finalContainer, Double.Parse(sPositiony))
        ' The converters accept the comma lists written on the way out, so "1,1,1,1" becomes a
        ' uniform thickness of 1.
        finalContainer.BorderThickness = thickness.ConvertFromString(sBorderThickness)
        finalContainer.CornerRadius = borderradius.ConvertFromString(sBorderRadius)

        ' The marker text restores the checker brush through dotted; any other text must be a
        ' colour that ColorConverter understands, such as #FF808080.
        If sBorderColor = "#00FFFFFF" Then
            dotted(finalContainer)
        Else
            ' ColorConverter.ConvertFromString throws a FormatException on text that names no
            ' colour, so a non-colour brush's ToString output cannot be read back here.
            finalContainer.BorderBrush = New SolidColorBrush(Media.ColorConverter.ConvertFromString(sBorderColor))
        End If

        Return finalContainer


    End Function

    ''' <summary>
    ''' Serialises a text container: its rich text, background, z-order, size, canvas position and
    ''' border settings. Unlike the image version, it does not check target for Nothing before
    ''' reading its members.
    ''' </summary>
    Function convertTextContainerToXML(target As InsertControls.TextContainer, standAlone As Boolean)

        ' Here we will generate the XML

        ' Create the string XML header first, add the document, add the information box as a root, and then loadXml into a Xmldoc

        Dim sXml As String = "<?xml version=""1.0"" encoding=""utf-16""?><TextContainer></TextContainer>"
        Dim xdoc As XmlDocument = New XmlDocument()
        xdoc.LoadXml(sXml)
        Dim thickness As System.Windows.ThicknessConverter = New ThicknessConverter
        Dim borderradius As System.Windows.CornerRadiusConverter = New CornerRadiusConverter

        'Convert the RTF

        Dim FRTF As String = target.my_rtb_child.getRtf().ToString()
        ' The background is written with ToString and parsed back as a colour, so it reads back
        ' only when it prints as a colour string, as a SolidColorBrush does.
        Dim Fbackground As String = target.Background.ToString()
        Dim Fzindex As String = target.zIndex.ToString()
        Dim Fwidth As String = target.Width.ToString()
        Dim Fheight As String = target.Height.ToString()
        Dim Fleft As String = Windows.Controls.Canvas.GetLeft(target)
        Dim Ftop As String = Windows.Controls.Canvas.GetTop(target)
        Dim FborderThickness As String = thickness.ConvertToString(target.BorderThickness)
        Dim FborderRadius As String = borderradius.ConvertToString(target.CornerRadius)

        Dim fBorderColor As String
        ' The same dotted-border marker rule applies here as for image containers.
        If determineTransparent(target.BorderBrush) Then
            ' If the background image is set
            ' then we must make the inner border transparent
            ' and the mainborder dashed

            fBorderColor = "#00FFFFFF"
        Else
            fBorderColor = target.BorderBrush.ToString
        End If



        ' Create the XML
        Dim RTF As XmlElement = xdoc.CreateElement("RTF")
        ' InnerText escapes characters such as < and &, so the RTF survives inside the element,
        ' and InnerText on the parse side returns it unescaped.
        RTF.InnerText = FRTF
        Dim background As XmlElement = xdoc.CreateElement("Background")
        background.InnerText = Fbackground
        Dim zindex As XmlElement = xdoc.CreateElement("ZIndex")
        zindex.InnerText = Fzindex
        Dim width As XmlElement = xdoc.CreateElement("Width")
        width.InnerText = Fwidth
        Dim height As XmlElement = xdoc.CreateElement("Height")
        height.InnerText = Fheight
        Dim positionx As XmlElement = xdoc.CreateElement("PositionX")
        positionx.InnerText = Fleft
        Dim positiony As XmlElement = xdoc.CreateElement("PositionY")
        positiony.InnerText = Ftop
        Dim borderThickness As XmlElement = xdoc.CreateElement("BorderThickness")
        borderThickness.InnerText = FborderThickness
        Dim borderradiusElement As XmlElement = xdoc.CreateElement("BorderRadius")
        borderradiusElement.InnerText = FborderRadius
        Dim bordercolor As XmlElement = xdoc.CreateElement("BorderColor")
        bordercolor.InnerText = fBorderColor

        ' RTF comes first and BorderColor last. The parse side looks the elements up by name, not
        ' by position.
        xdoc.DocumentElement.AppendChild(RTF)
        xdoc.DocumentElement.AppendChild(background)
        xdoc.DocumentElement.AppendChild(zindex)
        xdoc.DocumentElement.AppendChild(width)
        xdoc.DocumentElement.AppendChild(height)
        xdoc.DocumentElement.AppendChild(positionx)
        xdoc.DocumentElement.AppendChild(positiony)
        xdoc.DocumentElement.AppendChild(borderThickness)
        xdoc.DocumentElement.AppendChild(borderradiusElement)
        xdoc.DocumentElement.AppendChild(bordercolor)
        ' The standalone choice works the same way as in convertImageContainerToXml.
        If standAlone Then
            sXml = xdoc.OuterXml
        Else
            sXml = xdoc.DocumentElement.OuterXml
        End If

        Return sXml

    End Function

    ''' <summary>
    ''' Rebuilds a text container from the XML written by convertTextContainerToXML. Every element
    ''' must be present, including RTF and Background, or the InnerText read on a missing node
    ''' fails.
    ''' </summary>
    Function parseTextContainer(xmlString As String, standAlone As Boolean) As InsertControls.TextContainer

        Dim newXml

        If Not standAlone Then
            ' The declaration is added back only for the bare-element form, the same as in
            ' parseImageContainer.
            newXml = "<?xml version=""1.0"" encoding=""utf-16""?>" + xmlString
        Else
            newXml = xmlString
        End If
        Dim finalContainer As InsertControls.TextContainer = New InsertControls.TextContainer
        Dim xml_doc As XmlDocument = New XmlDocument
        xml_doc.LoadXml(newXml)

        ' Set up the attributes

        Dim Frtf As String = xml_doc.DocumentElement.SelectSingleNode("RTF").InnerText
        Dim Fbackground As String = xml_doc.DocumentElement.SelectSingleNode("Background").InnerText
        Dim Fzindex As String = xml_doc.DocumentElement.SelectSingleNode("ZIndex").InnerText
        Dim Fwidth As String = xml_doc.DocumentElement.SelectSingleNode("Width").InnerText
        Dim Fheight As String = xml_doc.DocumentElement.SelectSingleNode("Height").InnerText
        Dim Fpositionx As String = xml_doc.DocumentElement.SelectSingleNode("PositionX").InnerText
        Dim Fpositiony As String = xml_doc.DocumentElement.SelectSingleNode("PositionY").InnerText
        Dim FBorderThickness As String = xml_doc.DocumentElement.SelectSingleNode("BorderThickness").InnerText
        Dim FBorderRadius As String = xml_doc.DocumentElement.SelectSingleNode("BorderRadius").InnerText
        Dim FBorderColor As String = xml_doc.DocumentElement.SelectSingleNode("BorderColor").InnerText

        ' Setup Converters
        Dim thickness As System.Windows.ThicknessConverter = New ThicknessConverter
        Dim borderradius As System.Windows.CornerRadiusConverter = New CornerRadiusConverter

        ' The rich text is handed to the child control unchanged, exactly as stored in the RTF
        ' element.
        finalContainer.my_rtb_child.setRtf(Frtf)

        ' The background always becomes a new SolidColorBrush, so only a colour string in
        ' Background reads back.
        finalContainer.Background = New SolidColorBrush(Media.ColorConverter.ConvertFromString(Fbackground))
        finalContainer.zIndex = Integer.Parse(Fzindex)
        finalContainer.Width = Double.Parse(Fwidth)
        finalContainer.Height = Double.Parse(Fheight)
        Windows.Controls.Canvas.SetLeft(finalContainer, Double.Parse(Fpositionx))
        Windows.Controls.Canvas.SetTop(finalContainer, Double.Parse(Fpositiony))
        finalContainer.BorderThickness = thickness.ConvertFromString(FBorderThickness)
        finalContainer.CornerRadius = borderradius.ConvertFromString(FBorderRadius)


        ' The marker text restores the dotted border; otherwise the text is parsed as a solid
        ' colour.
        If FBorderColor = "#00FFFFFF" Then
            dotted(finalContainer)
        Else
            finalContainer.BorderBrush = New SolidColorBrush(Media.ColorConverter.ConvertFromString(FBorderColor))
        End If


        Return finalContainer

    End Function

    ''' <summary>
    ''' Serialises an information box: its background kind and value, its border colour, and all of
    ''' its text and image containers as nested elements under two list elements.
    ''' </summary>
    Function convertInformationBoxToXML(target As InformationBox, standAlone As Boolean)
        ' This section will handle the conversion of an information box 
        ' and turn it into a XML String that can be handled by other 
        ' functions.

        ' First, we will determine what type of background color is requested
        ' We will need to call a function to determine transparent
        ' Then we must create the XML

        Dim sXML As String = "<?xml version=""1.0"" encoding=""utf-16""?><InformationBox></InformationBox>"
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(sXML)
        ' Only the exact text "Color" selects the colour branch. Any other value takes the image
        ' branch, which needs MainBorderBackgroundImage and its ImageSource to be set.
        Dim backgroundType As String = target.backgroundType
        Dim Fbackground As String
        If backgroundType = "Color" Then
            Fbackground = target.MainBackColor.ToString
        Else
            ' This is hacky but it works
            Fbackground = target.MainBorderBackgroundImage.ImageSource.ToString
        End If

        Dim fBorderColor As String
        ' A dotted main border is written as the #00FFFFFF marker, which parseInformationBox turns
        ' back into the checker brush.
        If determineTransparent(target.MainBorderBrush) Then
            ' If the background image is set
            ' then we must make the inner border transparent
            ' and the mainborder dashed

            fBorderColor = "#00FFFFFF"
        Else
            fBorderColor = target.MainBorderBrush.ToString
        End If


        ' Create xml tags
        Dim boxType As XmlElement = doc.CreateElement("BoxType")
        ' BoxType is the fixed text InformationBox.
        boxType.InnerText = "InformationBox"
        Dim BGTypeXml As XmlElement = doc.CreateElement("BackgroundType")
        BGTypeXml.InnerText = backgroundType
        Dim backgroundElement As XmlElement = doc.CreateElement("Background")
        backgroundElement.InnerText = Fbackground
        Dim borderColor As XmlElement = doc.CreateElement("BorderColor")
        borderColor.InnerText = fBorderColor

        ' Each container is written with standAlone False, because a declaration cannot appear
        ' inside element content and assigning it to InnerXml would fail.
        Dim textBoxContainers As XmlElement = doc.CreateElement("TextContainerList")
        For Each texts In target.TextContents
            ' InnerXml += reads back the existing children, appends the new fragment and parses
            ' the whole string again. Two containers give two sibling TextContainer elements in
            ' list order.
            textBoxContainers.InnerXml += convertTextContainerToXML(texts, False)
        Next

        Dim imageBoxContainers As XmlElement = doc.CreateElement("ImageContainerList")
        ' Image containers are collected the same way into their own list element, after the text
        ' containers.
        For Each images In target.ImageContents
            imageBoxContainers.InnerXml += convertImageContainerToXml(images, False)
        Next


        ' Add text containers before input boxes
        ' Add image containers 
        doc.DocumentElement.AppendChild(boxType)
        doc.DocumentElement.AppendChild(BGTypeXml)
        doc.DocumentElement.AppendChild(backgroundElement)
        doc.DocumentElement.AppendChild(borderColor)
        ' The two lists come last, text before images. parseInformationBox rebuilds them in that
        ' same order.
        doc.DocumentElement.AppendChild(textBoxContainers)
        doc.DocumentElement.AppendChild(imageBoxContainers)

        ' The standalone choice works the same way as in the container converters.
        If standAlone Then
            sXML = doc.OuterXml
        Else
            sXML = doc.DocumentElement.OuterXml
        End If

        Return sXML


    End Function

    ''' <summary>
    ''' Rebuilds an information box from its XML. It takes no standalone flag because the try and
    ''' catch below handle both forms.
    ''' </summary>
    Function parseInformationBox(xmlstring As String)
        ' This section will convert the given XML output into an information box

        Dim infoBoxBackend As InformationBox = New InformationBox

        Dim xmlDoc As XmlDocument = New XmlDocument
        Try
            ' LoadXml accepts either the standalone document or the bare root element, since a
            ' declaration is optional.
            xmlDoc.LoadXml(xmlstring)
        Catch ex As Exception
            ' If the first load fails for any reason, the text is treated as a run of child
            ' elements, for example BackgroundType followed by Background, and wrapped in an
            ' InformationBox root. If this second load also fails, its exception goes to the
            ' caller.
            xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-16""?><InformationBox>" + xmlstring + "</InformationBox>")
        End Try
        ' We will need to parse the XML / Massage it for the possibility of multiple root tags


        ' Assign Attributes to our InformationBox Backend
        Dim FbackgroundType As String = xmlDoc.DocumentElement.SelectSingleNode("BackgroundType").InnerText
        ' The name is reused: FbackColor below holds the BorderColor text, not the background.
        Dim Fbackground As String = xmlDoc.DocumentElement.SelectSingleNode("Background").InnerText
        Dim FbackColor As String = xmlDoc.DocumentElement.SelectSingleNode("BorderColor").InnerText

        infoBoxBackend.backgroundType = FbackgroundType
        ' The comparison is exact and case-sensitive, matching the "Color" test in
        ' convertInformationBoxToXML.
        If FbackgroundType = "Color" Then
            infoBoxBackend.MainBackColor = New SolidColorBrush(Media.ColorConverter.ConvertFromString(Fbackground))
        Else
            ' This is hacky 
            Dim imageConverter As System.Windows.Media.ImageSourceConverter = New ImageSourceConverter
            ' Now we must figure out a way of converting these strings into the desired attributes
            Dim backgroundImage As System.Windows.Media.ImageBrush = New ImageBrush
            ' The image path goes through ImageSourceConverter, the same as for image containers.
            backgroundImage.ImageSource = imageConverter.ConvertFromString(Fbackground)

            infoBoxBackend.MainBorderBackgroundImage = backgroundImage
        End If

        ' Now we must enforce the transparency setting

        If FbackColor = "#00FFFFFF" Then
            ' This builds the same 8 pixel gray checker brush as dotted and sets it on
            ' MainBorderBrush.
            Dim rectCon As Windows.RectConverter = New Windows.RectConverter

            ' set the main bordder as a dotted line

            Dim dotBrush As DrawingBrush = New DrawingBrush
            Dim dg As DrawingGroup = New DrawingGroup
            Dim gd As GeometryDrawing = New GeometryDrawing
            Dim geometrygroup As GeometryGroup = New GeometryGroup
            Dim tl As RectangleGeometry = New RectangleGeometry With {
                        .Rect = rectCon.ConvertFromString("0,0,50,50")
                    }
            Dim tr As RectangleGeometry = New RectangleGeometry With {
                        .Rect = rectCon.ConvertFromString("50,50,50,50")
                    }

            geometrygroup.Children.Add(tl)
            geometrygroup.Children.Add(tr)
            gd.Brush = System.Windows.Media.Brushes.Gray
            gd.Geometry = geometrygroup

            dg.Children.Add(gd)
            dotBrush.Drawing = dg

            dotBrush.Viewport = rectCon.ConvertFromString("0,0,8,8")
            dotBrush.ViewportUnits = BrushMappingMode.Absolute
            dotBrush.TileMode = TileMode.Tile

            infoBoxBackend.MainBorderBrush = dotBrush
        Else
            infoBoxBackend.MainBorderBrush = New SolidColorBrush(Media.ColorConverter.ConvertFromString(FbackColor))
        End If


        ' Border thickness is fixed at 1.0 for every parsed box, because the XML for an
        ' information box has no element for it.
        infoBoxBackend.MainBorderThickness = 1.0


        ' Parse the text containers

        For Each text_xml_element As XmlElement In xmlDoc.DocumentElement.SelectSingleNode("TextContainerList").ChildNodes

            ' Each child's OuterXml is a bare element, so it is passed with standAlone False to
            ' get the declaration prepended. The For Each casts every child node to XmlElement.
            infoBoxBackend.AddTextContent(parseTextContainer(text_xml_element.OuterXml, False))
        Next

        For Each image_xml_element As XmlElement In xmlDoc.DocumentElement.SelectSingleNode("ImageContainerList").ChildNodes
            ' Image containers are parsed and added after all the text containers, the same order
            ' in which they were written.
            infoBoxBackend.AddImageContent(parseImageContainer(image_xml_element.OuterXml, False))
        Next
        Return infoBoxBackend
    End Function

    ''' <summary>
    ''' Serialises a true-or-false question: its question text, answer text and points under a
    ''' QuestionBox root.
    ''' </summary>
    Function convertTrueOrFalseToXML(target As TrueOrFalseBackEnd, standAlone As Boolean)
        ' This section will handle the conversion of a true or false box 
        ' and turn it into a XML String that can be handled by other 
        ' functions.

        Dim sXML As String = "<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox></QuestionBox>"
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(sXML)

        ' Create xml tags
        Dim boxType As XmlElement = doc.CreateElement("BoxType")
        ' All four question kinds share the QuestionBox root, so BoxType is the only element that
        ' tells them apart in the output.
        boxType.InnerText = "TrueOrFalse"
        Dim questionString As XmlElement = doc.CreateElement("QuestionString")
        questionString.InnerText = target.questionString
        Dim FAnswer As XmlElement = doc.CreateElement("AnswerString")
        FAnswer.InnerText = target.answerString
        Dim FPoints As XmlElement = doc.CreateElement("Points")
        ' points is assigned to InnerText as text through an implicit conversion. The parse side
        ' reads it back with Integer.Parse, so it must be a whole number.
        FPoints.InnerText = target.points

        ' Apped to the document element
        doc.DocumentElement.AppendChild(boxType)
        doc.DocumentElement.AppendChild(questionString)
        doc.DocumentElement.AppendChild(FAnswer)
        doc.DocumentElement.AppendChild(FPoints)
        If standAlone Then
            sXML = doc.OuterXml
        Else
            sXML = doc.DocumentElement.OuterXml
        End If

        Return sXML

    End Function

    ''' <summary>
    ''' Rebuilds a true-or-false question from its XML, accepting either a full document or a run of
    ''' bare child elements.
    ''' </summary>
    Function parseTrueOrFalseBox(xmlstring As String)
        ' This section will convert the given XML output into a true or false box

        Dim trueOrFalseBackend As TrueOrFalseBackEnd = New TrueOrFalseBackEnd

        Dim xmlDoc As XmlDocument = New XmlDocument
        Try
            xmlDoc.LoadXml(xmlstring)
        Catch ex As Exception
            ' When the first load fails, the text is wrapped in a QuestionBox root so that several
            ' top-level elements can be loaded. A second failure goes to the caller.
            xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox>" + xmlstring + "</QuestionBox>")
        End Try
        ' We will need to parse the XML / Massage it for the possibility of multiple root tags


        Dim questionString As String = xmlDoc.DocumentElement.SelectSingleNode("QuestionString").InnerText
        ' Integer.Parse throws a FormatException on a missing number or a non-integer one.
        Dim Fpoints As Integer = Integer.Parse(xmlDoc.DocumentElement.SelectSingleNode("Points").InnerText)
        Dim Fanswer As String = xmlDoc.DocumentElement.SelectSingleNode("AnswerString").InnerText
        ' Border thickness is set to 1.0 for every parsed question, because the XML has no element
        ' for it.
        trueOrFalseBackend.MainBorderThickness = 1.0
        trueOrFalseBackend.questionString = questionString
        trueOrFalseBackend.answerString = Fanswer
        trueOrFalseBackend.points = Fpoints

        Return trueOrFalseBackend

    End Function

    ''' <summary>
    ''' Serialises a multiple-choice question: the shared question fields, plus the chosen answer
    ''' and the list of choice strings.
    ''' </summary>
    Function convertMultipleChoiceToXML(target As MultipleChoiceBackEnd, standAlone As Boolean)
        ' This section will handle the conversion of a multiple choice box 
        ' and turn it into a XML String that can be handled by other 
        ' functions.

        Dim sXML As String = "<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox></QuestionBox>"
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(sXML)

        ' Create xml tags
        Dim boxType As XmlElement = doc.CreateElement("BoxType")
        boxType.InnerText = "MultipleChoice"
        Dim questionString As XmlElement = doc.CreateElement("QuestionString")
        questionString.InnerText = target.questionString
        Dim FAnswer As XmlElement = doc.CreateElement("AnswerString")
        FAnswer.InnerText = target.answerString
        Dim FPoints As XmlElement = doc.CreateElement("Points")
        FPoints.InnerText = target.points

        ' Answer is written as a separate element from AnswerString, and parseMultipleChoice reads
        ' each into its own member.
        Dim FAnswerChoice As XmlElement = doc.CreateElement("Answer")
        FAnswerChoice.InnerText = target.answer

        Dim FChoices As XmlElement = doc.CreateElement("Choices")
        ' Each string becomes one Choice element, in list order, so the parse side rebuilds the
        ' list in the same order.
        For Each innerstring In target.choiceStringList
            Dim singleChoice As XmlElement = doc.CreateElement("Choice")
            singleChoice.InnerText = innerstring
            FChoices.AppendChild(singleChoice)

        Next
        ' Apped to the document element
        doc.DocumentElement.AppendChild(boxType)
        doc.DocumentElement.AppendChild(questionString)
        doc.DocumentElement.AppendChild(FAnswer)
        doc.DocumentElement.AppendChild(FPoints)
        doc.DocumentElement.AppendChild(FAnswerChoice)
        doc.DocumentElement.AppendChild(FChoices)
        If standAlone Then
            sXML = doc.OuterXml
        Else
            sXML = doc.DocumentElement.OuterXml
        End If

        Return sXML

    End Function

    ''' <summary>
    ''' Rebuilds a multiple-choice question, including its Answer element and its ordered choices.
    ''' </summary>
    Function parseMultipleChoice(xmlstring As String)
        ' This section will convert the given XML output into a multiple choice box

        Dim multipleChoice As MultipleChoiceBackEnd = New MultipleChoiceBackEnd

        Dim xmlDoc As XmlDocument = New XmlDocument
        Try
            xmlDoc.LoadXml(xmlstring)
        Catch ex As Exception
            xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox>" + xmlstring + "</QuestionBox>")
        End Try
        ' We will need to parse the XML / Massage it for the possibility of multiple root tags


        Dim questionString As String = xmlDoc.DocumentElement.SelectSingleNode("QuestionString").InnerText
        Dim Fpoints As Integer = Integer.Parse(xmlDoc.DocumentElement.SelectSingleNode("Points").InnerText)
        Dim Fanswer As String = xmlDoc.DocumentElement.SelectSingleNode("AnswerString").InnerText
        multipleChoice.MainBorderThickness = 1.0
        multipleChoice.questionString = questionString
        multipleChoice.answerString = Fanswer
        ' Answer is read directly. A missing Answer element fails on the InnerText read, the same
        ' as the other fields.
        multipleChoice.answer = xmlDoc.DocumentElement.SelectSingleNode("Answer").InnerText
        multipleChoice.points = Fpoints

        ' Now we must parse the choice string list
        Dim newList As List(Of String) = New List(Of String)
        ' GetElementsByTagName searches the whole document and this takes the first Choices found.
        ' The indexer returns Nothing when there is none, and ChildNodes then fails.
        Dim choiceList As XmlNode = xmlDoc.GetElementsByTagName("Choices")(0)
        ' Every child of Choices is taken in document order, whatever its name, and its text
        ' becomes one entry.
        For Each node As XmlNode In choiceList.ChildNodes
            newList.Add(node.InnerText)
        Next
        multipleChoice.choiceStringList = newList

        Return multipleChoice

    End Function
    ''' <summary>
    ''' Serialises a multiple-response question. Each choice is stored as a Choice element that
    ''' holds both its text and its checked state.
    ''' </summary>
    Function convertMultipleResponseToXML(target As MultipleResponseBackend, standAlone As Boolean)
        ' This section will handle the conversion of a multiple response box 
        ' and turn it into a XML String that can be handled by other 
        ' functions.

        Dim sXML As String = "<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox></QuestionBox>"
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(sXML)

        ' Create xml tags
        Dim boxType As XmlElement = doc.CreateElement("BoxType")
        boxType.InnerText = "MultipleResponse"
        Dim questionString As XmlElement = doc.CreateElement("QuestionString")
        questionString.InnerText = target.questionString
        Dim FAnswer As XmlElement = doc.CreateElement("AnswerString")
        FAnswer.InnerText = target.answerString
        Dim FPoints As XmlElement = doc.CreateElement("Points")
        FPoints.InnerText = target.points

        Dim FChoices As XmlElement = doc.CreateElement("Choices")
        For Each innerstring In target.choiceStringList

            Dim singleChoice As XmlElement = doc.CreateElement("Choice")
            Dim singleChoiceString As XmlElement = doc.CreateElement("ChoiceString")
            Dim singleChoiceBool As XmlElement = doc.CreateElement("Checked")

            singleChoiceString.InnerText = innerstring.choiceString
            ' Boolean.ToString writes True or False, which CBool in parseMultipleResponse turns
            ' back into the Boolean.
            singleChoiceBool.InnerText = innerstring.checked.ToString
            singleChoice.AppendChild(singleChoiceString)
            singleChoice.AppendChild(singleChoiceBool)
            FChoices.AppendChild(singleChoice)
        Next
        ' Apped to the document element
        doc.DocumentElement.AppendChild(boxType)
        doc.DocumentElement.AppendChild(questionString)
        doc.DocumentElement.AppendChild(FAnswer)
        doc.DocumentElement.AppendChild(FPoints)
        doc.DocumentElement.AppendChild(FChoices)
        If standAlone Then
            sXML = doc.OuterXml
        Else
            sXML = doc.DocumentElement.OuterXml
        End If

        Return sXML

    End Function

    ''' <summary>
    ''' Rebuilds a multiple-response question. Each Choice child must contain both ChoiceString and
    ''' Checked.
    ''' </summary>
    Function parseMultipleResponse(xmlstring As String)
        ' This section will convert the given XML output into a multiple response box

        Dim multipleResponseBackend As MultipleResponseBackend = New MultipleResponseBackend

        Dim xmlDoc As XmlDocument = New XmlDocument
        Try
            xmlDoc.LoadXml(xmlstring)
        Catch ex As Exception
            xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox>" + xmlstring + "</QuestionBox>")
        End Try
        ' We will need to parse the XML / Massage it for the possibility of multiple root tags


        Dim questionString As String = xmlDoc.DocumentElement.SelectSingleNode("QuestionString").InnerText
        Dim Fpoints As Integer = Integer.Parse(xmlDoc.DocumentElement.SelectSingleNode("Points").InnerText)
        Dim Fanswer As String = xmlDoc.DocumentElement.SelectSingleNode("AnswerString").InnerText
        multipleResponseBackend.MainBorderThickness = 1.0
        multipleResponseBackend.questionString = questionString
        multipleResponseBackend.answerString = Fanswer
        multipleResponseBackend.points = Fpoints

        ' Now we must parse the choice string list
        Dim newList As List(Of MultipleResponseBackend.response) = New List(Of MultipleResponseBackend.response)
        ' As in parseMultipleChoice, the first Choices anywhere in the document is used, and its
        ' absence fails on ChildNodes.
        Dim choiceList As XmlNode = xmlDoc.GetElementsByTagName("Choices")(0)
        For Each node As XmlNode In choiceList.ChildNodes
            Dim choiceString As String = node.SelectSingleNode("ChoiceString").InnerText
            ' CBool turns "True" or "False" back into the Boolean. Any other text, such as an
            ' empty Checked element, raises an InvalidCastException.
            Dim checked As Boolean = CBool(node.SelectSingleNode("Checked").InnerText)
            Dim newResponse As MultipleResponseBackend.response = New MultipleResponseBackend.response(choiceString, checked)
            newList.Add(newResponse)
        Next
        multipleResponseBackend.choiceStringList = newList

        Return multipleResponseBackend

    End Function

    ''' <summary>
    ''' Builds the same 8 pixel gray checker brush as dotted but returns it instead of assigning it,
    ''' so the caller chooses which border receives it.
    ''' </summary>
    Function transparent_do_dot() As DrawingBrush
        ' This subroutine will insert dashes around the given border
        ' This will be applied to two borders in a border object,
        Dim rectCon As Windows.RectConverter = New Windows.RectConverter

        ' set the main bordder as a dotted line

        Dim dotBrush As DrawingBrush = New DrawingBrush
        Dim dg As DrawingGroup = New DrawingGroup
        Dim gd As GeometryDrawing = New GeometryDrawing
        Dim geometrygroup As GeometryGroup = New GeometryGroup
        Dim tl As RectangleGeometry = New RectangleGeometry With {
                    .Rect = rectCon.ConvertFromString("0,0,50,50")
                }
        Dim tr As RectangleGeometry = New RectangleGeometry With {
                    .Rect = rectCon.ConvertFromString("50,50,50,50")
                }

        geometrygroup.Children.Add(tl)
        geometrygroup.Children.Add(tr)
        gd.Brush = System.Windows.Media.Brushes.Gray
        gd.Geometry = geometrygroup

        dg.Children.Add(gd)
        dotBrush.Drawing = dg

        ' The 100 by 100 two-square drawing is scaled to 8 pixel tiles, giving 4 pixel gray
        ' squares on a checker grid.
        dotBrush.Viewport = rectCon.ConvertFromString("0,0,8,8")
        dotBrush.ViewportUnits = BrushMappingMode.Absolute
        dotBrush.TileMode = TileMode.Tile


        Return dotBrush

    End Function
    ''' <summary>
    ''' Serialises an input-answer question, which has only the shared question fields: question
    ''' text, answer text and points.
    ''' </summary>
    Function convertInputAnswerToXML(target As InputAnswerBackend, standAlone As Boolean)
        ' This section will handle the conversion of an input answer box 
        ' and turn it into a XML String that can be handled by other 
        ' functions.

        Dim sXML As String = "<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox></QuestionBox>"
        Dim doc As XmlDocument = New XmlDocument
        doc.LoadXml(sXML)

        ' Create xml tags
        Dim boxType As XmlElement = doc.CreateElement("BoxType")
        ' The BoxType text InputAnswer marks this kind within the shared QuestionBox root.
        boxType.InnerText = "InputAnswer"
        Dim questionString As XmlElement = doc.CreateElement("QuestionString")
        questionString.InnerText = target.questionString
        Dim FAnswer As XmlElement = doc.CreateElement("AnswerString")
        FAnswer.InnerText = target.answerString
        Dim FPoints As XmlElement = doc.CreateElement("Points")
        FPoints.InnerText = target.points
        ' Apped to the document element
        doc.DocumentElement.AppendChild(boxType)
        doc.DocumentElement.AppendChild(questionString)
        doc.DocumentElement.AppendChild(FAnswer)
        doc.DocumentElement.AppendChild(FPoints)
        If standAlone Then
            sXML = doc.OuterXml
        Else
            sXML = doc.DocumentElement.OuterXml
        End If

        Return sXML
    End Function

    ''' <summary>
    ''' Rebuilds an input-answer question, accepting a full document or bare child elements the same
    ''' way as the other question parsers.
    ''' </summary>
    Function parseInputAnswerBox(xmlstring As String)
        ' This section will convert the given XML output into an input answer box

        Dim inputAnswerBackend As InputAnswerBackend = New InputAnswerBackend

        Dim xmlDoc As XmlDocument = New XmlDocument
        Try
            xmlDoc.LoadXml(xmlstring)
        Catch ex As Exception
            ' When the first load fails, the text is wrapped in a QuestionBox root so that several
            ' top-level elements can be loaded.
            xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-16""?><QuestionBox>" + xmlstring + "</QuestionBox>")
        End Try
        ' We will need to parse the XML / Massage it for the possibility of multiple root tags


        Dim questionString As String = xmlDoc.DocumentElement.SelectSingleNode("QuestionString").InnerText
        Dim Fpoints As Integer = Integer.Parse(xmlDoc.DocumentElement.SelectSingleNode("Points").InnerText)
        Dim Fanswer As String = xmlDoc.DocumentElement.SelectSingleNode("AnswerString").InnerText
        ' Border thickness is fixed at 1.0 here, as in the other question parsers.
        inputAnswerBackend.MainBorderThickness = 1.0
        inputAnswerBackend.questionString = questionString
        inputAnswerBackend.answerString = Fanswer
        inputAnswerBackend.points = Fpoints
        Return inputAnswerBackend

    End Function
End Class
