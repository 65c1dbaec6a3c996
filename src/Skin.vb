' Builds the player skin from two XML files. LoadPlayerSkin opens the layout file and, before
' reading any element, calls LoadXmlSkin on the file named by the root's source attribute; that
' call clears the colour variables, refills them from variables nodes and writes theme colours
' into CurrentTheme. The layout loop then turns each element node into an Element through
' ReadElement, ParseLocation and ReadImage, and each replacementElement node into one of three
' shared replacement rules, publishing ControlElements at the end. Colours are resolved while
' reading, so a variable must appear in the source file before any colour that names it.
' Replacement rules and BufferingMargin are assigned only when present, so a later load without
' them keeps the earlier values.
Imports System.IO
Imports System.Xml

Friend Class Skin
    ''' <summary>
    ''' Set to the source path given to the last LoadXmlSkin call, before that file is opened.
    ''' </summary>
    Public Shared SourceSkinUrl As String
    ''' <summary>
    ''' Replaced as a whole only after a layout file has been read to the end; a failed load leaves
    ''' the previous array.
    ''' </summary>
    Public Shared ControlElements() As Element

    ''' <summary>
    ''' Variable names match case-insensitively. LoadXmlSkin clears the dictionary, so each load
    ''' starts from the variables of its own source skin.
    ''' </summary>
    Private Shared variables As Dictionary(Of String, Color) = New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Each is set only by a replacementElement with the matching id; its RelativeTo and Anchor
    ''' come from replaceWith and its Offset from offsetAdjustment.
    ''' </summary>
    Public Shared SpectrumReplacement As ElementLocationRule
    Public Shared TrackRatingReplacement As ElementLocationRule
    Public Shared TrackLoveReplacement As ElementLocationRule

    ''' <summary>
    ''' Shared by the whole skin: the last bufferingMargin node in any element wins.
    ''' </summary>
    Public Shared BufferingMargin As Padding

    ''' <summary>
    ''' Names other than the listed ones, including a missing attribute, give None.
    ''' </summary>
    Public Shared Function GetElementType(name As String) As ElementType
        Select Case name
            Case "Panel"
                Return ElementType.Panel

            Case "PanelMinusProgressBar"
                Return ElementType.PanelMinusProgressBar

            Case "PrevTrackButton"
                Return ElementType.PrevTrackButton

            Case "PlayPauseButton"
                Return ElementType.PlayPauseButton

            Case "NextTrackButton"
                Return ElementType.NextTrackButton

            Case "StopTrackButton"
                Return ElementType.StopTrackButton

            Case "Speaker"
                Return ElementType.Speaker

            Case "VolumeSlidebar"
                Return ElementType.VolumeSlidebar

            Case "VolumeButton"
                Return ElementType.VolumeButton

            Case "TrackInfoPanel"
                Return ElementType.TrackInfoPanel

            Case "Spectrum"
                Return ElementType.Spectrum

            Case "TrackInfoButton"
                Return ElementType.TrackInfoButton

            Case "TrackText"
                Return ElementType.TrackText

            Case "TrackLove"
                Return ElementType.TrackLove

            Case "TrackRating"
                Return ElementType.TrackRating

            Case "TrackPosition"
                Return ElementType.TrackPosition

            Case "ProgressBar"
                Return ElementType.ProgressBar

            Case "EqualiserButton"
                Return ElementType.EqualiserButton

            Case "LastFmButton"
                Return ElementType.LastFmButton

            Case "RepeatButton"
                Return ElementType.RepeatButton

            Case "ShuffleButton"
                Return ElementType.ShuffleButton

            Case Else
                Return ElementType.None
        End Select
    End Function

    ''' <summary>
    ''' Parses a value such as PlayPauseButton.Right with offset -4 into a rule on PlayPauseButton's
    ''' Right anchor with offset -4. An unknown element name gives None, an unknown anchor or a
    ''' non-numeric offset throws InvalidDataException, and a value with no dot fails when the
    ''' second part is read.
    ''' </summary>
    Public Shared Function ParseLocation(relativeToValue As String, offsetValue As String) As ElementLocationRule
        Dim location As ElementLocationRule
        Dim offset As Integer
        Dim locationParts() As String = relativeToValue.Split("."c)
        location.RelativeTo = GetElementType(locationParts(0))

        Select Case locationParts(1)
            Case "Left"
                location.Anchor = ElementAnchor.Left

            Case "Top"
                location.Anchor = ElementAnchor.Top

            Case "Right"
                location.Anchor = ElementAnchor.Right

            Case "Bottom"
                location.Anchor = ElementAnchor.Bottom

            Case "HorizontalCenter"
                location.Anchor = ElementAnchor.HorizontalCenter

            Case "VerticalCenter"
                location.Anchor = ElementAnchor.VerticalCenter

            Case Else
                Throw New InvalidDataException("relativeTo is not valid")
        End Select

        If Not Integer.TryParse(offsetValue, offset) Then
            Throw New InvalidDataException("offset is not a number")
        End If

        location.Offset = offset

        Return location
    End Function

    Private Shared Function ParseColourElement(reader As XmlTextReader) As ColorElement
        Return ParseColourElement(
            reader.GetAttribute("bdr"),
            reader.GetAttribute("fg"),
            reader.GetAttribute("fg2"),
            reader.GetAttribute("bg"),
            reader.GetAttribute("bg2"))
    End Function

    ''' <summary>
    ''' Missing attributes fall back in a fixed order: the border takes the background, the second
    ''' background takes the first and keeps the default blend style, and missing foregrounds become
    ''' Color.Empty. Example: only bg=10,20,30 gives that colour as back, border and second back,
    ''' with both fore colours empty.
    ''' </summary>
    Private Shared Function ParseColourElement(border As String, foreground As String, foreground2 As String, background As String, background2 As String) As ColorElement
        Dim colours As ColorElement

        If String.IsNullOrEmpty(background) Then
            colours.BackColour = Color.Empty
        Else
            colours.BackColour = ParseColour(background)
        End If

        If String.IsNullOrEmpty(border) Then
            colours.BorderColour = colours.BackColour
        Else
            colours.BorderColour = ParseColour(border)
        End If

        If String.IsNullOrEmpty(background2) Then
            colours.BackColour2 = colours.BackColour
        Else
            colours.BackColour2 = ParseColour(background2)
            ' Only a separately given second background switches the fill to a vertical blend.
            colours.BackColourBlendStyle = ColorBlendStyle.Vertical
        End If

        If String.IsNullOrEmpty(foreground) Then
            colours.ForeColour = Color.Empty
        Else
            colours.ForeColour = ParseColour(foreground)
        End If

        If String.IsNullOrEmpty(foreground2) Then
            colours.ForeColour2 = Color.Empty
        Else
            colours.ForeColour2 = ParseColour(foreground2)
        End If

        Return colours
    End Function

    ''' <summary>
    ''' Accepts R,G,B or A,R,G,B with each part converted by CInt, or a single token looked up as a
    ''' variable. An unknown variable or any other count of parts returns Color.Empty; non-numeric
    ''' parts or values outside 0 to 255 throw.
    ''' </summary>
    Private Shared Function ParseColour(value As String) As Color
        Dim segments() As String = value.Split(","c)

        If segments.Length = 3 Then
            Return Color.FromArgb(CInt(segments(0)), CInt(segments(1)), CInt(segments(2)))
        ElseIf segments.Length = 4 Then
            Return Color.FromArgb(CInt(segments(0)), CInt(segments(1)), CInt(segments(2)), CInt(segments(3)))
        ElseIf segments.Length = 1 Then
            ' maybe a variable
            Dim c As Color

            ' The lookup ignores case, and because it runs at parse time, a variable defined later
            ' in the file is not yet known.
            If variables.TryGetValue(segments(0), c) = True Then
                Return c
            End If
        End If

        Return Color.Empty
    End Function

    Private Shared Sub ReadVariables(reader As XmlTextReader)
        ' Reads the text content of the variables node and treats each line as one name=value
        ' pair.
        Dim values() As String = reader.ReadString().Split(ControlChars.Lf)

        For Each line As String In values
            Dim items() As String = line.Split("="c)

            ' Lines without exactly one equals sign are skipped.
            If items.Length = 2 Then
                Dim variableName As String = items(0).Trim()

                ' The first definition of a name wins and later duplicates are ignored; a value
                ' may name an earlier variable, since it passes through ParseColour.
                If variables.ContainsKey(variableName) = False Then
                    ' Quotes, the CR left over from CRLF line endings and the spaces around the
                    ' value are removed before the value is parsed.
                    variables.Add(variableName, ParseColour(items(1).Replace("""", "").Replace(vbLf, "").Replace(vbCr, "").Trim()))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the player panel layout in skinUrl. Its top element names the source skin in its
    ''' source attribute, a file name relative to the program folder, which is loaded first for
    ''' the theme colours. Each element becomes one Element in file order, and image paths are
    ''' relative to the program folder.
    ''' </summary>
    Public Shared Sub LoadPlayerSkin(skinUrl As String)
        Dim elements As New List(Of Element)

        Using fs = New FileStream(skinUrl, FileMode.Open, FileAccess.Read, FileShare.Read, 4096, FileOptions.SequentialScan)
            Using reader As New XmlTextReader(fs)
                ' External entities and DTD references are not resolved.
                reader.XmlResolver = Nothing
                ' Moves to the root element so its source attribute can be read before the loop
                ' starts.
                reader.MoveToContent()
                ' Theme colours load before any layout element is read; a missing source attribute
                ' passes Nothing, and opening the file then fails.
                LoadXmlSkin(reader.GetAttribute("source"))
                While (reader.Read)
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "element" Then
                        ' ReadElement consumes the element's subtree and leaves the reader on its
                        ' end tag, so nested element nodes are not read as separate elements.
                        elements.Add(ReadElement(reader))
                    ElseIf reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "replacementElement" Then
                        ' The rule is parsed before the id is checked, so a malformed replaceWith
                        ' throws even for an id that is then ignored; any id other than the three
                        ' listed is ignored.
                        Dim rule As ElementLocationRule = ParseLocation(reader.GetAttribute("replaceWith"), reader.GetAttribute("offsetAdjustment"))
                        Select Case GetElementType(reader.GetAttribute("id"))
                            Case ElementType.Spectrum
                                SpectrumReplacement = rule

                            Case ElementType.TrackRating
                                TrackRatingReplacement = rule

                            Case ElementType.TrackLove
                                TrackLoveReplacement = rule
                        End Select
                    End If
                End While
            End Using
        End Using

        ControlElements = elements.ToArray()
    End Sub

    ''' <summary>
    ''' A side that is not given is relative to None. The stretch points and drawPlayButton come
    ''' from the first images entry only, and an element without images gets one empty set.
    ''' </summary>
    Private Shared Function ReadElement(reader As XmlTextReader) As Element
        Dim sides() As String = {"left", "top", "right", "bottom"}
        ' Indexed in the same left, top, right, bottom order as sides and as Element's edge
        ' properties.
        Dim rules(3) As ElementLocationRule
        Dim images As New List(Of Bitmap())
        Dim stretch(3) As Integer
        Dim drawPlayButton As Boolean = False

        For i = 0 To 3
            rules(i).RelativeTo = ElementType.None
        Next

        ' An absent or unknown id or parent attribute becomes None.
        Dim id As ElementType = GetElementType(reader.GetAttribute("id"))
        Dim parent As ElementType = GetElementType(reader.GetAttribute("parent"))

        Using subtree As XmlReader = reader.ReadSubtree()
            ' The subtree reader starts on the element node itself, whose name matches no case
            ' below.
            While subtree.Read()
                If subtree.NodeType <> XmlNodeType.Element Then Continue While

                Select Case subtree.Name
                    Case "left", "top", "right", "bottom"
                        ' A side given twice keeps its last rule.
                        rules(Array.IndexOf(sides, subtree.Name)) = ParseLocation(subtree.GetAttribute("relativeTo"), subtree.GetAttribute("offset"))

                    Case "bufferingMargin"
                        Dim margin As New Padding
                        ' Unparsable or missing sides become 0.
                        Integer.TryParse(subtree.GetAttribute("left"), margin.Left)
                        Integer.TryParse(subtree.GetAttribute("top"), margin.Top)
                        Integer.TryParse(subtree.GetAttribute("right"), margin.Right)
                        Integer.TryParse(subtree.GetAttribute("bottom"), margin.Bottom)
                        BufferingMargin = margin

                    Case "images"
                        If images.Count = 0 Then
                            ' Failed parses leave 0 for the stretch values and False for
                            ' drawPlayButton.
                            Integer.TryParse(subtree.GetAttribute("stretchY1"), stretch(0))
                            Integer.TryParse(subtree.GetAttribute("stretchY2"), stretch(1))
                            Integer.TryParse(subtree.GetAttribute("stretchX1"), stretch(2))
                            Integer.TryParse(subtree.GetAttribute("stretchX2"), stretch(3))
                            Boolean.TryParse(subtree.GetAttribute("drawPlayButton"), drawPlayButton)
                        End If
                        ' Each images node adds one set in default, highlight, disabled order,
                        ' matching the slots Element falls back on.
                        images.Add({ReadImage(subtree, "default"), ReadImage(subtree, "highlight"), ReadImage(subtree, "disabled")})
                End Select
            End While
        End Using

        If images.Count = 0 Then
            ' An element without images gets one set of three empty slots, so ImageSetCount is at
            ' least 1.
            images.Add(New Bitmap(2) {})
        End If

        ' Rules always has four entries here, so the constructor's two-rule padding is not used.
        Return New Element(id, rules, images.ToArray(), parent, drawPlayButton, stretch(0), stretch(1), stretch(2), stretch(3))
    End Function

    Private Shared Function ReadImage(reader As XmlReader, name As String) As Bitmap
        Dim url As String = reader.GetAttribute(name)
        ' An absent attribute leaves that slot empty, for Element to fill from the default image.
        If String.IsNullOrEmpty(url) Then Return Nothing
        ' Path.Combine returns a rooted url unchanged; a load failure shows a message and exits
        ' through GetBitmap.
        Return PictureManager.GetBitmap(Path.Combine(Application.StartupPath, url))
    End Function

    Private Shared Sub LoadXmlSkin(skinUrl As String)
        SourceSkinUrl = skinUrl
        ' Clearing first keeps variables from an earlier source skin out of this one.
        variables.Clear()

        ' Tracks whether the source gave a progress button colour, so the fallback can be applied
        ' after the whole file is read.
        Dim isProgressButtonSet = False

        Using fs = New FileStream(skinUrl, FileMode.Open, FileAccess.Read, FileShare.Read, 4096, FileOptions.SequentialScan)
            Using reader As New XmlTextReader(fs)
                reader.XmlResolver = Nothing
                While (reader.Read)
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "element" Then
                        ' Ids are matched as given; unlisted ids are skipped.
                        Select Case reader.GetAttribute("id")
                            Case "Player.Background"
                                CurrentTheme.Colors.Player.Background = ParseColourElement(reader)

                            Case "Player.DisplayPanel"
                                CurrentTheme.Colors.Player.DisplayPanel = ParseColourElement(reader)

                            Case "Player.Volume"
                                CurrentTheme.Colors.Player.Volume = ParseColourElement(reader)

                            Case "Player.VolumeButton"
                                CurrentTheme.Colors.Player.VolumeButton = ParseColourElement(reader)

                            Case "Player.Control.Default"
                                CurrentTheme.Colors.Player.Control.Default = ParseColourElement(reader)
                                ' The star rating default fore colour follows the control back
                                ' colour, and the lowlight is derived from the display panel back
                                ' colour as read so far, so the display panel takes effect here
                                ' only if it comes earlier in the file; explicit StarRating nodes
                                ' later in the file override both.
                                CurrentTheme.Colors.Player.StarRating.Default.ForeColour = CurrentTheme.Colors.Player.Control.Default.BackColour
                                CurrentTheme.Colors.Player.StarRating.Lowlight.ForeColour = DrawingSurface.GetLowEmphasisColor(CurrentTheme.Colors.Player.DisplayPanel.BackColour)

                            Case "Player.Control.Disabled"
                                CurrentTheme.Colors.Player.Control.Disabled = ParseColourElement(reader)

                            Case "Player.Control.Highlight"
                                CurrentTheme.Colors.Player.Control.Highlight = ParseColourElement(reader)

                            Case "Player.SettingsControl.Highlight"
                                ' Only the fore colour of this node is kept.
                                CurrentTheme.Colors.Player.SettingActive = ParseColourElement(reader).ForeColour

                            Case "Player.StarRating.Default"
                                CurrentTheme.Colors.Player.StarRating.Default = ParseColourElement(reader)

                            Case "Player.StarRating.Lowlight"
                                CurrentTheme.Colors.Player.StarRating.Lowlight = ParseColourElement(reader)

                            Case "Player.SpectrumDefault"
                                ' Spectrum colours keep only the node's back colour, taken from
                                ' bg.
                                CurrentTheme.Colors.Player.SpectrumDefault = ParseColourElement(reader).BackColour

                            Case "Player.SpectrumDead"
                                CurrentTheme.Colors.Player.SpectrumDead = ParseColourElement(reader).BackColour

                            Case "Player.SpectrumLow"
                                CurrentTheme.Colors.Player.SpectrumLow = ParseColourElement(reader).BackColour

                            Case "Player.SpectrumMedium"
                                CurrentTheme.Colors.Player.SpectrumMedium = ParseColourElement(reader).BackColour

                            Case "Player.SpectrumHigh"
                                CurrentTheme.Colors.Player.SpectrumHigh = ParseColourElement(reader).BackColour

                            Case "Player.ProgressBar"
                                CurrentTheme.Colors.Player.ProgressBar = ParseColourElement(reader)

                            Case "Player.ProgressButton"
                                isProgressButtonSet = True
                                CurrentTheme.Colors.Player.ProgressButton = ParseColourElement(reader)
                        End Select
                    ElseIf reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "variables" Then
                        ReadVariables(reader)
                    End If
                End While
            End Using
        End Using

        If isProgressButtonSet = False Then
            ' Uses the control default colours as they stand at the end of the file.
            CurrentTheme.Colors.Player.ProgressButton = CurrentTheme.Colors.Player.Control.Default
        End If
    End Sub

End Class
