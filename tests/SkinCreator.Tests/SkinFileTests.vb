Imports System.IO

''' <summary>
''' Loading skin.xml and its source skin, and Save compiling them.
''' </summary>
Public Class SkinFileTests
    Inherits SkinTestBase

    <Fact>
    Public Sub StartLoadsTheSampleSkinAndItsSourceSkin()
        UseSampleSkin()
        OpenForm()

        Assert.Equal("sourceskin.xml", Skin.SourceSkinUrl)
        ' The sample skin has 21 elements in file order, starting with the two panels and the
        ' progress bar.
        Assert.Equal(21, Skin.ControlElements.Length)
        Assert.Equal({ElementType.Panel, ElementType.PanelMinusProgressBar, ElementType.ProgressBar}, Skin.ControlElements.Take(3).Select(Function(e) e.Id).ToArray())
        Dim previous As Element = Find(ElementType.PrevTrackButton)
        Assert.Equal(ElementType.PanelMinusProgressBar, previous.Parent)
        ' The resolved top of 7 is stored on the rule itself as AbsoluteLocation.
        Assert.Equal(New ElementLocationRule(ElementAnchor.VerticalCenter, 0, ElementType.PanelMinusProgressBar) With {.AbsoluteLocation = 7}, previous.LayoutRules(1))
        ' There is no bottom rule, so layout derives the bottom from the top and the default size.
        Assert.Equal(ElementType.None, previous.LayoutRules(2).RelativeTo)
        Assert.True(previous.DrawButtonIcon)
        Assert.Equal(Color.FromArgb(40, 40, 44).ToArgb(), previous.Images(ElementState.Disabled).GetPixel(0, 0).ToArgb())
        Assert.Equal({8, 56}, {Find(ElementType.Panel).StretchX1, Find(ElementType.Panel).StretchX2})
        ' These replacements form the chain that the hidden-element test follows: TrackRating
        ' falls back to Spectrum, and Spectrum to TrackInfoPanel.
        Assert.Equal(New ElementLocationRule(ElementAnchor.Right, 4, ElementType.TrackInfoPanel), Skin.SpectrumReplacement)
        Assert.Equal(New ElementLocationRule(ElementAnchor.Left, -4, ElementType.Spectrum), Skin.TrackRatingReplacement)
        Assert.Equal(New ElementLocationRule(ElementAnchor.Left, 0, ElementType.TrackRating), Skin.TrackLoveReplacement)
        Assert.Equal(New Padding(2), Skin.BufferingMargin)
        ' Colours come from the source skin that skin.xml names.
        Assert.Equal(Color.FromArgb(20, 24, 40), CurrentTheme.Colors.Player.DisplayPanel.BackColour)
        Assert.Equal(Color.FromArgb(200, 90, 40), CurrentTheme.Colors.Player.Control.Default.BackColour)
    End Sub

    ''' <summary>
    ''' Answers the save dialog once it is open, as a user pressing Enter or Escape.
    ''' </summary>
    Private Shared Sub AnswerSaveDialog(accept As Boolean)
        ' The save dialog is modal, so PerformClick does not return until it closes. A timer keeps
        ' ticking in the dialog's message loop and answers it from there.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Any open form other than the main one is taken to be the
                                   ' dialog.
                                   Dim dialog As Form = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) TypeOf f IsNot Form1)
                                   If dialog IsNot Nothing Then
                                       ' The timer is disposed before answering, so the dialog is
                                       ' answered only once.
                                       timer.Dispose()
                                       If accept Then dialog.AcceptButton.PerformClick() Else dialog.CancelButton.PerformClick()
                                   End If
                               End Sub
        timer.Start()
    End Sub

    Private Sub UseOwnSkin()
        WriteImage("testimages/panel.png", 4, 10, Color.Gray)
        ' A source skin with one colour element and one data element, plus a skin.xml that gives a
        ' Spectrum replacement offset of -5 from the Panel's right.
        WriteFile("own.xml", "<root name='own'><element id='Player.Background' bg='1,2,3'/><element id='NoArtwork'>AQID</element></root>")
        WriteFile("skin.xml",
            "<skin source='own.xml'><element id='Panel'><images default='testimages/panel.png'/></element>" &
            "<replacementElement id='Spectrum' replaceWith='Panel.Right' offsetAdjustment='-5'/></skin>")
    End Sub

    <Fact>
    Public Sub SaveCompilesBothFilesIntoOneBinary()
        UseOwnSkin()
        Dim form As Form1 = OpenForm()
        Dim output As String = Written("skin.xmlc")
        Written("skin.log")

        AnswerSaveDialog(True)
        ' Returns only after the timer has accepted the dialog.
        form.compileButton.PerformClick()

        ' The expected file as BinaryWriter writes it: each Int32 is four little-endian bytes, and
        ' a Byte array is written raw without a length.
        Dim expected As New MemoryStream
        Using writer As New BinaryWriter(expected)
            writer.Write(1)
            writer.Write({2, 0}.Select(Function(b) CByte(b)).ToArray())
            writer.Write(CByte(1))
            ' Element ids appear as their ordinal string hash, not as text.
            writer.Write(StringComparer.Ordinal.GetHashCode("Player.Background"))
            writer.Write(CByte(2))
            ' The colour is stored as its ARGB Int32.
            writer.Write(Color.FromArgb(1, 2, 3).ToArgb())
            writer.Write(CByte(0))
            writer.Write(CByte(1))
            writer.Write(StringComparer.Ordinal.GetHashCode("NoArtwork"))
            writer.Write(CByte(1))
            writer.Write(3)
            writer.Write(New Byte() {1, 2, 3, 0})
            writer.Write(New Byte() {3, 0, 255, 3})
            writer.Write(New Byte(16) {})
            ' The panel image is embedded as the PNG file's own bytes, prefixed with their length.
            Dim panelImage As Byte() = File.ReadAllBytes(Path.Combine(Folder, "testimages/panel.png"))
            writer.Write(panelImage.Length)
            writer.Write(panelImage)
            writer.Write(0)
            writer.Write(0)
            writer.Write(New Byte() {0, 3, 21, 0, 4, 9, 0, 2})
            ' The Spectrum replacement's offsetAdjustment.
            writer.Write(-5)
            writer.Write(New Byte() {0, 0})
        End Using
        Assert.Equal(expected.ToArray(), File.ReadAllBytes(output))
    End Sub

    <Fact>
    Public Sub CancellingSaveWritesNothing()
        UseOwnSkin()
        Dim form As Form1 = OpenForm()

        AnswerSaveDialog(False)
        ' Returns only after the timer has cancelled the dialog.
        form.compileButton.PerformClick()

        ' Cancelling writes neither the compiled file nor the log.
        Assert.False(File.Exists(Written("skin.xmlc")))
        Assert.False(File.Exists(Written("skin.log")))
    End Sub

    <Fact>
    Public Sub ColoursParseAsRgbArgbOrTheFirstDefinitionOfAVariable()
        WriteImage("testimages/panel.png", 4, 10, Color.Gray)
        WriteFile("skin.xml", "<skin source='colours.xml'><element id='Panel'><images default='testimages/panel.png'/></element></skin>")
        ' Variable lines have the form name=value. The first definition of loaderTone wins, quotes
        ' around the value are dropped, and a line without = is skipped.
        WriteFile("colours.xml",
            "<root><variables>" & vbCrLf & "loaderTone=""10,20,30""" & vbCrLf & "not a definition" & vbCrLf & "loaderTone=40,50,60" & vbCrLf & "</variables>" &
            "<element id='Player.DisplayPanel' bg='loaderTone' bg2='128,1,2,3' fg='loaderUnknown'/>" &
            "<element id='Player.Volume' fg='7,8,9'/></root>")

        Skin.LoadPlayerSkin("skin.xml")

        Dim display As ColorElement = CurrentTheme.Colors.Player.DisplayPanel
        ' bg names the variable, so the back colour is 10,20,30 rather than the later 40,50,60.
        Assert.Equal(Color.FromArgb(10, 20, 30), display.BackColour)
        ' Without its own border colour, the border takes the back colour.
        Assert.Equal(display.BackColour, display.BorderColour)
        ' Four numbers are read as alpha, red, green and blue, and giving bg2 also makes the blend
        ' vertical.
        Assert.Equal(Color.FromArgb(128, 1, 2, 3), display.BackColour2)
        Assert.Equal(ColorBlendStyle.Vertical, display.BackColourBlendStyle)
        ' An undefined variable yields Color.Empty.
        Assert.Equal(Color.Empty, display.ForeColour)
        Dim volume As ColorElement = CurrentTheme.Colors.Player.Volume
        Assert.Equal({Color.Empty, Color.Empty, Color.FromArgb(7, 8, 9)}, {volume.BackColour, volume.BackColour2, volume.ForeColour})
        ' Without bg2 there is no blend.
        Assert.Equal(ColorBlendStyle.None, volume.BackColourBlendStyle)
    End Sub

    <Fact>
    Public Sub ParseLocationRejectsAnUnknownEdgeOrOffset()
        ' An unknown element name gives None, while the edge and offset are still parsed.
        Assert.Equal(New ElementLocationRule(ElementAnchor.Right, -4, ElementType.None), Skin.ParseLocation("Nothing.Right", "-4"))
        ' An unknown edge name, or an offset that is not a number, is rejected with
        ' InvalidDataException.
        Assert.Throws(Of InvalidDataException)(Function() Skin.ParseLocation("Panel.Middle", "0"))
        Assert.Throws(Of InvalidDataException)(Function() Skin.ParseLocation("Panel.Left", "four"))
    End Sub

    <Fact>
    Public Sub ProgressButtonFallsBackToTheDefaultControlColours()
        WriteImage("testimages/panel.png", 4, 10, Color.Gray)
        WriteFile("skin.xml", "<skin source='buttons.xml'><element id='Panel'><images default='testimages/panel.png'/></element></skin>")
        WriteFile("buttons.xml", "<root><element id='Player.Control.Default' bg='1,1,1'/></root>")
        Skin.LoadPlayerSkin("skin.xml")
        ' With no Player.ProgressButton element, the progress button takes
        ' Player.Control.Default's colours.
        Assert.Equal(Color.FromArgb(1, 1, 1), CurrentTheme.Colors.Player.ProgressButton.BackColour)

        WriteFile("buttons.xml", "<root><element id='Player.Control.Default' bg='1,1,1'/><element id='Player.ProgressButton' bg='2,2,2'/></root>")
        ' Loading again replaces the theme, and an explicit ProgressButton element takes
        ' precedence over the default colours.
        Skin.LoadPlayerSkin("skin.xml")
        Assert.Equal(Color.FromArgb(2, 2, 2), CurrentTheme.Colors.Player.ProgressButton.BackColour)
    End Sub
End Class
