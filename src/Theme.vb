''' <summary>
''' Repeat modes, element visual states, and a five-state colour set.
''' </summary>
Friend Enum RepeatMode
	None
	All
	One
End Enum

Friend Enum ElementState
	[Default]
	Highlight
	Disabled
End Enum

Friend Structure ColorSet
	Public [Default], Modified, Disabled, Lowlight, Highlight As ColorElement
End Structure
