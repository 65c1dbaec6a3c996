''' <summary>
''' Represents a time position as a whole number of milliseconds in one Integer field. It converts
''' implicitly to and from Integer and Long, compares against other positions and against plain
''' numbers, and formats itself as minutes or hours with an optional fraction. Subtracting or adding
''' two positions gives a Duration.
''' </summary>
Friend Structure TimePoint
    Implements IComparable(Of TimePoint)

    Public Sub New(milliSeconds As Integer)
        Me.MilliSeconds = milliSeconds
    End Sub

    ''' <summary>
    ''' CInt throws OverflowException for values beyond the Integer range, about 24.8 days of
    ''' milliseconds.
    ''' </summary>
    Public Sub New(milliSeconds As Long)
        Me.MilliSeconds = CInt(milliSeconds)
    End Sub

    Public Sub New(t As TimePoint)
        Me.MilliSeconds = t.MilliSeconds
    End Sub

    Public Sub New(t As Duration)
        Me.MilliSeconds = t.MilliSeconds
    End Sub

    Public Shared ReadOnly Property Zero As TimePoint
        Get
            Return New TimePoint(0)
        End Get
    End Property

    Public ReadOnly Property Seconds As Double
        Get
            Return Me.MilliSeconds / 1000.0
        End Get
    End Property

    Public ReadOnly Property SecondsToInt As Integer
        Get
            ' Integer division truncates toward zero, so 1999 ms gives 1.
            Return Me.MilliSeconds \ 1000
        End Get
    End Property

    Public ReadOnly Property Minutes As Double
        Get
            Return Me.MilliSeconds / 60000.0
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return ToString(TimeFormatFlags.None)
    End Function

    ''' <summary>
    ''' Example for 3,725,042 ms: the default gives 62:05, since minutes are not wrapped without
    ''' hours; AlwaysShowHours gives 1:02:05, PadTo2Digits makes that 01:02:05, and ShowFraction
    ''' appends .042. Padding applies only to the leading field; later fields always have two
    ''' digits.
    ''' </summary>
    Public Overloads Function ToString(format As TimeFormatFlags) As String
        Dim formatType As String

        If ((format And TimeFormatFlags.PadTo2Digits) = TimeFormatFlags.PadTo2Digits) Then
            formatType = "00"
        Else
            formatType = "0"
        End If

        Dim result As String

        If (format And TimeFormatFlags.AlwaysShowHours) <> TimeFormatFlags.AlwaysShowHours Then
            result = (Me.MilliSeconds \ 60000).ToString(formatType) & ":" & ((Me.MilliSeconds \ 1000) Mod 60) _
                .ToString("00")
        Else
            result = (Me.MilliSeconds \ 3600000).ToString(formatType) & ":" & ((Me.MilliSeconds \ 60000) Mod 60) _
                .ToString("00") & ":" & ((Me.MilliSeconds \ 1000) Mod 60) _
                .ToString("00")
        End If

        If (format And TimeFormatFlags.ShowFraction) = TimeFormatFlags.ShowFraction Then
            result = result & "." & (Me.MilliSeconds Mod 1000) _
                .ToString("000")
        End If

        Return result
    End Function

    Public Shared Widening Operator CType(t As TimePoint) As Integer
        Return t.MilliSeconds
    End Operator

    Public Shared Widening Operator CType(t As TimePoint) As Long
        Return t.MilliSeconds
    End Operator

    Public Shared Widening Operator CType(t As Integer) As TimePoint
        Return New TimePoint(t)
    End Operator

    ''' <summary>
    ''' Goes through the Long constructor, so out-of-range values throw.
    ''' </summary>
    Public Shared Widening Operator CType(t As Long) As TimePoint
        Return New TimePoint(t)
    End Operator

    Public Shared Operator =(t1 As TimePoint, t2 As TimePoint) As Boolean
        Return t1.MilliSeconds = t2.MilliSeconds
    End Operator

    Public Shared Operator <>(t1 As TimePoint, t2 As TimePoint) As Boolean
        Return t1.MilliSeconds <> t2.MilliSeconds
    End Operator

    Public Shared Operator <(t1 As TimePoint, t2 As TimePoint) As Boolean
        Return t1.MilliSeconds < t2.MilliSeconds
    End Operator

    Public Shared Operator <=(t1 As TimePoint, t2 As TimePoint) As Boolean
        Return t1.MilliSeconds <= t2.MilliSeconds
    End Operator

    ''' <summary>
    ''' Only the less-or-equal and greater-or-equal operators have overloads taking plain Integer or
    ''' Long operands.
    ''' </summary>
    Public Shared Operator <=(t1 As TimePoint, t2 As Integer) As Boolean
        Return t1.MilliSeconds <= t2
    End Operator

    Public Shared Operator <=(t1 As Integer, t2 As TimePoint) As Boolean
        Return t1 <= t2.MilliSeconds
    End Operator

    Public Shared Operator <=(t1 As Long, t2 As TimePoint) As Boolean
        Return t1 <= t2.MilliSeconds
    End Operator


    Public Shared Operator >(t1 As TimePoint, t2 As TimePoint) As Boolean
        Return t1.MilliSeconds > t2.MilliSeconds
    End Operator

    Public Shared Operator >=(t1 As TimePoint, t2 As TimePoint) As Boolean
        Return t1.MilliSeconds >= t2.MilliSeconds
    End Operator

    Public Shared Operator >=(t1 As TimePoint, t2 As Integer) As Boolean
        Return t1.MilliSeconds >= t2
    End Operator

    Public Shared Operator >=(t1 As Integer, t2 As TimePoint) As Boolean
        Return t1 >= t2.MilliSeconds
    End Operator

    Public Shared Operator >=(t1 As Long, t2 As TimePoint) As Boolean
        Return t1 >= t2.MilliSeconds
    End Operator

    ''' <summary>
    ''' The difference of two positions is a Duration; for example, 5000 minus 2000 gives 3000 ms.
    ''' </summary>
    Public Shared Operator -(t1 As TimePoint, t2 As TimePoint) As Duration
        Return New Duration(t1.MilliSeconds - t2.MilliSeconds)
    End Operator

    ''' <summary>
    ''' The sum of two positions is also returned as a Duration.
    ''' </summary>
    Public Shared Operator +(t1 As TimePoint, t2 As TimePoint) As Duration
        Return New Duration(t1.MilliSeconds + t2.MilliSeconds)
    End Operator

    ''' <summary>
    ''' Concatenation inserts the raw millisecond count, not formatted time, so appending a 1500 ms
    ''' point to text adds 1500.
    ''' </summary>
    Public Shared Operator &(t1 As String, t2 As TimePoint) As String
        Return t1 & t2.MilliSeconds
    End Operator

    Public Shared Operator &(t1 As TimePoint, t2 As String) As String
        Return t1.MilliSeconds & t2
    End Operator

    ''' <summary>
    ''' Returns the difference itself: negative when this position is earlier, zero when equal.
    ''' </summary>
    Public Function CompareTo(t2 As TimePoint) As Integer Implements IComparable(Of TimePoint).CompareTo
        Return Me.MilliSeconds - t2.MilliSeconds
    End Function

    ''' <summary>
    ''' The only stored value; it is public, so callers may read and write it directly.
    ''' </summary>
    Public MilliSeconds As Integer
End Structure
