''' <summary>
''' Keeps playback state in shared fields and draws the media transport buttons from a ColorSet.
''' Each button routine picks one fore colour: Disabled when not enabled, Default when enabled but
''' not hovered, and Highlight otherwise. It then builds its glyph from DrawingSurface.DrawArrow and
''' filled rectangles. The play/pause routine reads the shared PlayState, so that field must be
''' current before the button is painted. All routines except the stop button set compositing,
''' smoothing and pixel-offset modes on the caller's Graphics and leave them set.
''' </summary>
Friend Class MediaPlayManager
    Class CurrentMedia
        Public Shared DurationAdjusted As Duration
    End Class

    ''' <summary>
    ''' Process-wide values with no owning instance. Within these files, only PlayState is read, by
    ''' DrawPlayPauseButton.
    ''' </summary>
    Public Shared PlayState As Media.PlayState
    Public Shared Position As Integer
    Public Shared Duration As Integer
    Public Shared Volume As Double
    Public Shared VolumeMute As Boolean
    Public Shared LastFmState As Integer
    Public Shared IsPlayStarted As Boolean
    Public Shared CaptureFftData As Boolean = True


    Public Class Drawing
        Public Shared Sub DrawPlayPrevButton(ByVal g As Graphics, ByVal imageBounds As Rectangle, ByVal arrowStride As Integer, ByVal colours As ColorSet, _
                                             ByVal enabled As Boolean, ByVal isMouseOver As Boolean)
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            Dim colour As Color
            If Not enabled Then
                colour = colours.Disabled.ForeColour
            ElseIf Not isMouseOver Then
                colour = colours.Default.ForeColour
            Else
                colour = colours.Highlight.ForeColour
            End If

            ' Draws two left-pointing arrows, the second shifted right by one stride so they
            ' overlap, and a 2-pixel bar one pixel left of the first arrow's point. For bounds
            ' (0,0,20,20) and stride 4, the arrows span x 9–15 and 13–19, and the bar covers x 8–9
            ' from y 6 to 14.
            DrawingSurface.DrawArrow(g, imageBounds, arrowStride, 0, False, colour)
            DrawingSurface.DrawArrow(g, imageBounds, arrowStride, arrowStride, False, colour)
            Using buttonImageBrush = New SolidBrush(colour)
                g.FillRectangle(buttonImageBrush, New Rectangle(imageBounds.Left + (imageBounds.Width - arrowStride) \ 2, _
                                                                imageBounds.Top + (imageBounds.Height - arrowStride * 2) \ 2, 2, arrowStride * 2))
            End Using
        End Sub

        Public Shared Sub DrawPlayNextButton(ByVal g As Graphics, ByVal imageBounds As Rectangle, ByVal arrowStride As Integer, ByVal colours As ColorSet, _
                                             ByVal enabled As Boolean, ByVal isMouseOver As Boolean)
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            Dim colour As Color
            If Not enabled Then
                colour = colours.Disabled.ForeColour
            ElseIf Not isMouseOver Then
                colour = colours.Default.ForeColour
            Else
                colour = colours.Highlight.ForeColour
            End If

            ' Mirror of the previous button: right-pointing arrows at the same x positions, with
            ' the bar placed at the second arrow's point. With bounds (0,0,20,20) and stride 4,
            ' the bar's x is 4 + 8 + 6 = 18.
            DrawingSurface.DrawArrow(g, imageBounds, arrowStride, 0, True, colour)
            DrawingSurface.DrawArrow(g, imageBounds, arrowStride, arrowStride, True, colour)
            Using buttonImageBrush = New SolidBrush(colour)
                g.FillRectangle(buttonImageBrush, New Rectangle(imageBounds.Left + arrowStride + (imageBounds.Width - arrowStride) \ 2 + arrowStride * 3 \ 2, _
                                                                imageBounds.Top + (imageBounds.Height - arrowStride * 2) \ 2, 2, arrowStride * 2))
            End Using
        End Sub

        Public Shared Sub DrawPlayPauseButton(ByVal g As Graphics, ByVal buttonBounds As Rectangle, ByVal playImageBounds As Rectangle, _
                                              ByVal arrowStride As Integer, ByVal pauseImageBounds As Rectangle, ByVal colours As ColorSet, _
                                              ByVal enabled As Boolean, ByVal isMouseOver As Boolean)
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            Dim colour As Color
            If Not enabled Then
                colour = colours.Disabled.ForeColour
            ElseIf Not isMouseOver Then
                colour = colours.Default.ForeColour
            Else
                colour = colours.Highlight.ForeColour
            End If

            ' While playing, draws two bars: pauseImageBounds and a copy of it starting one pixel
            ' past its right edge. In every other state, draws a single right-pointing arrow in
            ' playImageBounds.
            If MediaPlayManager.PlayState = Media.PlayState.Playing Then
                Using buttonImageBrush = New SolidBrush(colour)
                    g.FillRectangle(buttonImageBrush, pauseImageBounds)
                    g.FillRectangle(buttonImageBrush, New Rectangle(pauseImageBounds.Right + 1, pauseImageBounds.Top, pauseImageBounds.Width, pauseImageBounds.Height))
                End Using
            Else
                DrawingSurface.DrawArrow(g, playImageBounds, arrowStride, 0, True, colour)
            End If
        End Sub

        ''' <summary>
        ''' Fills imageBounds as a solid block in the chosen colour without setting any Graphics
        ''' modes, so it draws with whatever earlier calls left.
        ''' </summary>
        Public Shared Sub DrawPlayStopButton(ByVal g As Graphics, ByVal buttonBounds As Rectangle, ByVal imageBounds As Rectangle, _
                                             ByVal colours As ColorSet, ByVal enabled As Boolean, ByVal isMouseOver As Boolean)
            Dim colour As Color
            If Not enabled Then
                colour = colours.Disabled.ForeColour
            ElseIf Not isMouseOver Then
                colour = colours.Default.ForeColour
            Else
                colour = colours.Highlight.ForeColour
            End If
            Using buttonImageBrush As New SolidBrush(colour)
                g.FillRectangle(buttonImageBrush, imageBounds)
            End Using
        End Sub
    End Class
End Class
