''' <summary>
''' Bit flags, each a distinct power of two, combinable with Or.
''' </summary>
<Flags()> _
Friend Enum TimeFormatFlags
	None = 0
	ShowFraction = 1
	HoursFormat = 2
	AlwaysShowHours = 4
	PadTo2Digits = 8
	Rounded = 16
End Enum
