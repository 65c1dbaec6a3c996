''' <summary>
''' Members carry explicit values, with None = -1 meaning no element. Keep existing numbers when
''' adding members.
''' </summary>
Friend Enum ElementType
	None = -1
	Panel = 0
	PrevTrackButton = 1
	PlayPauseButton = 2
	NextTrackButton = 3
	StopTrackButton = 4
	Speaker = 5
	VolumeSlidebar = 6
	VolumeButton = 7
	TrackInfoPanel = 8
	Spectrum = 9
	TrackInfoButton = 10
	TrackText = 11
	TrackLove = 12
	TrackRating = 13
	TrackPosition = 14
	ProgressBar = 15
	EqualiserButton = 16
	LastFmButton = 17
	RepeatButton = 18
	ShuffleButton = 19

	PanelMinusProgressBar = 20
	PlayerPanel = 21
End Enum

Friend Enum ElementAnchor
	None = -1
	Left = 0
	Top = 1
	Right = 2
	Bottom = 3
	HorizontalCenter = 4
	VerticalCenter = 5
End Enum

''' <summary>
''' The record kind byte of a compiled skin. 0 ends the stream and 2 stands for the source skin's
''' root, so neither is used here.
''' </summary>
Friend Enum ElementReplacementStrategy
	SpecialElement = 1
	PlayerPanel = 3
End Enum

''' <summary>
''' The part tag byte of a special element record. None closes the part list.
''' </summary>
Friend Enum ElementPartType
	None = 0
	bitmap = 1
	backgroundcolor = 2
	backgroundcolor2 = 3
	foregroundcolor = 4
	foregroundcolor2 = 5
	bordercolor = 6
	settings = 7
End Enum
