''' <summary>
''' Builds the player's small toggle-button icons from theme colours and embedded images, and keeps
''' them in shared Bitmap fields. Initialise derives an "on" and an "off" colour element from the
''' current theme's player control colours and passes them to the Get builders. Each builder draws
''' into a fixed-size premultiplied ARGB bitmap. The shuffle and repeat icons start as one drawn
''' arrow, completed by pasting a mirrored or half-turned copy of that arrow's non-background
''' pixels. Builders that take a source bitmap dispose it, so the caller hands over ownership.
''' </summary>
Friend Class ImageGallery

	''' <summary>
	''' Each field is Nothing until something assigns it. Initialise fills the Last.fm, shuffle,
	''' repeat and equaliser variants plus the auto-DJ image, and it reads CurrentTheme, so the
	''' theme colours must be set first.
	''' </summary>
	Public Shared InfoSymbol8x9 As Bitmap
	Public Shared PlayEqualiserOn As Bitmap
	Public Shared PlayEqualiserOff As Bitmap
	Public Shared LastFmOn As Bitmap
	Public Shared LastFmOff As Bitmap
	Public Shared LastFmLoginFailed As Bitmap
	Public Shared PlayRepeatOn As Bitmap
	Public Shared PlayRepeatOff As Bitmap
	Public Shared PlayRepeatOne As Bitmap
	Public Shared PlayShuffleOn As Bitmap
	Public Shared PlayShuffleOff As Bitmap
	Public Shared PlayAutoDjOn As Bitmap
	Public Shared LastFmLove As Bitmap
	Public Shared LastFmLoveSelected As Bitmap
	Public Shared LastFmNotLove As Bitmap
	Public Shared LastFmLoveBright As Bitmap

	Public Shared Sub Initialise()
		Dim gallery As New System.Resources.ResourceManager("SkinCreator.Images", System.Reflection.Assembly.GetExecutingAssembly)

		Dim onColorElmt As ColorElement = CurrentTheme.Colors.Player.Control.Default
		If CurrentTheme.Colors.Player.SettingActive <> Color.Empty Then 'Allow user to define different 'pressed' colour
			onColorElmt.ForeColour = CurrentTheme.Colors.Player.SettingActive
		End If
		' The off element starts from the on element and replaces only its foreground, with the
		' theme's disabled control colour, so both keep the same background shades.
		Dim offColorElmt As ColorElement = onColorElmt
		offColorElmt.ForeColour = CurrentTheme.Colors.Player.Control.Disabled.ForeColour

		LastFmOn = GetLastFmImage(CType(gallery.GetObject("LastFmOn"), Bitmap), onColorElmt, False)
		LastFmOff = GetLastFmImage(CType(gallery.GetObject("LastFmOff"), Bitmap), offColorElmt, True)
		LastFmLoginFailed = CType(gallery.GetObject("LastFmLoginFailed"), Bitmap)

		PlayShuffleOn = GetShuffleImage(onColorElmt)
		PlayShuffleOff = GetShuffleImage(offColorElmt)

		PlayAutoDjOn = CType(gallery.GetObject("PlayAutoDjOn"), Bitmap)

		PlayRepeatOn = GetRepeatImage(onColorElmt, Nothing)
		PlayRepeatOff = GetRepeatImage(offColorElmt, Nothing)
		' The repeat-one icon is the repeat icon with the resource digit image stamped over it;
		' GetRepeatImage disposes that image.
		PlayRepeatOne = GetRepeatImage(onColorElmt, CType(gallery.GetObject("PlayRepeatOneNumber"), Bitmap))

		' Only this colour's RGB reaches the bars, because GetEqualiserImage replaces the bar
		' alpha with 170.
		PlayEqualiserOn = GetEqualiserImage(onColorElmt, Color.FromArgb(80, onColorElmt.ForeColour))
		PlayEqualiserOff = GetEqualiserImage(offColorElmt, offColorElmt.ForeColour)
	End Sub

	''' <summary>
	''' Lays srcImage over a 17x11 vertical gradient running from GetMidBackColour(0.7) at the top
	''' to 0.3 at the bottom, scaling the source to fit. When replace is set, the source is first
	''' recoloured towards colours.ForeColour. The source is disposed afterwards, so the caller must
	''' not use it again.
	''' </summary>
	Public Shared Function GetLastFmImage(ByVal srcImage As Bitmap, ByVal colours As ColorElement, ByVal replace As Boolean) As Bitmap
		If replace Then
			PictureManager.RemapColors(srcImage, colours.ForeColour, True, False)
		End If

		Dim img As New Bitmap(17, 11, Imaging.PixelFormat.Format32bppPArgb)
		Using g2 As Graphics = Graphics.FromImage(img)
			g2.CompositingMode = Drawing2D.CompositingMode.SourceOver
			g2.CompositingQuality = Drawing2D.CompositingQuality.AssumeLinear
			Using gradientBrush As New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, 17, 11), colours.GetMidBackColour(0.7), colours.GetMidBackColour(0.3), Drawing2D.LinearGradientMode.Vertical)
				g2.FillRectangle(gradientBrush, New Rectangle(0, 0, 17, 11))
			End Using
			g2.DrawImage(srcImage, New Rectangle(0, 0, 17, 11))
		End Using

		srcImage.Dispose()
		Return img
	End Function
	''' <summary>
	''' Draws one arrow rising from left to right on a mid-background fill, then adds its vertical
	''' mirror, giving two crossing arrows.
	''' </summary>
	Public Shared Function GetShuffleImage(ByVal colours As ColorElement) As Bitmap
		Using srcImage As New Bitmap(19, 15, Imaging.PixelFormat.Format32bppPArgb)
			Dim backColRgb As Integer = colours.GetMidBackColour(0.7).ToArgb
			Using g As Graphics = Graphics.FromImage(srcImage)
				g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
				g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
				g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
				g.Clear(colours.GetMidBackColour(0.7))

				Using p As New Pen(colours.ForeColour, 2.5)
					Using foreBrush As New SolidBrush(colours.ForeColour)
						g.DrawLines(p, New Point() {New Point(0, 11), New Point(4, 11), New Point(12, 4), New Point(15, 4)})
						g.FillPolygon(foreBrush, New Point() {New Point(15, 0), New Point(19, 4), New Point(15, 8)})
					End Using
				End Using

				' Copies the pixel at (12,5) into (11,3) before the mirror pass, so the mirrored
				' copy repeats it at (11,11).
				srcImage.SetPixel(11, 3, srcImage.GetPixel(12, 5))
			End Using

			Dim destImage As New Bitmap(19, 15, Imaging.PixelFormat.Format32bppPArgb)
			Using g As Graphics = Graphics.FromImage(destImage)
				g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
				g.DrawImageUnscaled(srcImage, New Point(0, 0))

				Dim x, y As Integer, srcColorRgb As Integer
				Dim srcColor As Color
				For y = 0 To 14
					For x = 0 To 18
						srcColor = srcImage.GetPixel(x, y)
						srcColorRgb = srcColor.ToArgb
						' A source pixel at (x,y) lands at (x,14-y) and is written only where the
						' destination still shows the exact background ARGB. Original strokes
						' therefore win where the arrows cross. For example, the arrowhead centred
						' on row 4 reappears centred on row 10.
						If (srcColorRgb <> backColRgb) Then
							If (destImage.GetPixel(x, 14 - y).ToArgb = backColRgb) Then
								destImage.SetPixel(x, 14 - y, srcColor)
							End If
						End If
					Next
				Next
				' The parameterless MakeTransparent keys on the lower-left pixel, which here is
				' still background after both passes.
				destImage.MakeTransparent()
				Return destImage
			End Using
		End Using
	End Function
	''' <summary>
	''' Draws a hooked arrow along the top pointing right, then adds a half-turned copy so the two
	''' arrows form a loop. numberImage, when given, is drawn over the result at (0,5) and then
	''' disposed.
	''' </summary>
	Public Shared Function GetRepeatImage(ByVal colours As ColorElement, ByVal numberImage As Bitmap) As Bitmap
		Using srcImage As New Bitmap(18, 14, Imaging.PixelFormat.Format32bppPArgb)
			Dim backColRgb As Integer = colours.GetMidBackColour(0.7).ToArgb
			Using g As Graphics = Graphics.FromImage(srcImage)
				g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
				g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
				g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
				g.Clear(colours.GetMidBackColour(0.7))

				Using p As New Pen(colours.ForeColour, 2.7)
					Using foreBrush As New SolidBrush(colours.ForeColour)
						g.DrawLines(p, New Point() {New Point(2, 8), New Point(2, 5), New Point(3, 4), New Point(5, 3), New Point(12, 3)})
						g.FillPolygon(foreBrush, New Point() {New Point(12, 0), New Point(16, 3), New Point(12, 6)})
					End Using
				End Using
			End Using

			' The destination is one row shorter than the source, so DrawImageUnscaled drops
			' source row 13.
			Dim destImage As New Bitmap(18, 13, Imaging.PixelFormat.Format32bppPArgb)
			Using g As Graphics = Graphics.FromImage(destImage)
				g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
				g.DrawImageUnscaled(srcImage, New Point(0, 0))

				Dim x, y As Integer, srcColorRgb As Integer
				Dim srcColor As Color
				For y = 0 To 13
					For x = 0 To 17
						srcColor = srcImage.GetPixel(x, y)
						srcColorRgb = srcColor.ToArgb
						' (x,y) maps to (17-x,12-y), a half turn. For example, the tip at (16,3)
						' lands at (1,9), pointing left along the bottom.
						If (srcColorRgb <> backColRgb) Then
							If destImage.GetPixel(17 - x, 12 - y).ToArgb = backColRgb Then
								destImage.SetPixel(17 - x, 12 - y, srcColor)
							End If
						End If
					Next
				Next

				If numberImage IsNot Nothing Then
					Using numberG As Graphics = Graphics.FromImage(destImage)
						numberG.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
						numberG.DrawImageUnscaled(numberImage, New Point(0, 5))
					End Using

					numberImage.Dispose()
				End If

				destImage.MakeTransparent()
				Return destImage
			End Using
		End Using
	End Function
	''' <summary>
	''' Draws three slider tracks at x=3, 9 and 15, each with a handle bar, over colours.BackColour.
	''' Smoothing and pixel offset are off so that one-pixel lines fall on whole pixels.
	''' </summary>
	Public Shared Function GetEqualiserImage(ByVal colours As ColorElement, ByVal barColour As Color) As Bitmap
		Dim bmpEqualiser As New Bitmap(19, 15, Imaging.PixelFormat.Format32bppPArgb)
		Using EqualiserG As Graphics = Graphics.FromImage(bmpEqualiser)
			EqualiserG.SmoothingMode = Drawing2D.SmoothingMode.None
			EqualiserG.PixelOffsetMode = Drawing2D.PixelOffsetMode.None
			EqualiserG.Clear(colours.BackColour)
			' Tracks are 3 pixels wide at alpha 170, with a solid 1-pixel centre line over them
			' that stops one row higher.
			Using trackPen As New Pen(Color.FromArgb(170, colours.ForeColour), 3)
				EqualiserG.DrawLine(trackPen, 3, 2, 3, 13)
				EqualiserG.DrawLine(trackPen, 9, 2, 9, 13)
				EqualiserG.DrawLine(trackPen, 15, 2, 15, 13)
			End Using
			Using forePen As New Pen(colours.ForeColour, 1)
				EqualiserG.DrawLine(forePen, 3, 2, 3, 12)
				EqualiserG.DrawLine(forePen, 9, 2, 9, 12)
				EqualiserG.DrawLine(forePen, 15, 2, 15, 12)
			End Using
			' Each handle is two rows high: left at rows 5-6, middle at rows 10-11, right at rows
			' 6-7.
			Using barPen As New Pen(Color.FromArgb(170, barColour), 1)
				EqualiserG.DrawLine(barPen, 0, 5, 6, 5)
				EqualiserG.DrawLine(barPen, 0, 6, 6, 6)

				EqualiserG.DrawLine(barPen, 7, 10, 11, 10)
				EqualiserG.DrawLine(barPen, 7, 11, 11, 11)

				EqualiserG.DrawLine(barPen, 12, 6, 18, 6)
				EqualiserG.DrawLine(barPen, 12, 7, 18, 7)
			End Using
		End Using
		' The lower-left pixel (0,14) lies outside every track and bar, so the BackColour fill is
		' what becomes transparent.
		bmpEqualiser.MakeTransparent()
		Return bmpEqualiser
	End Function

End Class
