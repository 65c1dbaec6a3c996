''' <summary>
''' The start job and the layout and painting rules of PlayerPanel.
''' </summary>
Public Class PlayerPanelTests
    Inherits SkinTestBase

    <Fact>
    Public Sub StartOpensThePreviewOfTheSampleSkin()
        UseSampleSkin()
        Dim form As Form1 = OpenForm()

        ' The sample skin's Panel image is 48 high, and the form's client area is 106 pixels
        ' taller than the panel.
        Assert.Equal(48, Panel.Height)
        Assert.Equal(106 + 48, form.ClientSize.Height)
        Assert.Equal(New Size(8, 9), ImageGallery.InfoSymbol8x9.Size)
        ' PrevTrackButton: 6 from the left, centred in PanelMinusProgressBar (38 high).
        Assert.Equal(New Rectangle(6, 7, 24, 24), Find(ElementType.PrevTrackButton).Bounds)
        ' Anchored 101 in from the panel's right, so it follows the window width, as the widening
        ' test also checks.
        Assert.Equal(Panel.Width - 101, Find(ElementType.TrackInfoPanel).Right)
        Using image As Bitmap = Render(Panel)
            ' In the source skin's colours: the spectrum's ground, and the volume filled in the
            ' colour of a variable.
            Dim spectrum As Element = Find(ElementType.Spectrum)
            ' One pixel in from the spectrum's top right lies inside its ground, which is drawn
            ' while the spectrum is shown.
            Assert.Equal(Color.FromArgb(10, 12, 20).ToArgb(), image.GetPixel(spectrum.Right - 1, spectrum.Top + 1).ToArgb())
            Dim volume As Element = Find(ElementType.VolumeSlidebar)
            ' Two pixels in from the slidebar's corner lies inside its border.
            Assert.Equal(Color.FromArgb(200, 90, 40).ToArgb(), image.GetPixel(volume.Left + 2, volume.Top + 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CentreAnchorsCentreWithinTheReferencedElement()
        WriteImage("testimages/panel.png", 10, 40, Color.Gray)
        WriteImage("testimages/button.png", 21, 11, Color.Red)
        WriteFile("skin.xml",
            "<skin source='sourceskin.xml'>" &
            "<element id='Panel'><images default='testimages/panel.png'/></element>" &
            "<element id='PlayPauseButton'><left relativeTo='Panel.HorizontalCenter' offset='0'/><top relativeTo='Panel.VerticalCenter' offset='2'/><images default='testimages/button.png'/></element>" &
            "<element id='StopTrackButton'><right relativeTo='Panel.HorizontalCenter' offset='0'/><bottom relativeTo='Panel.VerticalCenter' offset='0'/><images default='testimages/button.png'/></element>" &
            "</skin>")
        WriteFile("sourceskin.xml", "<root/>")
        ' The width is set before Initialise, which then takes the height from the 40-high panel
        ' image.
        Dim panel As New PlayerPanel With {.Width = 201}

        panel.Initialise("skin.xml", 0)

        ' For the 21 by 11 button, the left is (201 - 20 - 1) \ 2 = 90 and the top is (40 - 10 -
        ' 1) \ 2 + 2 = 16.
        Assert.Equal(New Rectangle(90, 16, 21, 11), Find(ElementType.PlayPauseButton).Bounds)
        ' Right and bottom rules add the extents, giving a right of 110 and a bottom of 24. The
        ' free sides then step back to 90 and 14, so both buttons share the same horizontal span.
        Assert.Equal(New Rectangle(90, 14, 21, 11), Find(ElementType.StopTrackButton).Bounds)
    End Sub

    <Fact>
    Public Sub SidesWithoutRuleFollowFromTheDefaultSize()
        UseSampleSkin()
        OpenForm()

        ' TrackRating gives only top and right: its left is 64 before its right, its bottom 11
        ' below its top. TrackLove takes its size from its image (17x11).
        Dim rating As Element = Find(ElementType.TrackRating)
        Assert.Equal(rating.Right - 64, rating.Left)
        Assert.Equal(rating.Top + 11, rating.Bottom)
        Assert.Equal(New Size(17, 11), Find(ElementType.TrackLove).Size)
    End Sub

    <Fact>
    Public Sub HiddenElementsChainTheirReplacementsAndOffsets()
        UseSampleSkin()
        Dim form As Form1 = OpenForm()

        ' After these two clicks, Spectrum and TrackRating are hidden, which the chained result
        ' below depends on.
        Click(form.spectrumOn)
        Click(form.ratingOn)

        ' TrackLove's right is TrackRating.Left - 4; TrackRating is replaced by Spectrum.Left - 4,
        ' and Spectrum by TrackInfoPanel.Right + 4.
        Assert.Equal(Find(ElementType.TrackInfoPanel).Right - 4, Find(ElementType.TrackLove).Right)
        Using image As Bitmap = Render(Panel)
            Dim spectrum As Element = Find(ElementType.Spectrum)
            ' A hidden spectrum is not painted, so its ground colour is gone from that pixel.
            Assert.NotEqual(Color.FromArgb(10, 12, 20).ToArgb(), image.GetPixel(spectrum.Right - 1, spectrum.Top + 1).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub WideningTheWindowMovesRightAnchoredElements()
        UseSampleSkin()
        Dim form As Form1 = OpenForm()
        Dim shuffleLeft As Integer = Find(ElementType.ShuffleButton).Left
        Dim infoRight As Integer = Find(ElementType.TrackInfoPanel).Right

        form.Width += 100
        ' Processes pending messages so that the panel has its new size before the layout is read.
        Application.DoEvents()

        Assert.Equal(shuffleLeft + 100, Find(ElementType.ShuffleButton).Left)
        Assert.Equal(infoRight + 100, Find(ElementType.TrackInfoPanel).Right)
        ' A left-anchored element keeps its place.
        Assert.Equal(6, Find(ElementType.PrevTrackButton).Left)
    End Sub

    <Fact>
    Public Sub OnlyTheStretchBandsAreStretched()
        ' The panel image has columns 0-9 red, 10-19 green, 20-29 blue; the display panel's
        ' image has rows 0-4 red, 5-9 green, 10-14 blue.
        Using columns As New Bitmap(30, 20)
            For x = 0 To 29
                For y = 0 To 19
                    ' Picks red, green or blue by which ten-column block x falls in.
                    columns.SetPixel(x, y, {Color.Red, Color.Lime, Color.Blue}(x \ 10))
                Next
            Next
            Using stream As New IO.MemoryStream
                columns.Save(stream, Imaging.ImageFormat.Png)
                WriteFile("testimages/panel.png", stream.ToArray())
            End Using
        End Using
        WriteImage("testimages/rows.png", 30, 5, Color.Red, Color.Lime, Color.Blue)
        WriteFile("skin.xml",
            "<skin source='sourceskin.xml'>" &
            "<element id='Panel'><images default='testimages/panel.png' stretchX1='10' stretchX2='20'/></element>" &
            "<element id='TrackInfoPanel'><left relativeTo='Panel.Left' offset='0'/><top relativeTo='Panel.Top' offset='0'/><right relativeTo='Panel.Left' offset='29'/><bottom relativeTo='Panel.Top' offset='18'/>" &
            "<images default='testimages/rows.png' stretchY1='5' stretchY2='10'/></element>" &
            "</skin>")
        WriteFile("sourceskin.xml", "<root/>")
        Dim panel As New PlayerPanel With {.Width = 200}
        ' The height of 20 comes from the panel image.
        panel.Initialise("skin.xml", 0)

        Using image As Bitmap = Render(panel)
            ' The column cuts {0, 10, 20, 30} map to {0, 10, 190, 200}, so column 9 is still red,
            ' 10 and 189 are in the green band, and 190 onward is blue. Row 19 lies below
            ' TrackInfoPanel, so only the panel shows there.
            Dim row As Integer() = {9, 10, 189, 190, 199}.Select(Function(x) image.GetPixel(x, 19).ToArgb()).ToArray()
            Assert.Equal({Color.Red.ToArgb(), Color.Lime.ToArgb(), Color.Lime.ToArgb(), Color.Blue.ToArgb(), Color.Blue.ToArgb()}, row)
            ' TrackInfoPanel spans rows 0 to 18, so its row cuts map {0, 5, 10, 15} to {0, 5, 14,
            ' 19}: row 4 is red, 5 and 13 are green, and 14 to 18 are blue.
            Dim column As Integer() = {4, 5, 13, 14, 18}.Select(Function(y) image.GetPixel(15, y).ToArgb()).ToArray()
            Assert.Equal({Color.Red.ToArgb(), Color.Lime.ToArgb(), Color.Lime.ToArgb(), Color.Blue.ToArgb(), Color.Blue.ToArgb()}, column)
        End Using
    End Sub
End Class
