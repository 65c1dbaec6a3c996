' Draws one line of text over a background bitmap into an offscreen bitmap and copies it onto a
' parent control, scrolling the text sideways on a timer when it is wider than the bitmap.
' Background must be set before SetText or Active, because it creates the offscreen image that
' they measure against and draw into. SetText draws a still, ellipsis-trimmed frame and stops any
' scrolling. Setting Active to True then lets the timer redraw shifted frames. Refresh repaints
' the cached frame only while the timer is stopped.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.ComponentModel

Namespace FlatControls

'
'  Enables the creation of scrolling bars on backgrounds.
'----------------------------------------------------------


    Friend NotInheritable Class Marquee
        Implements IDisposable

        ''' <summary>
        ''' Pixel offset from the top of the text image at which text is drawn; the still frame's
        ''' layout rectangle is also that much shorter.
        ''' </summary>
        Public VerticalTextMargin As Integer
        Public BackColour As Color = Color.Transparent

        ''' <summary>
        ''' A Windows Forms timer, so ticks run on the UI thread that owns the parent control.
        ''' </summary>
        Private timer As New Timer
        Private parent As Control
        Private backgroundImage As Bitmap
        Private isActivated As Boolean = False
        ''' <summary>
        ''' Same size as the background, premultiplied ARGB; its width decides whether the text
        ''' scrolls.
        ''' </summary>
        Private textImage As Bitmap
        Private textLocation As Point
        Private textValue As String
        ''' <summary>
        ''' Measured text width in whole pixels, which is also the period after which the scroll
        ''' offset wraps.
        ''' </summary>
        Private textValueWidth As Integer
        Private textFont As Font
        ''' <summary>
        ''' The font used for every measure and draw; the Font setter assigns it together with
        ''' textFont.
        ''' </summary>
        Private effectiveFont As Font
        Private textColour As Color
        ''' <summary>
        ''' Current scroll offset in pixels, kept between 0 and textValueWidth.
        ''' </summary>
        Private tickCount As Integer

        '
        '  Creates an instance of class Marquee.
        '------------------------------------------
        Public Sub New(ByVal parent As Control)
            MyBase.New()
            Me.parent = parent
            ' At 2 pixels per tick, 48 ms gives roughly 42 pixels per second.
            Me.timer.Interval = 48
            AddHandler timer.Tick, AddressOf timer_Tick
        End Sub

        ''' <summary>
        ''' Ignores the flag; it unhooks and disposes the timer first so no later tick touches the
        ''' bitmaps released after it.
        ''' </summary>
        Private Sub Dispose(ByVal disposing As Boolean)
            parent = Nothing
            If Not timer Is Nothing Then
                RemoveHandler timer.Tick, AddressOf timer_Tick
                timer.Dispose()
                timer = Nothing
            End If
            If Not backgroundImage Is Nothing Then
                backgroundImage.Dispose()
                backgroundImage = Nothing
            End If
            If Not textImage Is Nothing Then
                textImage.Dispose()
                textImage = Nothing
            End If
        End Sub
        '
        '  Releases resources associated with this Marquee object.
        '------------------------------------------------------------
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        '
        '  The time between calling Tick events.
        '----------------------------------------
        Public Property TimerInterval() As Integer
            Get
                Return timer.Interval
            End Get
            Set(ByVal value As Integer)
                timer.Interval = value
            End Set
        End Property
        '
        '  Set true to activate the scrolling text.
        '--------------------------------------------
        Public Property Active() As Boolean
            Get
                Return isActivated
            End Get
            Set(ByVal value As Boolean)
                ' Comparing with timer.Enabled as well lets Active = True be re-applied when the
                ' flag is already set but the timer never started, e.g. after the text changed to
                ' something too wide.
                If value <> isActivated OrElse value <> timer.Enabled Then
                    isActivated = value
                    ' When the text fits the image, only the flag changes and the still frame from
                    ' SetText stays as drawn.
                    If Not textImage Is Nothing AndAlso textValueWidth > textImage.Width Then
                        If isActivated Then
                            ' Restarting at offset 0 makes scrolling begin from the position of
                            ' the still frame.
                            tickCount = 0
                            timer.Enabled = True
                        Else
                            ' Redraws the still, ellipsis-trimmed frame so the last scrolled frame
                            ' does not stay on the parent.
                            timer.Enabled = False
                            ' Draw over the old text.
                            Using g As Graphics = parent.CreateGraphics()
                                Using gt As Graphics = Graphics.FromImage(textImage)
                                    gt.DrawImageUnscaled(backgroundImage, 0, 0)
                                    Using textBrush As New SolidBrush(textColour)
                                        Using sf As New StringFormat
                                            sf.Trimming = StringTrimming.EllipsisCharacter
                                            sf.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
                                            gt.DrawString(textValue, effectiveFont, textBrush, New Rectangle(0, VerticalTextMargin, textImage.Width, textImage.Height - VerticalTextMargin), sf)
                                        End Using
                                    End Using
                                End Using
                                g.DrawImageUnscaled(textImage, textLocation)
                            End Using
                        End If
                    End If
                End If
            End Set
        End Property
        '
        '  The background image.
        '--------------------------
        Public Property Background() As Bitmap
            Get
                Return backgroundImage
            End Get
            Set(ByVal value As Bitmap)
                ' The old bitmap is disposed, so the Marquee takes ownership of each bitmap
                ' assigned; a Nothing value fails on the Width read below.
                If backgroundImage IsNot Nothing Then
                    backgroundImage.Dispose()
                End If
                If textImage IsNot Nothing Then
                    textImage.Dispose()
                End If
                backgroundImage = value
                textImage = New Bitmap(backgroundImage.Width, backgroundImage.Height, PixelFormat.Format32bppPArgb)
            End Set
        End Property
        '
        '  The width of the displayed text.
        '------------------------------------
        Public ReadOnly Property DisplayedTextWidth() As Integer
            Get
                ' Example: text 300 wide on a 200-wide image returns 200.
                If textValueWidth < textImage.Width Then
                    Return textValueWidth
                Else
                    Return textImage.Width
                End If
            End Get
        End Property
        '
        '  The text font.
        '------------------
        Public Property Font() As Font
            Get
                Return textFont
            End Get
            Set(ByVal value As Font)
                effectiveFont = value
                textFont = value
            End Set
        End Property
        '
        '  The location of the text image on the parent.
        '-------------------------------------------------
        Public Property Location() As Point
            Get
                Return textLocation
            End Get
            Set(ByVal value As Point)
                ' Takes effect on the next draw; pixels already copied to the parent stay where
                ' they were.
                textLocation = value
            End Set
        End Property
        '
        '  The text image foreground colour.
        '------------------------------------
        Public Property ForeColor() As Color
            Get
                Return textColour
            End Get
            Set(ByVal value As Color)
                textColour = value
            End Set
        End Property
        '
        '  Updates the parent with the Marquee image.
        '------------------------------------------------
        Public Sub Refresh()
            ' While scrolling, the timer paints every frame, so painting the cached frame here
            ' would only flash a stale image.
            If timer.Enabled = False Then
                Using g As Graphics = parent.CreateGraphics()
                    g.DrawImageUnscaled(textImage, textLocation)
                End Using
            End If
        End Sub
        ''' <summary>
        ''' Overload for callers that already hold a Graphics, such as a Paint handler.
        ''' </summary>
        Public Sub Refresh(ByVal g As Graphics)
            If timer.Enabled = False Then
                g.DrawImageUnscaled(textImage, textLocation)
            End If
        End Sub
        '
        '  Sets the scrolling text.
        '------------------------------
        Public Sub SetText(ByVal g As Graphics, ByVal text As String)
            ' Any text change stops scrolling; the caller must set Active again to resume.
            isActivated = False
            If timer.Enabled Then
                timer.Stop()
            End If
            textValue = text
            ' A layout width of 0 means no wrapping, and adding 0.5 rounds the float width to the
            ' nearest pixel.
            textValueWidth = CInt(g.MeasureString(textValue, effectiveFont, 0).Width + 0.5F)
            ' Only text too wide for the image gets a separator, so repeated copies are visibly
            ' apart; text already ending in ":::" just gets a space.
            If textValueWidth > textImage.Width Then
                If textValue.EndsWith(":::") Then
                    textValue = textValue & " "
                Else
                    textValue = textValue & "   ::: "
                End If
                Using sf As New StringFormat
                    sf.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
                    ' Re-measured with MeasureTrailingSpaces so the padding spaces count in the
                    ' wrap period.
                    textValueWidth = CInt(g.MeasureString(textValue, effectiveFont, 0, sf).Width + 0.5F)
                End Using
            End If
            Using gt As Graphics = Graphics.FromImage(textImage)
                gt.DrawImageUnscaled(backgroundImage, 0, 0)
                Using textBrush As New SolidBrush(textColour)
                    Using sf As New StringFormat
                        sf.Trimming = StringTrimming.EllipsisCharacter
                        sf.FormatFlags = StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
                        ' Ellipsis trimming makes an overlong text end in an ellipsis until
                        ' scrolling starts.
                        gt.DrawString(textValue, effectiveFont, textBrush, New Rectangle(0, VerticalTextMargin, textImage.Width, textImage.Height - VerticalTextMargin), sf)
                    End Using
                End Using
            End Using
            g.DrawImageUnscaled(textImage, textLocation)
        End Sub
        '
        '  Paints the text at new locations for the scrolling effect.
        '---------------------------------------------------------------
        Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
            ' Example: width 150, offset 148 becomes 150 and wraps to 0, so the loop repeats every
            ' 75 ticks.
            tickCount = tickCount + 2
            If tickCount >= textValueWidth Then
                tickCount = tickCount - textValueWidth
            End If
            If Not parent Is Nothing Then
                Using g As Graphics = parent.CreateGraphics()
                    Using gt As Graphics = Graphics.FromImage(textImage)
                        gt.DrawImageUnscaled(backgroundImage, 0, 0)
                        ' A negative x shifts the text left by the offset.
                        Dim pos As Integer = 0 - tickCount
                        Using textBrush As New SolidBrush(textColour)
                            gt.DrawString(textValue, effectiveFont, textBrush, New Point(pos, VerticalTextMargin))
                            ' A second copy follows the first so the loop has no gap; e.g. width
                            ' 300, image 200, offset 150 gives pos -150, and -150 + 300 = 150 <
                            ' 200 draws the copy at x 150.
                            If pos + textValueWidth < textImage.Width Then
                                gt.DrawString(textValue, effectiveFont, textBrush, New Point(pos + textValueWidth, VerticalTextMargin))
                            End If
                        End Using
                    End Using
                    g.DrawImageUnscaled(textImage, textLocation)
                End Using
            End If
        End Sub

    End Class

End Namespace
