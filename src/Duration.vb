''' <summary>
''' Wraps a signed millisecond count held in an Integer, and lets it mix with Integer, Long and
''' TimePoint through implicit conversions, comparisons and arithmetic. Every operator works on
''' MilliSeconds alone, so adding or subtracting a TimePoint yields a plain Duration. The shared
''' ToString builds clock-style or rounded text from a count, steered by TimeFormatFlags bits, and
''' the instance overloads forward to it.
''' </summary>
Structure Duration
	Public Sub New(ByVal milliSeconds As Integer)
		Me.MilliSeconds = milliSeconds
	End Sub
	''' <summary>
	''' The Long must fit in an Integer for CInt to convert it. The widening conversion from Long
	''' below also goes through this constructor.
	''' </summary>
	Public Sub New(ByVal milliSeconds As Int64)
		Me.MilliSeconds = CInt(milliSeconds)
	End Sub
	Public Sub New(ByVal t As Duration)
		Me.MilliSeconds = t.MilliSeconds
	End Sub
	'
	Public Shared ReadOnly Property Zero() As Duration
		Get
			Return New Duration(0)
		End Get
	End Property
	''' <summary>
	''' Uses floating division, so 1500 ms gives 1.5 seconds and 0.025 minutes.
	''' </summary>
	Public ReadOnly Property Seconds() As Double
		Get
			Return Me.MilliSeconds / 1000.0
		End Get
	End Property
	Public ReadOnly Property Minutes() As Double
		Get
			Return Me.MilliSeconds / 60000.0
		End Get
	End Property
	Public Overloads Overrides Function ToString() As String
		Return ToString(Me.MilliSeconds, TimeFormatFlags.None)
	End Function
	Public Overloads Function ToString(ByVal format As TimeFormatFlags) As String
		Return ToString(Me.MilliSeconds, format)
	End Function
	''' <summary>
	''' Flags are tested in a fixed order: AlwaysShowHours wins over Rounded, which wins over
	''' HoursFormat. With none of these set, minutes are not wrapped into hours, so 3,725,000 ms
	''' gives 62:05. PadTo2Digits only widens the leading hour or minute field, and ShowFraction is
	''' appended after whichever branch ran.
	''' </summary>
	Public Overloads Shared Function ToString(ByVal duration As Long, ByVal format As TimeFormatFlags) As String
		Dim result As String
		Dim padding As String
		If (format And TimeFormatFlags.PadTo2Digits) <> 0 Then
			padding = "00"
		Else
			padding = "0"
		End If
		If (format And TimeFormatFlags.AlwaysShowHours) <> 0 Then
			' Total hours are never wrapped: 3,725,000 ms gives 1:02:05, or 01:02:05 with
			' PadTo2Digits.
			Dim ss As String = ((duration \ 1000) Mod 60).ToString("00")
			Dim mm As String = ((duration \ 60000) Mod 60).ToString("00")
			Dim hh As String = (duration \ 3600000).ToString(padding)
			result = hh & ":" & mm & ":" & ss
		ElseIf (format And TimeFormatFlags.Rounded) <> 0 Then
			If duration < 3600000 Then
				' Uses / rather than \, so 5,400,000 ms falls in the hours case and gives 1.5
				' hours.
				result = (duration / 60000).ToString("0.0") + " mins"
			ElseIf duration < 86400000 Then
				result = (duration / 3600000).ToString("0.0") + " hours"
			Else
				result = (duration / 86400000).ToString("0.0") + " days"
			End If
		ElseIf (format And TimeFormatFlags.HoursFormat) <> 0 Then
			' Under an hour, minutes are unpadded (125,000 ms gives 2:05). From one day up,
			' seconds are dropped and days lead, so 90,000,000 ms gives 1d 1:00.
			If duration < 3600000 Then
				Dim ss As String = ((duration \ 1000) Mod 60).ToString("00")
				Dim mm As String = ((duration \ 60000) Mod 60).ToString()
				result = mm + ":" + ss
			ElseIf duration < 86400000 Then
				Dim ss As String = (duration \ 1000 Mod 60).ToString("00")
				Dim mm As String = (duration \ 60000 Mod 60).ToString("00")
				Dim hh As String = (duration \ 3600000).ToString(padding)
				result = hh + ":" + mm + ":" + ss
			Else
				Dim dd As String = (duration \ 86400000).ToString()
				result = dd + "d "
				' Reducing duration here leaves duration Mod 1000 unchanged, so ShowFraction still
				' reads the right milliseconds.
				duration = duration Mod 86400000
				Dim hh As String = (duration \ 3600000).ToString(padding)
				Dim mm As String = (duration \ 60000 Mod 60).ToString("00")
				result = result + hh + ":" + mm
			End If
		Else
			Dim ss As String = (duration \ 1000 Mod 60).ToString("00")
			Dim mm As String = (duration \ 60000).ToString(padding)
			result = mm + ":" + ss
		End If
		If (format And TimeFormatFlags.ShowFraction) <> 0 Then
			' Milliseconds are zero-padded to three digits, so 3,725,042 ms with ShowFraction adds
			' .042.
			Dim ms As String = (duration Mod 1000).ToString("000")
			result = result & "." & ms
		End If
		Return result
	End Function
	Public Shared Widening Operator CType(ByVal t As Duration) As Integer
		Return t.MilliSeconds
	End Operator
	Public Shared Widening Operator CType(ByVal t As Duration) As Long
		Return t.MilliSeconds
	End Operator
	Public Shared Widening Operator CType(ByVal t As Duration) As TimePoint
		Return New TimePoint(t.MilliSeconds)
	End Operator
	Public Shared Widening Operator CType(ByVal t As Integer) As Duration
		Return New Duration(t)
	End Operator
	Public Shared Widening Operator CType(ByVal t As Long) As Duration
		Return New Duration(t)
	End Operator
	Public Shared Widening Operator CType(ByVal t As TimePoint) As Duration
		Return New Duration(t.MilliSeconds)
	End Operator
	Public Shared Operator =(ByVal t1 As Duration, ByVal t2 As Duration) As Boolean
		Return t1.MilliSeconds = t2.MilliSeconds
	End Operator
	Public Shared Operator <>(ByVal t1 As Duration, ByVal t2 As Duration) As Boolean
		Return t1.MilliSeconds <> t2.MilliSeconds
	End Operator
	Public Shared Operator <(ByVal t1 As Duration, ByVal t2 As Duration) As Boolean
		Return t1.MilliSeconds < t2.MilliSeconds
	End Operator
	Public Shared Operator <=(ByVal t1 As Duration, ByVal t2 As Duration) As Boolean
		Return t1.MilliSeconds <= t2.MilliSeconds
	End Operator
	''' <summary>
	''' The mixed Integer and Long overloads compare against the raw millisecond count without
	''' converting to Duration.
	''' </summary>
	Public Shared Operator <=(ByVal t1 As Duration, ByVal t2 As Integer) As Boolean
		Return t1.MilliSeconds <= t2
	End Operator
	Public Shared Operator <=(ByVal t1 As Integer, ByVal t2 As Duration) As Boolean
		Return t1 <= t2.MilliSeconds
	End Operator
	Public Shared Operator <=(ByVal t1 As Long, ByVal t2 As Duration) As Boolean
		Return t1 <= t2.MilliSeconds
	End Operator
	Public Shared Operator >(ByVal t1 As Duration, ByVal t2 As Duration) As Boolean
		Return t1.MilliSeconds > t2.MilliSeconds
	End Operator
	Public Shared Operator >=(ByVal t1 As Duration, ByVal t2 As Duration) As Boolean
		Return t1.MilliSeconds >= t2.MilliSeconds
	End Operator
	Public Shared Operator >=(ByVal t1 As Duration, ByVal t2 As Integer) As Boolean
		Return t1.MilliSeconds >= t2
	End Operator
	Public Shared Operator >=(ByVal t1 As Integer, ByVal t2 As Duration) As Boolean
		Return t1 >= t2.MilliSeconds
	End Operator
	Public Shared Operator >=(ByVal t1 As Long, ByVal t2 As Duration) As Boolean
		Return t1 >= t2.MilliSeconds
	End Operator
	Public Shared Operator -(ByVal t1 As Duration, ByVal t2 As TimePoint) As Duration
		Return New Duration(t1.MilliSeconds - t2.MilliSeconds)
	End Operator
	Public Shared Operator -(ByVal t1 As TimePoint, ByVal t2 As Duration) As Duration
		Return New Duration(t1.MilliSeconds - t2.MilliSeconds)
	End Operator
	Public Shared Operator -(ByVal t1 As Duration, ByVal t2 As Duration) As Duration
		Return New Duration(t1.MilliSeconds - t2.MilliSeconds)
	End Operator
	Public Shared Operator +(ByVal t1 As Duration, ByVal t2 As Duration) As Duration
		Return New Duration(t1.MilliSeconds + t2.MilliSeconds)
	End Operator
	Public Shared Operator +(ByVal t1 As TimePoint, ByVal t2 As Duration) As Duration
		Return New Duration(t1.MilliSeconds + t2.MilliSeconds)
	End Operator
	Public Shared Operator +(ByVal t1 As Duration, ByVal t2 As TimePoint) As Duration
		Return New Duration(t1.MilliSeconds + t2.MilliSeconds)
	End Operator
	''' <summary>
	''' Concatenation uses the raw count, not the formatted text: "t=" &amp; New Duration(1500)
	''' gives t=1500.
	''' </summary>
	Public Shared Operator &(ByVal t1 As String, ByVal t2 As Duration) As String
        Return t1 & t2.MilliSeconds
	End Operator
	Public Shared Operator &(ByVal t1 As Duration, ByVal t2 As String) As String
        Return t1.MilliSeconds & t2
	End Operator

    Public MilliSeconds As Integer
End Structure
