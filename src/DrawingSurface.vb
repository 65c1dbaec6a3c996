' Holds a set of border, fore and back colours for painting, and offers shared helpers that draw
' small glyphs onto a caller's Graphics. Instances are built either from a theme ColorElement or
' from loose colours, and FillRectangle then paints with the stored back colours. DrawSpeaker,
' DrawArrow and the colour-mixing functions need no instance. Several routines change the Graphics
' smoothing and pixel-offset modes and leave them changed for whatever draws next.
Imports SkinCreator.CurrentTheme
Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Class DrawingSurface

	''' <summary>
	''' Copies every colour and the blend style from the theme element, so FillRectangle draws a
	''' gradient only when that element has a blend style and two different back colours.
	''' </summary>
	Public Sub New(ByVal colours As ColorElement)
		Me.BorderColor = colours.BorderColour
		Me.ForeColor = colours.ForeColour
		Me.ForeColor2 = colours.ForeColour2
		Me.BackColor = colours.BackColour
		Me.BackColor2 = colours.BackColour2
		Me.BackColorBlendStyle = colours.BackColourBlendStyle
	End Sub

	''' <summary>
	''' One colour serves for everything, with no blend. ForeColor2 is Empty in the overloads that
	''' do not take it.
	''' </summary>
	Public Sub New(ByVal allColors As Color)
		Me.BorderColor = allColors
		Me.ForeColor = allColors
        Me.ForeColor2 = System.Drawing.Color.Empty
		Me.BackColor = allColors
		Me.BackColor2 = allColors
		Me.BackColorBlendStyle = ColorBlendStyle.None
	End Sub
	Public Sub New(ByVal foreColor As Color, ByVal backColor As Color)
		Me.BorderColor = Color.Empty
		Me.ForeColor = foreColor
        Me.ForeColor2 = System.Drawing.Color.Empty
		Me.BackColor = backColor
		Me.BackColor2 = backColor
		Me.BackColorBlendStyle = ColorBlendStyle.None
	End Sub
	Public Sub New(ByVal foreColor As Color, ByVal foreColor2 As Color, ByVal backColor As Color, ByVal isMidColour As Boolean)
		Me.BorderColor = Color.Empty
		Me.ForeColor = foreColor
		Me.ForeColor2 = foreColor2
		Me.BackColor = backColor
		Me.BackColor2 = backColor
		Me.BackColorBlendStyle = ColorBlendStyle.None
	End Sub

	Public Sub New(ByVal borderColor As Color, ByVal foreColor As Color, ByVal backColor As Color)
		Me.BorderColor = borderColor
		Me.ForeColor = foreColor
        Me.ForeColor2 = System.Drawing.Color.Empty
		Me.BackColor = backColor
		Me.BackColor2 = backColor
		Me.BackColorBlendStyle = ColorBlendStyle.None
	End Sub
	''' <summary>
	''' Only the overloads that take a blend style can make FillRectangle draw a gradient. The
	''' others copy BackColor into BackColor2 and set the style to None.
	''' </summary>
	Public Sub New(ByVal foreColor As Color, ByVal backColor As Color, ByVal backColor2 As Color, ByVal backColorBlendStyle As ColorBlendStyle)
		Me.BorderColor = Color.Empty
		Me.ForeColor = foreColor
        Me.ForeColor2 = System.Drawing.Color.Empty
		Me.BackColor = backColor
		Me.BackColor2 = backColor2
		Me.BackColorBlendStyle = backColorBlendStyle
	End Sub
	Public Sub New(ByVal borderColor As Color, ByVal foreColor As Color, ByVal backColor As Color, ByVal backColor2 As Color, ByVal backColorBlendStyle As ColorBlendStyle)
		Me.BorderColor = borderColor
		Me.ForeColor = foreColor
        Me.ForeColor2 = System.Drawing.Color.Empty
		Me.BackColor = backColor
		Me.BackColor2 = backColor2
		Me.BackColorBlendStyle = backColorBlendStyle
	End Sub

	''' <summary>
	''' Paints a speaker 16 pixels tall. Without sound, it turns smoothing off for crisp pixels,
	''' clears the whole surface to the back colour and draws the cone. The border outline, one
	''' pixel beyond the fore shape above, below and to the left, is drawn only when the border and
	''' fore colours differ. With sound, it clears nothing and adds two anti-aliased right-half arcs
	''' (start -90°, sweep 180°) over whatever the surface already shows.
	''' </summary>
	Public Shared Sub DrawSpeaker(ByVal g As Graphics, ByVal colours As ColorElement, ByVal showSound As Boolean)
		If Not showSound Then
			g.PixelOffsetMode = PixelOffsetMode.None
			g.SmoothingMode = SmoothingMode.None
			g.Clear(colours.BackColour)
			If colours.BorderColour <> colours.ForeColour Then
				Using borderBrush = New SolidBrush(colours.BorderColour)
					g.FillRectangle(borderBrush, New Rectangle(1, 4, 4, 8))
				End Using
				Using borderPen = New Pen(colours.BorderColour)
					g.DrawLine(borderPen, 5, 3, 5, 12)
					g.DrawLine(borderPen, 6, 2, 6, 13)
					g.DrawLine(borderPen, 7, 1, 7, 14)
					g.DrawLine(borderPen, 8, 0, 8, 15)
				End Using
			End If
			Using foreBrush = New SolidBrush(colours.ForeColour)
				g.FillRectangle(foreBrush, New Rectangle(2, 5, 3, 6))
			End Using
			Using forePen = New Pen(colours.ForeColour)
				g.DrawLine(forePen, 5, 4, 5, 11)
				g.DrawLine(forePen, 6, 3, 6, 12)
				g.DrawLine(forePen, 7, 2, 7, 13)
				g.DrawLine(forePen, 8, 1, 8, 14)
			End Using
		Else
			g.PixelOffsetMode = PixelOffsetMode.HighQuality
			g.SmoothingMode = SmoothingMode.HighQuality
			Using forePen = New Pen(colours.ForeColour)
				g.DrawArc(forePen, New Rectangle(9, 5, 3, 5), -90, 180)
				g.DrawArc(forePen, New Rectangle(9, 4, 5, 7), -90, 180)
			End Using
		End If
	End Sub

	''' <summary>
	''' Applies the per-channel shift below to R, G and B. The three-argument FromArgb makes the
	''' result opaque.
	''' </summary>
	Public Shared Function GetLowEmphasisColor(ByVal colour As Color) As Color
		Return Color.FromArgb(GetLowEmphasisColor(colour.R), GetLowEmphasisColor(colour.G), GetLowEmphasisColor(colour.B))
	End Function

	''' <summary>
	''' Linear mix per channel: weight 1 gives foreColor, 0 gives backColor, and 0.25 between R 200
	''' and R 0 gives 50. CInt rounds the result. A weight outside 0 to 1 can push a channel past
	''' 0–255, which FromArgb rejects with an ArgumentException.
	''' </summary>
	Public Shared Function GetMidColor(ByVal foreColor As Color, ByVal backColor As Color, ByVal weight As Double) As Color
		Return Color.FromArgb(CInt((foreColor.R * weight + backColor.R * (1.0 - weight))), CInt((foreColor.G * weight + backColor.G * (1.0 - weight))), CInt((foreColor.B * weight + backColor.B * (1.0 - weight))))
	End Function

	''' <summary>
	''' VB evaluates * before \, so the subtracted term is (color + 32) \ 1216, which is 0 for any
	''' channel from 0 to 255. Channels above 223 therefore come back 95 lower (240 gives 145), and
	''' lower channels come back 76 higher (100 gives 176).
	''' </summary>
	Private Shared Function GetLowEmphasisColor(ByVal color As Integer) As Integer
		If color > 223 Then
			Return color - (76 - (color + 32) \ 64 * 19) - 19
		End If
		Return color + 76 - (color + 32) \ 64 * 19
	End Function

    ''' <summary>
    ''' Fills a triangle in a box stride*3\2 wide and stride*2 tall, centred on bounds and shifted
    ''' right by leftAdjustment plus one pixel. For bounds (0,0,20,20) and stride 4, the box spans x
    ''' 9–15 and y 6–14. With rightToLeft True the point is at (15,10), so the arrow points right;
    ''' with False the point is at (9,10), so it points left.
    ''' </summary>
    Public Shared Sub DrawArrow(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal arrowStride As Integer, ByVal leftAdjustment As Integer, ByVal rightToLeft As Boolean, ByVal colour As Color)
        Dim arrowBounds As New Rectangle(leftAdjustment + bounds.Left + (bounds.Width - arrowStride) \ 2 + 1, bounds.Top + (bounds.Height - arrowStride * 2) \ 2, arrowStride * 3 \ 2, arrowStride * 2)

        Using arrowBrush = New SolidBrush(colour)
            If rightToLeft Then
                g.FillPolygon(arrowBrush, New Point() {arrowBounds.Location, New Point(arrowBounds.Left, arrowBounds.Bottom), _
                              New Point(arrowBounds.Right, arrowBounds.Top + (arrowBounds.Bottom - arrowBounds.Top) \ 2)})
            Else
                g.FillPolygon(arrowBrush, New Point() {New Point(arrowBounds.Left, arrowBounds.Top + (arrowBounds.Bottom - arrowBounds.Top) \ 2), New Point(arrowBounds.Right, arrowBounds.Top), _
                              New Point(arrowBounds.Right, arrowBounds.Bottom)})
            End If
        End Using
    End Sub

	''' <summary>
	''' Does nothing for a zero or negative size, which also keeps LinearGradientBrush from getting
	''' an empty rectangle. A solid fill is used when the style is None or both back colours match.
	''' Every other style gives the same top-to-bottom gradient from BackColor to BackColor2.
	''' </summary>
	Public Sub FillRectangle(ByVal g As Graphics, ByVal bounds As Rectangle)
		 If bounds.Width > 0 AndAlso bounds.Height > 0 Then
			If Me.BackColorBlendStyle = ColorBlendStyle.None OrElse Me.BackColor.Equals(Me.BackColor2) Then
				Using backBrush = New SolidBrush(Me.BackColor)
					g.FillRectangle(backBrush, bounds)
				End Using
			Else
				' Smoothing is switched off before the gradient fill and is not restored
				' afterwards.
				g.SmoothingMode = SmoothingMode.None
				Using gradientBrush = New LinearGradientBrush(bounds, Me.BackColor, Me.BackColor2, LinearGradientMode.Vertical)
					g.FillRectangle(gradientBrush, bounds)
				End Using
			End If
		End If
	End Sub

	''' <summary>
	''' Public fields set by the constructors. BorderColor is Color.Empty in the overloads that take
	''' no border colour.
	''' </summary>
	Public BorderColor As Color
	Public ForeColor As Color
	Public ForeColor2 As Color
	Public BackColor As Color
	Public BackColor2 As Color
	Public BackColorBlendStyle As ColorBlendStyle

End Class
