' Hosts a preview of the player panel and compiles skin XML into a binary .xmlc file. The
' constructor fills MediaPlayManager and CurrentTheme with fixed demonstration values, then
' initialises playerPanel from skin.xml and sizes the window around it. The check boxes and
' buttons either flip shared settings or set panel states, then have the panel refresh, so the
' skin can be viewed in each state. compileButton_Click reads two XML sources in turn, first the
' file named by Skin.SourceSkinUrl and then skin.xml, and writes one tagged record per element
' through a single BinaryWriter while logging ids to a text file. Colour attributes go through
' ParseColour, which resolves names from the shared variables dictionary that ReadVariables fills
' as variables blocks are met, so a variable can only be used after its block has been read.
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Colour variables with case-insensitive keys, shared by ParseColour and ReadVariables. The
    ''' dictionary is cleared at the start of each compile, so definitions from an earlier run do
    ''' not carry over.
    ''' </summary>
    Private Shared variables As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Becomes True only at the end of the constructor, after the player panel and the image
    ''' gallery have both been initialised.
    ''' </summary>
    Private initialised As Boolean = False
    ''' <summary>
    ''' Output path offered as the dialog's starting file name. It is replaced by the chosen file
    ''' after each accepted save, so repeated compiles default to the last target.
    ''' </summary>
    Private saveToPath As String = Application.StartupPath & "\skin.xmlc"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MinimizeBox = False
        ' The window has a fixed height: maximise is turned off here, and the height is locked at
        ' the end of the constructor.
        Me.MaximizeBox = False

        ' Passed to playerPanel.Initialise and then added to a 106-pixel base to set the client
        ' height. It starts at 0, so the window is 106 pixels high if Initialise leaves it
        ' unchanged.
        Dim playerPanelHeight As Integer
        ' Loads four bitmaps from the embedded SkinCreator.Images resource into ImageGallery
        ' before ImageGallery.Initialise runs further down.
        Dim resMgr As New Resources.ResourceManager("SkinCreator.Images", System.Reflection.Assembly.GetExecutingAssembly)
        ImageGallery.InfoSymbol8x9 = DirectCast(resMgr.GetObject("InfoSymbol8x9"), Bitmap)
        ImageGallery.LastFmLove = DirectCast(resMgr.GetObject("LastFmLove"), Bitmap)
        ImageGallery.LastFmNotLove = DirectCast(resMgr.GetObject("LastFmNotLove"), Bitmap)
        ImageGallery.LastFmLoveBright = DirectCast(resMgr.GetObject("LastFmLoveBright"), Bitmap)

        ' Sets up playback state so the panel has something to draw without real media: half
        ' volume, a 190000 ms (3 min 10 s) track, position 0 and stopped. The current media's
        ' adjusted duration is given the same value so that both durations agree.
        MediaPlayManager.Volume = 0.5
        MediaPlayManager.Duration = 190000
        MediaPlayManager.CurrentMedia.DurationAdjusted.MilliSeconds = MediaPlayManager.Duration
        MediaPlayManager.Position = 0
        MediaPlayManager.PlayState = Media.PlayState.Stopped

        ' Default theme colours for the preview. They are all assigned before the panel is
        ' initialised below.
        CurrentTheme.Colors.Player.Background.ForeColour = Color.FromArgb(60, 60, 60)
        CurrentTheme.Colors.Player.DisplayPanel.ForeColour = Color.White
        CurrentTheme.Colors.Player.DisplayPanel.ForeColour2 = Color.FromArgb(240, 240, 240)
        CurrentTheme.Colors.Player.DisplayPanel.BackColour = Color.FromArgb(42, 42, 42)
        CurrentTheme.Colors.Player.DisplayPanel.BackColour2 = Color.FromArgb(32, 32, 32)
        CurrentTheme.Colors.Player.DisplayPanel.BackColourBlendStyle = ColorBlendStyle.Vertical

        CurrentTheme.Colors.Player.Control.Default.BorderColour = Color.FromArgb(115, 115, 115)
        CurrentTheme.Colors.Player.Control.Default.ForeColour = Color.FromArgb(70, 70, 70)
        CurrentTheme.Colors.Player.Control.Default.BackColour = Color.White
        CurrentTheme.Colors.Player.Control.Default.BackColour2 = SystemColors.Control

        CurrentTheme.Colors.Player.Control.Disabled.ForeColour = Color.FromArgb(130, 130, 130)
        CurrentTheme.Colors.Player.Control.Disabled.BackColour = Color.White
        CurrentTheme.Colors.Player.Control.Disabled.BackColour2 = Color.FromArgb(241, 241, 236)

        CurrentTheme.Colors.Player.Control.Highlight.ForeColour = Color.FromArgb(95, 95, 95)
        CurrentTheme.Colors.Player.Control.Highlight.BackColour = Color.White
        CurrentTheme.Colors.Player.Control.Highlight.BackColour2 = Color.FromArgb(241, 241, 236)

        CurrentTheme.Colors.Player.SettingActive = Color.Empty

        CurrentTheme.Colors.Player.Volume.ForeColour = Color.FromArgb(70, 70, 70)
        CurrentTheme.Colors.Player.Volume.BorderColour = Color.FromArgb(70, 70, 70)
        ' The volume button and the progress button reuse the default control colour set rather
        ' than having colours of their own.
        CurrentTheme.Colors.Player.VolumeButton = CurrentTheme.Colors.Player.Control.Default

        CurrentTheme.Colors.Player.StarRating.Default.ForeColour = Color.White
        ' Derived from the display panel's back colour, so that colour has to be assigned first,
        ' as it is above.
        CurrentTheme.Colors.Player.StarRating.Lowlight.ForeColour = DrawingSurface.GetLowEmphasisColor(CurrentTheme.Colors.Player.DisplayPanel.BackColour)

        CurrentTheme.Colors.Player.ProgressBar.BorderColour = Color.FromArgb(127, 157, 185)
        CurrentTheme.Colors.Player.ProgressBar.BackColour = Color.White
        CurrentTheme.Colors.Player.ProgressButton = CurrentTheme.Colors.Player.Control.Default

        ' Spectrum colours: the default bar colour, the colour for dead bars, and the high, medium
        ' and low level colours.
        CurrentTheme.Colors.Player.SpectrumDefault = Color.FromArgb(60, 60, 60)
        CurrentTheme.Colors.Player.SpectrumDead = Color.FromArgb(170, 170, 170)
        CurrentTheme.Colors.Player.SpectrumHigh = Color.FromArgb(255, 20, 7)
        CurrentTheme.Colors.Player.SpectrumMedium = Color.FromArgb(247, 229, 82)
        CurrentTheme.Colors.Player.SpectrumLow = Color.FromArgb(80, 219, 62)

        playerPanelHeight = 0
        ' Builds the panel layout from skin.xml in the application folder, using an absolute path
        ' here.
        Me.playerPanel.Initialise(Application.StartupPath & "\skin.xml", playerPanelHeight)
        ImageGallery.Initialise()
        Me.initialised = True

        ' The client height is 106 pixels for the controls plus the panel height. For example, a
        ' panel height of 60 gives 166.
        Me.ClientSize = New Size(Me.ClientSize.Width, 106 + playerPanelHeight)
        ' The minimum and maximum sizes both equal the resulting outer height, so the user can
        ' only resize the window horizontally.
        Me.MinimumSize = New Size(0, Me.Size.Height)
        Me.MaximumSize = New Size(Integer.MaxValue, Me.Size.Height)

    End Sub

    ''' <summary>
    ''' A CheckBox toggles Checked before Click fires. Checked therefore shows the button in its
    ''' Default state, and unchecked shows it Disabled.
    ''' </summary>
    Private Sub prevEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles prevEnabled.Click
        Me.playerPanel.SetState(ElementType.PrevTrackButton, If(Me.prevEnabled.Checked, ElementState.Default, ElementState.Disabled))
    End Sub

    Private Sub nextEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nextEnabled.Click
        Me.playerPanel.SetState(ElementType.NextTrackButton, If(Me.nextEnabled.Checked, ElementState.Default, ElementState.Disabled))
    End Sub

    ''' <summary>
    ''' Flips the shared capture flag itself instead of reading spectrumOn.Checked. The panel then
    ''' reloads its configuration to show or hide the spectrum.
    ''' </summary>
    Private Sub spectrumOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles spectrumOn.Click
        MediaPlayManager.CaptureFftData = Not MediaPlayManager.CaptureFftData
        Me.playerPanel.RefreshConfiguration()
    End Sub

    Private Sub loveOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loveOn.Click
        ' Flips the shared love-rating option, and RefreshConfiguration lets the panel pick up the
        ' change.
        UserConfiguration.NowPlayingOptions.PlayerShowLoveRating = Not UserConfiguration.NowPlayingOptions.PlayerShowLoveRating
        Me.playerPanel.RefreshConfiguration()
    End Sub

    Private Sub ratingOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ratingOn.Click
        ' Flips the shared star-rating option, then refreshes the panel in the same way as the
        ' love toggle.
        UserConfiguration.NowPlayingOptions.PlayerShowRating = Not UserConfiguration.NowPlayingOptions.PlayerShowRating
        Me.playerPanel.RefreshConfiguration()
    End Sub

    Private Sub progressButtonOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles progressButtonOn.Click
        ' Unlike the toggles above, this copies the check box state onto a panel property and only
        ' repaints, without reloading the configuration.
        Me.playerPanel.ProgressBarEnabled = Me.progressButtonOn.Checked
        Me.playerPanel.Invalidate()
    End Sub

    Private Sub bufferOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bufferOn.Click
        If Me.bufferOn.Checked Then
            ' Calls the panel's buffering handlers directly to preview how buffering looks.
            ' Nothing is passed as the start handler's argument.
            Me.playerPanel.MediaPlayManager_BufferingStart(Nothing)
        Else
            Me.playerPanel.MediaPlayManager_BufferingEnd()
        End If
    End Sub

    Private Sub stretchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stretchButton.Click
        ' Turns on the enlarged progress bar and rebuilds the panel. The height is reset to 0
        ' before Initialise, which is passed 6.
        UserConfiguration.LayoutOptions.PlayerEnlargeProgressBar = True

        Me.playerPanel.Height = 0

        ' The path is relative here, so it resolves against the current directory rather than the
        ' startup folder the constructor uses.
        Me.playerPanel.Initialise("skin.xml", 6)
        Me.playerPanel.Invalidate()
    End Sub

    Private Sub reloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles reloadButton.Click
        ' Undoes the stretch: re-enables stretchButton, clears the enlarge option and rebuilds the
        ' panel in the same way, passing 0.
        Me.stretchButton.Enabled = True
        UserConfiguration.LayoutOptions.PlayerEnlargeProgressBar = False

        Me.playerPanel.Height = 0

        Me.playerPanel.Initialise("skin.xml", 0)
        Me.playerPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' The output layout is an Int32 1, then the records from the special elements file, then the
    ''' records from skin.xml, then a closing 0 byte. Each element record starts with a strategy
    ''' byte and ends with an ElementPartType.None byte. In between are parts, each led by a type
    ''' byte. A skin.log file next to the program records each id as it is written.
    ''' </summary>
    Private Sub compileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles compileButton.Click
        Using dialog As New SaveFileDialog()
            dialog.DefaultExt = ".xmlc"
            dialog.Title = "Save Skin to..."
            ' The overwrite prompt is off and the stream below uses FileMode.Create, so an
            ' existing file is truncated without asking.
            dialog.OverwritePrompt = False
            dialog.CheckPathExists = True
            dialog.FileName = Me.saveToPath
            dialog.Filter = "Compiled Skin (*.xmlc)|*.xmlc"

            ' Cancelling leaves saveToPath unchanged and writes nothing at all.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            Else
                Me.saveToPath = dialog.FileName
            End If
        End Using

        ' Maps each id hash to the id that produced it, for this compile only, so that two ids
        ' sharing a hash can be detected.
        Dim stringTable As New Dictionary(Of Integer, String)
        ' Variables are rebuilt from the sources on every compile.
        variables.Clear()
        ' FileShare.None keeps the output locked while it is written. The 65535-byte buffer
        ' batches the many small writes.
        Using file As New FileStream(Me.saveToPath, FileMode.Create, FileAccess.Write, FileShare.None, UShort.MaxValue)
            Using writer As New BinaryWriter(file)
                ' The log is overwritten rather than appended to on each compile.
                Using log As New System.IO.StreamWriter(Application.StartupPath & "\skin.log", False)


                    ' The first value in the file is the Int32 1, which BinaryWriter writes as
                    ' four little-endian bytes.
                    writer.Write(1)

                    ' First pass: the special elements file, whose name comes from
                    ' Skin.SourceSkinUrl, opened read-only for sequential scanning.
                    Using specialElements As New FileStream(Application.StartupPath & "\" & Skin.SourceSkinUrl, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 4096, IO.FileOptions.SequentialScan)
                        Using reader As New System.Xml.XmlTextReader(specialElements)
                            ' With no resolver, external resources that the document refers to are
                            ' not fetched.
                            reader.XmlResolver = Nothing
                            While reader.Read
                                ' Only three kinds of start tag produce output: element,
                                ' variables, and root with attributes. Every other node is
                                ' skipped.
                                If reader.NodeType = Xml.XmlNodeType.Element AndAlso reader.Name = "element" Then
                                    writer.Write(CByte(ElementReplacementStrategy.SpecialElement))
                                    Dim elementId As String = reader.GetAttribute("id")
                                    ' The id is stored as its ordinal string hash, not as text.
                                    ' Two ids with the same hash therefore could not be told apart
                                    ' in the output.
                                    Dim elementIdHash As Integer = StringComparer.Ordinal.GetHashCode(elementId)
                                    Dim elementHashResult As String = Nothing
                                    ' If a known hash belongs to a different id, the debugger
                                    ' break flags the collision. The same id seen twice is
                                    ' accepted without comment.
                                    If stringTable.TryGetValue(elementIdHash, elementHashResult) Then
                                        If elementHashResult <> elementId Then
                                            Debugger.Break()
                                        End If
                                    Else
                                        stringTable.Add(elementIdHash, elementId)
                                    End If
                                    ' The log line started here is finished by WriteLine after the
                                    ' terminator byte.
                                    log.Write("id=" & elementId & ",hash=" & elementIdHash)
                                    writer.Write(elementIdHash)


                                    ' Ids in this list carry image data. Every other id carries
                                    ' colours and settings instead.
                                    Select Case elementId
                                        Case "SplashScreen" _
                                            , "WaitIndicator" _
                                            , "WaitIndicatorArtwork" _
                                            , "InProgressIndicator" _
                                            , "CheckTick" _
                                            , "CheckTickDisabled" _
                                            , "CheckUnknown" _
                                            , "NoArtwork" _
                                            , "AzJump" _
                                            , "LastFmLove" _
                                            , "LastFmLoveSelected" _
                                            , "PlayerLastFmLove" _
                                            , "PlayerLastFmNotLove" _
                                            , "PlayerLastFmLoveBright" _
                                            , "MiniPlayerNowPlaying" _
                                            , "MiniPlayerNowPlayingBright" _
                                            , "MiniPlayerLastFmLove" _
                                            , "MiniPlayerLastFmLoveBright" _
                                            , "MiniPlayerLastFmNotLove" _
                                            , "MusicLibrary" _
                                            , "MusicLibraryInTab" _
                                            , "EditSave" _
                                            , "Download" _
                                            , "DownloadComplete" _
                                            , "FormBorderTopLeft" _
                                            , "FormBorderTop" _
                                            , "FormBorderTopRight" _
                                            , "FormBorderLeft" _
                                            , "FormBorderRight" _
                                            , "FormBorderBottomLeft" _
                                            , "FormBorderBottom" _
                                            , "FormBorderBottomRight" _
                                            , "FormHelpButton" _
                                            , "FormMinimiseButton" _
                                            , "FormMaximiseButton" _
                                            , "FormRestoreButton" _
                                            , "FormCloseButton" _
                                            , "FormHelpHighlightButton" _
                                            , "FormMinimiseHighlightButton" _
                                            , "FormMaximiseHighlightButton" _
                                            , "FormRestoreHighlightButton" _
                                            , "FormCloseHighlightButton"

                                            ' Bitmap part: a type byte, an Int32 byte count, then
                                            ' the bytes decoded from the element's Base64 text.
                                            writer.Write(CByte(ElementPartType.bitmap))
                                            ' ReadString consumes the element's text. Text that is
                                            ' not valid Base64 throws FormatException, which ends
                                            ' the compile with the file only partly written.
                                            Dim base64Data As Byte() = Convert.FromBase64String(reader.ReadString)
                                            log.Write(",bitmap len=" & base64Data.Length)
                                            writer.Write(base64Data.Length)
                                            writer.Write(base64Data)

                                        Case Else
                                            Dim attrValue As String

                                            ' Each of bg, bg2, fg, fg2 and bdr that is present and
                                            ' non-empty becomes a part: a type byte plus the
                                            ' colour's Int32 ARGB. Absent attributes write
                                            ' nothing, so the number of parts varies. For example,
                                            ' bg="42,42,42" writes 0xFF2A2A2A, and a value
                                            ' ParseColour cannot resolve writes Color.Empty's
                                            ' ARGB, 0.
                                            attrValue = reader.GetAttribute("bg")
                                            If Not String.IsNullOrEmpty(attrValue) Then
                                                writer.Write(CByte(ElementPartType.backgroundcolor))
                                                writer.Write(ParseColour(attrValue).ToArgb)
                                            End If

                                            attrValue = reader.GetAttribute("bg2")
                                            If Not String.IsNullOrEmpty(attrValue) Then
                                                writer.Write(CByte(ElementPartType.backgroundcolor2))
                                                writer.Write(ParseColour(attrValue).ToArgb)
                                            End If

                                            attrValue = reader.GetAttribute("fg")
                                            If Not String.IsNullOrEmpty(attrValue) Then
                                                writer.Write(CByte(ElementPartType.foregroundcolor))
                                                writer.Write(ParseColour(attrValue).ToArgb)
                                            End If

                                            attrValue = reader.GetAttribute("fg2")
                                            If Not String.IsNullOrEmpty(attrValue) Then
                                                writer.Write(CByte(ElementPartType.foregroundcolor2))
                                                writer.Write(ParseColour(attrValue).ToArgb)
                                            End If

                                            attrValue = reader.GetAttribute("bdr")
                                            If Not String.IsNullOrEmpty(attrValue) Then
                                                writer.Write(CByte(ElementPartType.bordercolor))
                                                writer.Write(ParseColour(attrValue).ToArgb)
                                            End If

                                            ' The element's text becomes the settings part.
                                            ' BinaryWriter writes it as a length-prefixed string
                                            ' with every space, CR and LF removed, so "a = 1"
                                            ' becomes "a=1". An element with no text writes no
                                            ' settings part.
                                            attrValue = reader.ReadString
                                            If Not String.IsNullOrEmpty(attrValue) Then
                                                writer.Write(CByte(ElementPartType.settings))
                                                writer.Write(attrValue.Replace(" ", "").Replace(vbCr, "").Replace(vbLf, ""))
                                            End If

                                    End Select

                                    ' This terminator ends the element's part list, whichever
                                    ' branch above was taken.
                                    writer.Write(CByte(ElementPartType.None))
                                    log.WriteLine()
                                ElseIf reader.NodeType = Xml.XmlNodeType.Element AndAlso reader.Name = "variables" Then
                                    ' Definitions are added when this element is reached, so
                                    ' colour names only resolve for elements that come after it.
                                    ReadVariables(reader)
                                ElseIf reader.NodeType = Xml.XmlNodeType.Element AndAlso reader.Name = "root" AndAlso reader.AttributeCount > 0 Then
                                    ' A root start tag with any attributes writes two bytes, 2 and
                                    ' then 0, into the record stream.
                                    writer.Write(CByte(2))
                                    writer.Write(CByte(0))
                                End If
                            End While
                            reader.Close()
                        End Using
                    End Using
                    ' Marks in the log where the second pass begins.
                    log.WriteLine("player panel")

                    ' Second pass: skin.xml from the startup folder, with each element turned into
                    ' a PlayerPanel record.
                    Using mainSkin As New FileStream(Application.StartupPath & "\skin.xml", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 4096, IO.FileOptions.SequentialScan)
                        Using reader As New System.Xml.XmlTextReader(mainSkin)
                            reader.XmlResolver = Nothing
                            While reader.Read
                                If reader.NodeType = Xml.XmlNodeType.Element AndAlso reader.Name = "element" Then
                                    Dim sourceElementName As String = reader.GetAttribute("id")
                                    ' The element type is converted with CByte when written, which
                                    ' throws OverflowException for values outside 0 to 255.
                                    log.WriteLine("id=" & sourceElementName & ",enum=" & CInt(Skin.GetElementType(sourceElementName)))
                                    writer.Write(CByte(ElementReplacementStrategy.PlayerPanel))
                                    writer.Write(CByte(Skin.GetElementType(sourceElementName)))
                                    ' The parent's type is written as a signed byte, so it has to
                                    ' lie between -128 and 127 or CSByte throws.
                                    writer.Write(CSByte(Skin.GetElementType(reader.GetAttribute("parent"))))
                                    ' Only the first images entry of an element writes the stretch
                                    ' points and the drawPlayButton flag. Later images entries
                                    ' write only their three images.
                                    Dim foundImages As Boolean = True
                                    ' ReadSubtree limits reading to this element and its
                                    ' descendants. Disposing it leaves the outer reader on the
                                    ' element's end, so the outer loop continues with the next
                                    ' node.
                                    Using subtree As System.Xml.XmlReader = reader.ReadSubtree()
                                        While subtree.Read()
                                            ' Nodes are matched by Name alone, and names not
                                            ' listed here write nothing.
                                            Select Case subtree.Name
                                                Case "left", "top", "right", "bottom"
                                                    ' Anchor part: type byte 1, the side byte, then the
                                                    ' rule's RelativeTo byte, its Anchor byte and its
                                                    ' Offset.
                                                    writer.Write(CByte(1))
                                                    Select Case subtree.Name
                                                        Case "left"
                                                            writer.Write(CByte(ElementAnchor.Left))
                                                        Case "top"
                                                            writer.Write(CByte(ElementAnchor.Top))
                                                        Case "right"
                                                            writer.Write(CByte(ElementAnchor.Right))
                                                        Case "bottom"
                                                            writer.Write(CByte(ElementAnchor.Bottom))
                                                    End Select
                                                    ' Skin.ParseLocation combines the relativeTo and
                                                    ' offset attributes into a single rule.
                                                    Dim location As ElementLocationRule = Skin.ParseLocation(subtree.GetAttribute("relativeTo"), subtree.GetAttribute("offset"))
                                                    writer.Write(CByte(location.RelativeTo))
                                                    writer.Write(CByte(location.Anchor))
                                                    writer.Write(location.Offset)

                                                Case "bufferingMargin"
                                                    ' Margin part: type byte 2 and four Int32 values in
                                                    ' top, bottom, left, right order. A missing or
                                                    ' non-numeric attribute leaves 0, because TryParse
                                                    ' sets its output to 0 when it fails.
                                                    writer.Write(CByte(2))
                                                    Dim margin As New Padding
                                                    Int32.TryParse(subtree.GetAttribute("top"), margin.Top)
                                                    Int32.TryParse(subtree.GetAttribute("bottom"), margin.Bottom)
                                                    Int32.TryParse(subtree.GetAttribute("left"), margin.Left)
                                                    Int32.TryParse(subtree.GetAttribute("right"), margin.Right)
                                                    writer.Write(margin.Top)
                                                    writer.Write(margin.Bottom)
                                                    writer.Write(margin.Left)
                                                    writer.Write(margin.Right)

                                                Case "images"
                                                    ' Images part: type byte 3, then the optional
                                                    ' stretch block, then three length-prefixed images.
                                                    writer.Write(CByte(3))
                                                    If foundImages Then
                                                        foundImages = False
                                                        Dim stretchPointY1 As Integer
                                                        ' Each stretch coordinate defaults to 0 when it is
                                                        ' absent or not an integer. They are written in Y1,
                                                        ' Y2, X1, X2 order.
                                                        If Integer.TryParse(subtree.GetAttribute("stretchY1"), stretchPointY1) = False Then
                                                            stretchPointY1 = 0
                                                        End If
                                                        writer.Write(stretchPointY1)
                                                        Dim stretchPointY2 As Integer
                                                        If Integer.TryParse(subtree.GetAttribute("stretchY2"), stretchPointY2) = False Then
                                                            stretchPointY2 = 0
                                                        End If
                                                        writer.Write(stretchPointY2)
                                                        Dim stretchPointX1 As Integer
                                                        If Integer.TryParse(subtree.GetAttribute("stretchX1"), stretchPointX1) = False Then
                                                            stretchPointX1 = 0
                                                        End If
                                                        writer.Write(stretchPointX1)
                                                        Dim stretchPointX2 As Integer
                                                        If Integer.TryParse(subtree.GetAttribute("stretchX2"), stretchPointX2) = False Then
                                                            stretchPointX2 = 0
                                                        End If
                                                        writer.Write(stretchPointX2)

                                                        Dim drawPlayButton As Boolean = False
                                                        ' drawPlayButton stays False unless the attribute
                                                        ' parses as a Boolean, such as "true". It is written
                                                        ' as one byte.
                                                        Boolean.TryParse(subtree.GetAttribute("drawPlayButton"), drawPlayButton)

                                                        writer.Write(drawPlayButton)
                                                    End If


                                                    ' The default image path is always built from the
                                                    ' startup folder, even when the attribute is
                                                    ' missing. Highlight and disabled pass Nothing to
                                                    ' PictureManager.GetData when their attribute is
                                                    ' absent or empty.
                                                    Dim defaultImage() As Byte = PictureManager.GetData(Application.StartupPath & "\" & subtree.GetAttribute("default"))
                                                    ' Each image is an Int32 length followed by that
                                                    ' many bytes. A length of 0 is written with no bytes
                                                    ' after it.
                                                    writer.Write(defaultImage.Length)
                                                    If defaultImage.Length > 0 Then
                                                        writer.Write(defaultImage)
                                                    End If
                                                    Dim highlightedImage() As Byte = PictureManager.GetData(If(String.IsNullOrEmpty(subtree.GetAttribute("highlight")), Nothing, Application.StartupPath & "\" & subtree.GetAttribute("highlight")))
                                                    writer.Write(highlightedImage.Length)
                                                    If highlightedImage.Length > 0 Then
                                                        writer.Write(highlightedImage)
                                                    End If
                                                    Dim disabledImage() As Byte = PictureManager.GetData(If(String.IsNullOrEmpty(subtree.GetAttribute("disabled")), Nothing, Application.StartupPath & "\" & subtree.GetAttribute("disabled")))
                                                    writer.Write(disabledImage.Length)
                                                    If disabledImage.Length > 0 Then
                                                        writer.Write(disabledImage)
                                                    End If
                                            End Select
                                        End While
                                    End Using
                                    ' Closes the PlayerPanel record after all of its subtree
                                    ' parts.
                                    writer.Write(CByte(ElementPartType.None))
                                ElseIf reader.NodeType = Xml.XmlNodeType.Element AndAlso reader.Name = "variables" Then
                                    ' As in the first pass, variables defined here only apply to
                                    ' elements read afterwards.
                                    ReadVariables(reader)

                                ElseIf reader.NodeType = Xml.XmlNodeType.Element AndAlso reader.Name = "replacementElement" Then
                                    ' A replacementElement becomes a record for the player panel
                                    ' itself, with parent 0 and one part of type 4. That part
                                    ' holds the type of the element named by id, then the rule
                                    ' built from replaceWith and offsetAdjustment, in the same
                                    ' RelativeTo, Anchor, Offset layout as an anchor part.
                                    writer.Write(CByte(ElementReplacementStrategy.PlayerPanel))
                                    writer.Write(CByte(ElementType.PlayerPanel))
                                    writer.Write(CSByte(0))
                                    writer.Write(CByte(4))
                                    writer.Write(CByte(Skin.GetElementType(reader.GetAttribute("id"))))
                                    Dim rule As ElementLocationRule = Skin.ParseLocation(reader.GetAttribute("replaceWith"), reader.GetAttribute("offsetAdjustment"))
                                    writer.Write(CByte(rule.RelativeTo))
                                    writer.Write(CByte(rule.Anchor))
                                    writer.Write(rule.Offset)
                                    writer.Write(CByte(ElementPartType.None))
                                End If
                            End While
                            reader.Close()
                            ' The log is closed here, and the enclosing Using disposes it again at
                            ' the end, which StreamWriter allows.
                            log.Close()
                        End Using
                    End Using

                    ' A final 0 byte ends the record stream after both passes.
                    writer.Write(CByte(0))
                    writer.Close()
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A string of three comma-separated numbers gives red, green and blue with full alpha. Four
    ''' numbers give alpha, red, green and blue. A single token is looked up as a variable name. For
    ''' example, "200,40,40" is opaque, and "128,0,0,255" is half-transparent blue.
    ''' </summary>
    Private Shared Function ParseColour(ByVal value As String) As Color
        Dim colourElements() As String = value.Split(","c)
        If colourElements.Length = 3 Then
            ' CInt throws on non-numeric parts, and Color.FromArgb throws on values outside 0 to
            ' 255, so a malformed numeric colour ends the compile.
            Return Color.FromArgb(CInt(colourElements(0)), CInt(colourElements(1)), CInt(colourElements(2)))
        ElseIf colourElements.Length = 4 Then
            Return Color.FromArgb(CInt(colourElements(0)), CInt(colourElements(1)), CInt(colourElements(2)), CInt(colourElements(3)))
        ElseIf colourElements.Length = 1 Then
            Dim result As Color
            ' An unknown name falls through to Color.Empty, as do strings with two parts or five
            ' or more.
            If variables.TryGetValue(colourElements(0), result) Then
                Return result
            End If
        End If
        Return Color.Empty
    End Function
    ''' <summary>
    ''' The text is split into lines on LF, and each line is read as name=value. Quotes, CR and the
    ''' spaces around the value are removed from it, so accent = "200,40,40" defines accent. Lines
    ''' without exactly one '=' are skipped. The first definition of a name wins, and a value may
    ''' name a variable defined earlier.
    ''' </summary>
    Private Shared Sub ReadVariables(ByVal reader As System.Xml.XmlTextReader)
        ' ReadString returns the element's text content and moves the reader past it.
        Dim vars() As String = reader.ReadString.Split(ControlChars.Lf)
        For f As Integer = 0 To vars.Length - 1
            Dim definition() As String = vars(f).Split("="c)
            If definition.Length = 2 Then
                Dim varName As String = definition(0).Trim
                If Not variables.ContainsKey(varName) Then
                    ' The value goes through ParseColour. A name that refers to an undefined
                    ' variable is therefore stored as Color.Empty, while a comma list with a
                    ' non-numeric part throws.
                    variables.Add(varName, ParseColour(definition(1).Replace("""", "").Replace(vbLf, "").Replace(vbCr, "").Trim()))
                End If
            End If
        Next f
    End Sub
End Class
