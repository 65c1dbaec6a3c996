''' <summary>
''' Each toolbar control, clicked on the sample skin, and what it changes in the preview.
''' </summary>
Public Class ToolbarTests
    Inherits SkinTestBase

    ''' <summary>
    ''' Kept apart from the base class's own form field so each test can reach the toolbar controls
    ''' that Form1 exposes.
    ''' </summary>
    Private ReadOnly form As Form1

    ''' <summary>
    ''' The sample skin is copied into the folder before OpenForm, because Form1 reads skin.xml from
    ''' there when it is created and shown.
    ''' </summary>
    Public Sub New()
        UseSampleSkin()
        form = OpenForm()
    End Sub

    <Fact>
    Public Sub PreviousAndNextDisableAndEnableTheirButtons()
        ' Each Click toggles the box, so one click on each disables its button and a second click
        ' on prevEnabled restores the Default state.
        Click(form.prevEnabled)
        Click(form.nextEnabled)

        Assert.Equal(ElementState.Disabled, Find(ElementType.PrevTrackButton).State)
        Assert.Equal(ElementState.Disabled, Find(ElementType.NextTrackButton).State)
        Using image As Bitmap = Render(Panel)
            Dim previous As Element = Find(ElementType.PrevTrackButton)
            ' The pixel one in from the button's top-left corner is expected to take the disabled
            ' colour 40,40,44 once the panel is rendered.
            Assert.Equal(Color.FromArgb(40, 40, 44).ToArgb(), image.GetPixel(previous.Left + 1, previous.Top + 1).ToArgb())
        End Using

        Click(form.prevEnabled)
        Assert.Equal(ElementState.Default, Find(ElementType.PrevTrackButton).State)
    End Sub

    <Fact>
    Public Sub SpectrumOffLaysOutWithItsReplacementAndBackOn()
        Dim spectrumLeft As Integer = Find(ElementType.Spectrum).Left

        Click(form.spectrumOn)
        ' With the spectrum off, the rating takes its place and ends 4 pixels inside the track
        ' info panel. Turning it back on puts the rating 8 pixels left of the spectrum's original
        ' left edge.
        Assert.Equal(Find(ElementType.TrackInfoPanel).Right - 4, Find(ElementType.TrackRating).Right)

        Click(form.spectrumOn)
        Assert.Equal(spectrumLeft - 8, Find(ElementType.TrackRating).Right)
    End Sub

    <Fact>
    Public Sub LoveOffLaysOutWithItsReplacement()
        Click(form.loveOn)

        ' With love off, the track text ends 6 pixels short of the rating.
        Assert.Equal(Find(ElementType.TrackRating).Left - 6, Find(ElementType.TrackText).Right)
    End Sub

    <Fact>
    Public Sub RatingOffLaysOutWithItsReplacement()
        Click(form.ratingOn)

        ' With rating off, love ends 8 pixels short of the spectrum.
        Assert.Equal(Find(ElementType.Spectrum).Left - 8, Find(ElementType.TrackLove).Right)
    End Sub

    <Fact>
    Public Sub ButtonOffHidesTheProgressButton()
        Dim bar As Element = Find(ElementType.ProgressBar)
        Dim light As Integer = Color.FromArgb(235, 235, 235).ToArgb()
        Using image As Bitmap = Render(Panel)
            ' Before the toggle, the point 2 pixels inside the bar shows the light progress
            ' button.
            Assert.Equal(light, image.GetPixel(bar.Left + 2, bar.Top + 2).ToArgb())
        End Using

        Click(form.progressButtonOn)

        Using image As Bitmap = Render(Panel)
            Assert.NotEqual(light, image.GetPixel(bar.Left + 2, bar.Top + 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub BufferShowsAnIndicatorInsideTheBufferingMargin()
        Dim bar As Element = Find(ElementType.ProgressBar)
        ' Rows of the bar, right of the progress button, in the progress bar's fore colour.
        Dim countForeColour = Function(top As Integer, bottom As Integer) As Integer
                                  Using image As Bitmap = Render(Panel)
                                      ' For each row from top to bottom inclusive, this counts
                                      ' columns from bar.Left + 20 across bar.Width - 30 columns.
                                      ' For a bar at left 100 with width 200, that is x from 120
                                      ' to 289.
                                      Return Enumerable.Range(top, bottom - top + 1).Sum(Function(y) Enumerable.Range(bar.Left + 20, bar.Width - 30).Count(Function(x) image.GetPixel(x, y).ToArgb() = Color.FromArgb(200, 90, 40).ToArgb()))
                                  End Using
                              End Function
        Assert.Equal(0, countForeColour(bar.Top, bar.Bottom))

        Click(form.bufferOn)
        Assert.True(countForeColour(bar.Top + 2, bar.Bottom - 2) > 0)
        ' The two edge rows at the top and at the bottom stay free of the indicator. They form the
        ' buffering margin.
        Assert.Equal(0, countForeColour(bar.Top, bar.Top + 1) + countForeColour(bar.Bottom - 1, bar.Bottom))

        Click(form.bufferOn)
        Assert.Equal(0, countForeColour(bar.Top, bar.Bottom))
    End Sub

    <Fact>
    Public Sub StretchEnlargesTheProgressBarAndReloadRestoresIt()
        Dim barHeight As Integer = Find(ElementType.ProgressBar).Height

        ' Stretch adds 6 pixels to the bar, which takes the panel from 48 to 54.
        form.stretchButton.PerformClick()
        Assert.Equal(48 + 6, Panel.Height)
        Assert.Equal(barHeight + 6, Find(ElementType.ProgressBar).Height)

        form.reloadButton.PerformClick()
        Assert.Equal(48, Panel.Height)
        Assert.Equal(barHeight, Find(ElementType.ProgressBar).Height)
    End Sub

    <Fact>
    Public Sub ReloadShowsAnEditedSkin()
        Dim skinXml As String = IO.File.ReadAllText(IO.Path.Combine(Folder, "skin.xml"))
        ' Raising the offset from 6 to 20 should move the previous button to left 20 after Reload.
        WriteFile("skin.xml", skinXml.Replace("relativeTo=""PanelMinusProgressBar.Left"" offset=""6""", "relativeTo=""PanelMinusProgressBar.Left"" offset=""20"""))
        ' Volume gets its own fore colour, and the accent changes to 4,5,6. The control's default
        ' back colour is expected to follow the accent.
        WriteFile("sourceskin.xml", IO.File.ReadAllText(IO.Path.Combine(Folder, "sourceskin.xml")).Replace("<element id=""Player.Volume"" fg=""accent""", "<element id=""Player.Volume"" fg=""1,2,3""").Replace("accent=""200,90,40""", "accent=""4,5,6"""))

        form.reloadButton.PerformClick()

        Assert.Equal(20, Find(ElementType.PrevTrackButton).Left)
        Assert.Equal(Color.FromArgb(1, 2, 3), CurrentTheme.Colors.Player.Volume.ForeColour)
        Assert.Equal(Color.FromArgb(4, 5, 6), CurrentTheme.Colors.Player.Control.Default.BackColour)
    End Sub
End Class
