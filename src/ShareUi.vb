' Defines ColorElement, a theme colour group with interpolation helpers, and CurrentTheme, a tree
' of shared slots holding the player's ColorElement, ColorSet and Color values. DrawingSurface
' consumes ColorElement when painting.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Structure ColorElement
    ''' <summary>
    ''' This is the default property, so element(0.25) mixes a quarter of the fore colour with three
    ''' quarters of the back colour. The result is opaque, and a weight outside 0 to 1 can leave
    ''' FromArgb out of range.
    ''' </summary>
    Default Public ReadOnly Property GetMidColour(ByVal weight As Double) As Color
        Get
            Return Color.FromArgb(CInt((ForeColour.R * weight + BackColour.R * (1.0 - weight))), _
                            CInt((ForeColour.G * weight + BackColour.G * (1.0 - weight))), _
                            CInt((ForeColour.B * weight + BackColour.B * (1.0 - weight))))
        End Get
    End Property

	Public ReadOnly Property GetMidBackColour(ByVal weight As Double) As Color
		Get
			' With blend style None, returns BackColour whatever the weight. Otherwise, weight 1
			' gives BackColour and 0 gives BackColour2.
			Return If(BackColourBlendStyle = ColorBlendStyle.None, BackColour, Color.FromArgb(CInt((BackColour.R * weight + BackColour2.R * (1.0 - _
				weight))), CInt((BackColour.G * weight + BackColour2.G * (1.0 - weight))), CInt((BackColour.B * weight + BackColour2.B * (1.0 - weight)))))
		End Get
    End Property

	''' <summary>
	''' Mixes an outside colour toward BackColour; weight 1 keeps the outside colour unchanged.
	''' </summary>
	Public ReadOnly Property GetMidBackColour(ByVal colour As Color, ByVal weight As Double) As Color
		Get
			Return Color.FromArgb(CInt((colour.R * weight + BackColour.R * (1.0 - weight))), CInt((colour.G * weight + BackColour.G * (1.0 - weight))), CInt((colour.B * weight + BackColour.B * (1.0 - weight))))
		End Get
    End Property

	Public ReadOnly Property IsBlendedColours() As Boolean
		Get
			' True when either test holds, so style None with two different back colours still
			' counts as blended, a case that DrawingSurface.FillRectangle fills solid.
			Return BackColourBlendStyle <> ColorBlendStyle.None OrElse BackColour <> BackColour2
		End Get
	End Property

    Public BorderColour As Color
    Public BackColour, BackColour2 As Color
    Public BackColourBlendStyle As ColorBlendStyle
    Public ForeColour, ForeColour2 As Color
End Structure

Friend Class CurrentTheme
    Friend Class Colors
        Friend Class Player
            Public Shared Background As ColorElement
            Public Shared DisplayPanel As ColorElement
            Public Shared Volume As ColorElement
            Public Shared VolumeButton As ColorElement
            Public Shared Control As ColorSet
            Public Shared StarRating As ColorSet
            Public Shared SpectrumDefault As Color
            Public Shared SpectrumHigh As Color
            Public Shared SpectrumMedium As Color
            Public Shared SpectrumLow As Color
            Public Shared SpectrumDead As Color
            Public Shared ProgressBar As ColorElement
            Public Shared ProgressButton As ColorElement
            Public Shared SettingActive As Color
        End Class
    End Class
End Class
