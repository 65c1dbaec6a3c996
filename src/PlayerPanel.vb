Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' Previews the player panel that skin.xml lays out, in the colours of CurrentTheme. The Panel
''' element is the client area and every other element is placed from its layout rules in file
''' order, so a rule may only refer to an element that comes before it.
''' </summary>
Friend Class PlayerPanel
    Inherits Control

    ''' <summary>
    ''' Fixed text that the TrackText element's marquee scrolls, so the preview shows moving text
    ''' without a playing track.
    ''' </summary>
    Private Const SampleTrackTitle As String = "Sample Artist - Sample Track Title (Preview Mix)"

    ''' <summary>
    ''' Created with this control as its owner in the constructor and disposed in Dispose. Each
    ''' paint of TrackText gives it a new background, font, colour and position.
    ''' </summary>
    Private ReadOnly marquee As FlatControls.Marquee
    ''' <summary>
    ''' RefreshConfiguration copies these three flags from configuration, and they are read only
    ''' through IsHidden, which both layout and painting use.
    ''' </summary>
    Private showSpectrum As Boolean
    Private showLove As Boolean
    Private showRating As Boolean
    ''' <summary>
    ''' The two buffering handlers set and clear this. While it is True, the ProgressBar gets a
    ''' hatch inside the skin's buffering margin.
    ''' </summary>
    Private isBuffering As Boolean

    ''' <summary>
    ''' The progress button is painted only while this is True.
    ''' </summary>
    Public Property ProgressBarEnabled As Boolean = True

    Public Sub New()
        ' Double buffering with UserPaint and AllPaintingInWmPaint makes OnPaint the only painter,
        ' and ResizeRedraw repaints the whole control on every resize.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        Me.marquee = New FlatControls.Marquee(Me)
    End Sub

    ''' <summary>
    ''' Loads the skin, then sizes the panel to the Panel element's image height plus height and
    ''' returns that total through height.
    ''' </summary>
    Public Sub Initialise(skinUrl As String, ByRef height As Integer)
        ' This must run first because it fills Skin.ControlElements, which FindElement and the
        ' layout read. The skin needs a Panel element with a default image, or the next line has
        ' nothing to measure.
        Skin.LoadPlayerSkin(skinUrl)
        ' With 0 passed in and a 48-pixel Panel image, height comes back as 48.
        height += FindElement(ElementType.Panel).Images(ElementState.Default).Height
        ' Changing Height raises OnSizeChanged, which already lays out once, but that pass still
        ' uses the old visibility flags.
        Me.Height = height
        ' This lays out again with the current flags. It also covers the case where the height did
        ' not change and no size event fired.
        Me.RefreshConfiguration()
    End Sub

    ''' <summary>
    ''' Re-reads which of Spectrum, TrackLove and TrackRating are shown, then lays out and
    ''' repaints.
    ''' </summary>
    Public Sub RefreshConfiguration()
        Me.showSpectrum = MediaPlayManager.CaptureFftData
        Me.showLove = UserConfiguration.NowPlayingOptions.PlayerShowLoveRating
        Me.showRating = UserConfiguration.NowPlayingOptions.PlayerShowRating
        ' Layout must be redone before painting, because hiding an element moves every edge that
        ' refers to it onto the skin's replacement.
        Me.LayoutElements()
        Me.Invalidate()
    End Sub

    Public Sub SetState(id As ElementType, state As ElementState)
        ' Only the state changes, which picks a different image and icon colours when painting.
        ' Bounds do not depend on state, so no layout is needed.
        FindElement(id).State = state
        Me.Invalidate()
    End Sub

    Public Sub MediaPlayManager_BufferingStart(media As Media)
        ' Only a repaint is needed, because the flag is read when the ProgressBar is painted, not
        ' during layout.
        Me.isBuffering = True
        Me.Invalidate()
    End Sub

    Public Sub MediaPlayManager_BufferingEnd()
        Me.isBuffering = False
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' The Panel element follows ClientSize, so every element anchored to it moves, and
        ' ResizeRedraw then repaints.
        Me.LayoutElements()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' The marquee belongs to this control, so it is released here on explicit disposal.
            Me.marquee.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Shared Function FindElement(id As ElementType) As Element
        ' This is a linear search in skin order. The first element with the id wins, and Nothing
        ' comes back when the skin has no such element.
        Return Array.Find(Skin.ControlElements, Function(element) element.Id = id)
    End Function

    Private Function IsHidden(id As ElementType) As Boolean
        ' Only Spectrum, TrackLove and TrackRating can be hidden. Every other id, including None,
        ' reports False, and that is what ends the replacement loop in ResolveEdge.
        Return (id = ElementType.Spectrum AndAlso Not Me.showSpectrum) OrElse
            (id = ElementType.TrackLove AndAlso Not Me.showLove) OrElse
            (id = ElementType.TrackRating AndAlso Not Me.showRating)
    End Function

    ''' <summary>
    ''' Resolves the four edges of every element. Slots with a reference come first, then each
    ''' slot relative to None follows from the opposite edge and the element's default size.
    ''' </summary>
    Private Sub LayoutElements()
        ' OnSizeChanged can fire before any skin is loaded, for example when a width is set before
        ' Initialise, so layout waits for the skin.
        If Skin.ControlElements Is Nothing Then Return

        Dim panel As Element = FindElement(ElementType.Panel)
        panel.Left = 0
        panel.Top = 0
        ' Right and Bottom are inclusive pixel positions: a 201-wide client gives Left 0 and Right
        ' 200.
        panel.Right = Me.ClientSize.Width - 1
        panel.Bottom = Me.ClientSize.Height - 1

        ' Elements are resolved in one pass in file order. A rule therefore reads earlier elements
        ' as laid out in this pass, and later ones as the previous pass left them.
        For Each element In Skin.ControlElements
            If element Is panel Then Continue For

            ' Sides are numbered Left, Top, Right, Bottom, the same order as the edges array in
            ' ResolveEdge. Referenced sides are resolved first because the free sides below are
            ' measured from them.
            For side = 0 To 3
                If element.LayoutRules(side).RelativeTo <> ElementType.None Then
                    element.LayoutRules(side).AbsoluteLocation = Me.ResolveEdge(element, side)
                End If
            Next
            For side = 0 To 3
                If element.LayoutRules(side).RelativeTo = ElementType.None Then
                    ' Left pairs with Right and Top with Bottom. DefaultSize is signed per side:
                    ' if a TrackRating's right resolves to 300 and its default size from the right
                    ' is -64, its left becomes 236.
                    Dim opposite As Integer = (side + 2) Mod 4
                    element.LayoutRules(side).AbsoluteLocation = element.LayoutRules(opposite).AbsoluteLocation + element.DefaultSize(CType(opposite, ElementAnchor))
                End If
            Next

            ' The volume button keeps its size and moves along the slidebar to the volume.
            If element.Id = ElementType.VolumeButton Then
                ' The slidebar must come earlier in the skin than the button, otherwise its bounds
                ' are those of the previous pass.
                Dim slidebar As Element = FindElement(ElementType.VolumeSlidebar)
                ' The width comes from the rules just resolved, so the button keeps its skin size
                ' and only its position is overwritten.
                Dim width As Integer = element.Width
                ' The button travels over the slidebar's width less its own. For a slidebar at 100
                ' that is 60 wide, a 10-wide button and volume 0.5, the left is 100 + CInt(50 *
                ' 0.5) = 125 and the right is 134.
                element.Left = slidebar.Left + CInt((slidebar.Width - width) * MediaPlayManager.Volume)
                element.Right = element.Left + width - 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' A rule that refers to a hidden element uses the skin's replacement for it, with the
    ''' replacement's offset added to the rule's own. A centre anchor centres the element within
    ''' the element it refers to.
    ''' </summary>
    Private Function ResolveEdge(element As Element, side As Integer) As Integer
        ' The rule is taken from the element so that its target, anchor and offset can be
        ' rewritten while replacements are followed.
        Dim rule As ElementLocationRule = element.LayoutRules(side)

        ' Replacements can chain. In the sample skin, with Spectrum and TrackRating both hidden, a
        ' rule at TrackRating.Left - 4 becomes Spectrum.Left - 8 and then TrackInfoPanel.Right -
        ' 4. The anchor is the last replacement's, and the offsets add up.
        While Me.IsHidden(rule.RelativeTo)
            Dim replacement As ElementLocationRule
            Select Case rule.RelativeTo
                Case ElementType.Spectrum
                    replacement = Skin.SpectrumReplacement
                Case ElementType.TrackLove
                    replacement = Skin.TrackLoveReplacement
                ' Only TrackRating reaches this case, since IsHidden is True for no other id
                ' besides Spectrum and TrackLove.
                Case Else
                    replacement = Skin.TrackRatingReplacement
            End Select
            rule.RelativeTo = replacement.RelativeTo
            rule.Anchor = replacement.Anchor
            rule.Offset += replacement.Offset
        End While

        Dim target As Element = FindElement(rule.RelativeTo)
        ' Indexed by RelativeToAnchor in the order Left, Top, Right, Bottom.
        Dim edges() As Integer = {target.Left, target.Top, target.Right, target.Bottom}
        Dim location As Integer = edges(rule.RelativeToAnchor) + rule.Offset

        ' For any other anchor, the referenced edge plus the offset is the answer as it stands.
        Select Case rule.Anchor
            Case ElementAnchor.HorizontalCenter
                ' The extent is the span less one, so a 21-wide button has an extent of 20. In a
                ' 201-wide panel, a left rule at its horizontal centre gives (201 - 20 - 1) \ 2 =
                ' 90.
                Dim extent As Integer = element.DefaultSize(ElementAnchor.Left)
                ' For a right side the extent is added, so the right edge lands at 110. The box
                ' covers 90 to 110 whichever side is anchored.
                location += (target.Width - extent - 1) \ 2 + If(side = 2, extent, 0)

            Case ElementAnchor.VerticalCenter
                Dim extent As Integer = element.DefaultSize(ElementAnchor.Top)
                ' The vertical axis works the same way: in a 40-high panel, an 11-high element
                ' with offset 2 gets a top of (40 - 10 - 1) \ 2 + 2 = 16, and a bottom rule adds
                ' the extent of 10.
                location += (target.Height - extent - 1) \ 2 + If(side = 3, extent, 0)
        End Select

        Return location
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Drawing goes to a premultiplied 32-bit bitmap first, so the TrackText marquee can clone
        ' what has already been painted beneath it.
        Using buffer As New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height, PixelFormat.Format32bppPArgb)
            Using g As Graphics = Graphics.FromImage(buffer)
                ' File order is also drawing order, so the Panel, which the sample skin lists
                ' first, lies under everything.
                For Each element In Skin.ControlElements
                    If Not Me.IsHidden(element.Id) Then
                        Me.PaintElement(g, element, buffer)
                    End If
                Next
            End Using
            ' The buffer matches the client size, so it is copied at 1:1.
            e.Graphics.DrawImageUnscaled(buffer, 0, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Draws the element's image for its state, or where it has none, fills it in its colours,
    ''' then draws what the element shows on top.
    ''' </summary>
    Private Sub PaintElement(g As Graphics, element As Element, buffer As Bitmap)
        Dim bounds As Rectangle = element.Bounds
        ' When this state has no image, only Panel, TrackInfoPanel and VolumeButton get a colour
        ' fill. Other elements draw just their content.
        Dim image As Bitmap = element.Images(element.State)
        Dim colours As ColorSet = CurrentTheme.Colors.Player.Control

        If image IsNot Nothing Then
            DrawStretched(g, image, bounds, element)
        Else
            Select Case element.Id
                Case ElementType.Panel
                    Call New DrawingSurface(CurrentTheme.Colors.Player.Background).FillRectangle(g, bounds)
                Case ElementType.TrackInfoPanel
                    Call New DrawingSurface(CurrentTheme.Colors.Player.DisplayPanel).FillRectangle(g, bounds)
                Case ElementType.VolumeButton
                    DrawBar(g, bounds, CurrentTheme.Colors.Player.VolumeButton, 0)
            End Select
        End If

        Dim enabled As Boolean = element.State <> ElementState.Disabled
        Dim isHighlighted As Boolean = element.State = ElementState.Highlight
        ' Icons scale with height: a 24-high button gives a stride of 6.
        Dim stride As Integer = bounds.Height \ 4

        Select Case element.Id
            Case ElementType.PrevTrackButton
                If element.DrawButtonIcon Then MediaPlayManager.Drawing.DrawPlayPrevButton(g, bounds, stride, colours, enabled, isHighlighted)

            Case ElementType.NextTrackButton
                If element.DrawButtonIcon Then MediaPlayManager.Drawing.DrawPlayNextButton(g, bounds, stride, colours, enabled, isHighlighted)

            Case ElementType.PlayPauseButton
                If element.DrawButtonIcon Then
                    ' The bar is stride \ 2 wide and twice stride high, centred vertically and
                    ' ending just left of the centre line. For bounds (0, 0, 24, 24) it sits at
                    ' (8, 6) and is 3 by 12.
                    Dim pauseBar As New Rectangle(bounds.Left + bounds.Width \ 2 - stride \ 2 - 1, bounds.Top + (bounds.Height - stride * 2) \ 2, stride \ 2, stride * 2)
                    MediaPlayManager.Drawing.DrawPlayPauseButton(g, bounds, bounds, stride, pauseBar, colours, enabled, isHighlighted)
                End If

            Case ElementType.StopTrackButton
                If element.DrawButtonIcon Then
                    ' The square is one and a half strides: 9 pixels for a 24-high button, placed
                    ' 7 in from the left and top of a 24 by 24 box.
                    Dim side As Integer = stride * 3 \ 2
                    Dim square As New Rectangle(bounds.Left + (bounds.Width - side) \ 2, bounds.Top + (bounds.Height - side) \ 2, side, side)
                    MediaPlayManager.Drawing.DrawPlayStopButton(g, bounds, square, colours, enabled, isHighlighted)
                End If

            Case ElementType.Speaker
                ' DrawSpeaker clears the whole surface it is given, so it draws on its own bitmap.
                Using speaker As New Bitmap(bounds.Width, bounds.Height, PixelFormat.Format32bppPArgb)
                    Using speakerGraphics As Graphics = Graphics.FromImage(speaker)
                        DrawingSurface.DrawSpeaker(speakerGraphics, CurrentTheme.Colors.Player.Volume, False)
                        ' The unmuted overlay is drawn only when the volume is positive and mute
                        ' is off.
                        If MediaPlayManager.Volume > 0 AndAlso Not MediaPlayManager.VolumeMute Then
                            DrawingSurface.DrawSpeaker(speakerGraphics, CurrentTheme.Colors.Player.Volume, True)
                        End If
                    End Using
                    g.DrawImageUnscaled(speaker, bounds.Location)
                End Using

            Case ElementType.VolumeSlidebar
                ' The filled part is the volume fraction of the width.
                DrawBar(g, bounds, CurrentTheme.Colors.Player.Volume, MediaPlayManager.Volume)

            Case ElementType.Spectrum
                Using ground As New SolidBrush(CurrentTheme.Colors.Player.SpectrumDefault), dead As New SolidBrush(CurrentTheme.Colors.Player.SpectrumDead)
                    g.FillRectangle(ground, bounds)
                    ' Stopped, with no FFT data: every bar stands idle at the bottom.
                    For x = bounds.Left To bounds.Right - 2 Step 4
                        ' Bars are 3 wide at a 4-pixel pitch and fill the two rows just above the
                        ' rectangle's exclusive Bottom.
                        g.FillRectangle(dead, x, bounds.Bottom - 2, 3, 2)
                    Next
                End Using

            Case ElementType.TrackInfoButton
                DrawCentred(g, ImageGallery.InfoSymbol8x9, bounds)

            Case ElementType.TrackLove
                DrawCentred(g, ImageGallery.LastFmNotLove, bounds)

            Case ElementType.EqualiserButton
                DrawCentred(g, If(UserConfiguration.PlayerOptions.EqualiserEnabled, ImageGallery.PlayEqualiserOn, ImageGallery.PlayEqualiserOff), bounds)

            Case ElementType.LastFmButton
                ' States 0 and 1 have their own images, and any other value shows the login-failed
                ' image.
                Select Case MediaPlayManager.LastFmState
                    Case 0
                        DrawCentred(g, ImageGallery.LastFmOff, bounds)
                    Case 1
                        DrawCentred(g, ImageGallery.LastFmOn, bounds)
                    Case Else
                        DrawCentred(g, ImageGallery.LastFmLoginFailed, bounds)
                End Select

            Case ElementType.RepeatButton
                ' A mode other than these three draws no icon.
                Select Case UserConfiguration.PlayerOptions.TrackRepeatMode
                    Case RepeatMode.None
                        DrawCentred(g, ImageGallery.PlayRepeatOff, bounds)
                    Case RepeatMode.All
                        DrawCentred(g, ImageGallery.PlayRepeatOn, bounds)
                    Case RepeatMode.One
                        DrawCentred(g, ImageGallery.PlayRepeatOne, bounds)
                End Select

            Case ElementType.ShuffleButton
                ' Auto DJ takes precedence: its image replaces the shuffle image whatever
                ' ShuffleEnabled says.
                If UserConfiguration.PlayerOptions.AutoDjEnabled Then
                    DrawCentred(g, ImageGallery.PlayAutoDjOn, bounds)
                Else
                    DrawCentred(g, If(UserConfiguration.PlayerOptions.ShuffleEnabled, ImageGallery.PlayShuffleOn, ImageGallery.PlayShuffleOff), bounds)
                End If

            Case ElementType.TrackText
                ' An element with no area gets no marquee setup, so nothing is cloned from the
                ' buffer.
                If bounds.Width > 0 AndAlso bounds.Height > 0 Then
                    ' The background is cut from the buffer at this point, so it holds only the
                    ' elements painted before TrackText in file order.
                    Me.marquee.Background = buffer.Clone(bounds, PixelFormat.Format32bppPArgb)
                    Me.marquee.Font = Me.Font
                    Me.marquee.ForeColor = CurrentTheme.Colors.Player.DisplayPanel.ForeColour
                    Me.marquee.Location = bounds.Location
                    Me.marquee.SetText(g, SampleTrackTitle)
                    Me.marquee.Active = True
                End If

            Case ElementType.TrackRating
                DrawStars(g, bounds)

            Case ElementType.TrackPosition
                Dim position As New TimePoint(MediaPlayManager.Position)
                Dim text As String
                If UserConfiguration.LayoutOptions.PlayerShowRemainingTime Then
                    text = "-" & (MediaPlayManager.CurrentMedia.DurationAdjusted - position).ToString()
                Else
                    text = position.ToString() & " / " & MediaPlayManager.CurrentMedia.DurationAdjusted.ToString()
                End If
                Using brush As New SolidBrush(CurrentTheme.Colors.Player.DisplayPanel.ForeColour)
                    g.DrawString(text, Me.Font, brush, bounds)
                End Using

            Case ElementType.ProgressBar
                ' The fraction played drives both the filled part of the bar and the button
                ' position below.
                Dim played As Double = MediaPlayManager.Position / MediaPlayManager.Duration
                DrawBar(g, bounds, CurrentTheme.Colors.Player.ProgressBar, played)

                If Me.isBuffering Then
                    Dim margin As Padding = Skin.BufferingMargin
                    ' The hatch is inset by the skin's buffering margin on each side. The sample
                    ' skin's margin of 2 leaves a 2-pixel frame of the bar visible around it.
                    Dim inner As Rectangle = Rectangle.FromLTRB(bounds.Left + margin.Left, bounds.Top + margin.Top, bounds.Right - margin.Right, bounds.Bottom - margin.Bottom)
                    Using hatch As New HatchBrush(HatchStyle.WideUpwardDiagonal, CurrentTheme.Colors.Player.ProgressBar.ForeColour, CurrentTheme.Colors.Player.ProgressBar.BackColour)
                        g.FillRectangle(hatch, inner)
                    End Using
                End If

                If Me.ProgressBarEnabled Then
                    ' The button is a square as tall as the bar and travels over the width less
                    ' its own size. In a 200 by 10 bar at 0.25 played, it starts CInt(190 * 0.25)
                    ' = 48 in from the left.
                    Dim size As Integer = bounds.Height
                    DrawBar(g, New Rectangle(bounds.Left + CInt((bounds.Width - size) * played), bounds.Top, size, size), CurrentTheme.Colors.Player.ProgressButton, 0)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the image unscaled outside the stretch band on each axis and stretches the band to
    ''' fill bounds. An axis without a band stretches whole.
    ''' </summary>
    Private Shared Sub DrawStretched(g As Graphics, image As Bitmap, bounds As Rectangle, element As Element)
        ' Each call returns the source cut points in the image and the destination cut points
        ' within the bounds, along one axis.
        Dim xCuts()() As Integer = GetCuts(image.Width, bounds.Width, element.StretchX1, element.StretchX2)
        Dim yCuts()() As Integer = GetCuts(image.Height, bounds.Height, element.StretchY1, element.StretchY2)

        ' Nearest-neighbour sampling with a half-pixel offset repeats stretched pixels exactly
        ' instead of blending neighbours. Both settings stay on g for every element painted after
        ' this one.
        g.InterpolationMode = InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = PixelOffsetMode.Half
        ' The image is drawn as three by three pieces: fixed corners, stretched edges and a
        ' stretched centre.
        For i = 0 To 2
            For j = 0 To 2
                Dim source As Rectangle = Rectangle.FromLTRB(xCuts(0)(i), yCuts(0)(j), xCuts(0)(i + 1), yCuts(0)(j + 1))
                Dim destination As Rectangle = Rectangle.FromLTRB(bounds.Left + xCuts(1)(i), bounds.Top + yCuts(1)(j), bounds.Left + xCuts(1)(i + 1), bounds.Top + yCuts(1)(j + 1))
                ' Empty pieces are skipped. This happens when a band starts at 0 or when the
                ' bounds are smaller than the fixed parts.
                If source.Width > 0 AndAlso source.Height > 0 AndAlso destination.Width > 0 AndAlso destination.Height > 0 Then
                    ' Each piece is cut out first: libgdiplus ignores the scale when a source
                    ' rectangle is given.
                    Using piece As Bitmap = image.Clone(source, PixelFormat.Format32bppPArgb)
                        g.DrawImage(piece, destination)
                    End Using
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The image's cut points along one axis and where they land within size pixels.
    ''' </summary>
    Private Shared Function GetCuts(imageSize As Integer, size As Integer, band1 As Integer, band2 As Integer) As Integer()()
        If band2 <= band1 Then
            ' With no band, or with band2 not after band1, the band becomes the whole axis. The
            ' source cuts are then {0, 0, imageSize, imageSize} and the destination cuts {0, 0,
            ' size, size}.
            band1 = 0
            band2 = imageSize
        End If
        ' The parts before band1 and after band2 keep their length, and the band takes the rest. A
        ' 30-pixel image with band 10 to 20 drawn 200 wide gives source {0, 10, 20, 30} and
        ' destination {0, 10, 190, 200}.
        Return {New Integer() {0, band1, band2, imageSize}, New Integer() {0, band1, size - imageSize + band2, size}}
    End Function

    Private Shared Sub DrawCentred(g As Graphics, image As Bitmap, bounds As Rectangle)
        If image IsNot Nothing Then
            ' Centred by integer halving, so an image larger than the bounds overhangs on both
            ' sides. A null image draws nothing.
            g.DrawImageUnscaled(image, bounds.Left + (bounds.Width - image.Width) \ 2, bounds.Top + (bounds.Height - image.Height) \ 2)
        End If
    End Sub

    ''' <summary>
    ''' A bar in its colours, with the part up to fraction filled in the fore colour; with
    ''' fraction 0 it is a plain box.
    ''' </summary>
    Private Shared Sub DrawBar(g As Graphics, bounds As Rectangle, colours As ColorElement, fraction As Double)
        ' The background goes first, then the fore-colour part from the left, then the border on
        ' top.
        Call New DrawingSurface(colours).FillRectangle(g, bounds)
        Using fill As New SolidBrush(colours.ForeColour)
            ' The filled width is CInt(width * fraction): a 100-wide bar at 0.25 fills 25 pixels.
            g.FillRectangle(fill, bounds.Left, bounds.Top, CInt(bounds.Width * fraction), bounds.Height)
        End Using
        Using border As New Pen(colours.BorderColour)
            ' Width and height are one less because DrawRectangle covers one pixel beyond the
            ' given size, so this keeps the border inside bounds.
            g.DrawRectangle(border, bounds.Left, bounds.Top, bounds.Width - 1, bounds.Height - 1)
        End Using
    End Sub

    ''' <summary>
    ''' Five unrated stars, 13 pixels apart, in the low-light colour with a default outline.
    ''' </summary>
    Private Shared Sub DrawStars(g As Graphics, bounds As Rectangle)
        ' Antialiasing stays set on g for every element painted after the stars.
        g.SmoothingMode = SmoothingMode.AntiAlias
        Using fill As New SolidBrush(CurrentTheme.Colors.Player.StarRating.Lowlight.ForeColour), outline As New Pen(CurrentTheme.Colors.Player.StarRating.Default.ForeColour)
            For star = 0 To 4
                Dim points(9) As PointF
                For p = 0 To 9
                    ' Even points use the outer radius 5.5 and odd points the inner 2.3, so the
                    ' ten points alternate between tip and notch.
                    Dim radius As Double = If(p Mod 2 = 0, 5.5, 2.3)
                    ' Angles step by 36 degrees from -90, so the first tip points straight up.
                    Dim angle As Double = Math.PI * (p / 5.0 - 0.5)
                    ' Each star is centred 5.5 in from its cell's top-left corner, giving an
                    ' 11-pixel star in a 13-pixel cell.
                    points(p) = New PointF(CSng(bounds.Left + star * 13 + 5.5 + radius * Math.Cos(angle)), CSng(bounds.Top + 5.5 + radius * Math.Sin(angle)))
                Next
                g.FillPolygon(fill, points)
                g.DrawPolygon(outline, points)
            Next
        End Using
    End Sub
End Class
