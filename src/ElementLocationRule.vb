''' <summary>
''' Describes one element edge as an anchor on another element plus an integer offset;
''' AbsoluteLocation holds the resolved coordinate that Element's edge properties read and write.
''' </summary>
Friend Structure ElementLocationRule
    Public Anchor As ElementAnchor
    Public Offset As Integer
    Public RelativeTo As ElementType
    Public AbsoluteLocation As Integer

    Public Sub New(anchor As ElementAnchor, offset As Integer, relativeTo As ElementType)
        Me.Anchor = anchor
        Me.Offset = offset
        Me.RelativeTo = relativeTo
    End Sub

    ''' <summary>
    ''' Center anchors report Left or Top; every other anchor returns itself.
    ''' </summary>
    Public ReadOnly Property RelativeToAnchor As ElementAnchor
        Get
            Select Case Anchor
                Case ElementAnchor.HorizontalCenter
                    Return ElementAnchor.Left

                Case ElementAnchor.VerticalCenter
                    Return ElementAnchor.Top

                Case Else
                    Return Anchor
            End Select
        End Get
    End Property
End Structure
