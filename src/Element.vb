''' <summary>
''' Holds one skin element: its id and parent, four layout rules whose AbsoluteLocation values are
''' its left, top, right and bottom edges, and one or more image sets, each an array indexed by
''' ElementState. Edges are inclusive, so Width, Height, Size and Bounds add 1 to the difference
''' between opposite edges. ImageIndex picks which set the single-state Images property and
''' DefaultSize read, while the indexed overloads reach any set directly.
''' </summary>
Friend Class Element
    Public Id As ElementType
    Public Parent As ElementType
    ''' <summary>
    ''' Holds four entries once constructed from two or four: index 0 is left, 1 top, 2 right and 3
    ''' bottom, as the edge properties read them.
    ''' </summary>
    Public LayoutRules() As ElementLocationRule
    Public State As ElementState
    Public DrawButtonIcon As Boolean = True
    ''' <summary>
    ''' Selects the image set used by Images(state) and DefaultSize; the constructor resets it to 0.
    ''' </summary>
    Public ImageIndex As Integer
    Public StretchY1 As Integer ' allowed stretch area on y axis
    Public StretchY2 As Integer ' allowed stretch area on y axis
    Public StretchX1 As Integer ' allowed stretch area on x axis
    Public StretchX2 As Integer ' allowed stretch area on x axis
    Private imageList()() As Bitmap

    Public Sub New()
    End Sub

    Public Sub New(elementId As ElementType, rules() As ElementLocationRule, images()() As Bitmap, parentId As ElementType,
                   drawButtonIcon As Boolean, Optional stretchY1 As Integer = 0, Optional stretchY2 As Integer = 0,
                   Optional stretchX1 As Integer = 0, Optional stretchX2 As Integer = 0)
        Me.Id = elementId
        Me.Parent = parentId

        ' A two-rule layout gives only left and top; Array.Resize keeps those two and adds right
        ' and bottom entries, which are then marked relative to None.
        If rules.Length = 2 Then
            Array.Resize(rules, 4)
            rules(2).RelativeTo = ElementType.None
            rules(3).RelativeTo = ElementType.None
        End If

        Me.LayoutRules = rules
        Me.ImageIndex = 0
        Me.imageList = images
        Me.DrawButtonIcon = drawButtonIcon
        Me.StretchY1 = stretchY1
        Me.StretchY2 = stretchY2
        Me.StretchX1 = stretchX1
        Me.StretchX2 = stretchX2

        ' Highlight (slot 1) and disabled (slot 2) images fall back to the default image in slot 0
        ' of the same set, so each set needs at least three slots, and a set with no default image
        ' stays empty.
        If images IsNot Nothing Then
            For i = 0 To images.Length - 1
                If imageList(i)(1) Is Nothing Then imageList(i)(1) = imageList(i)(0)
                If imageList(i)(2) Is Nothing Then imageList(i)(2) = imageList(i)(0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns a signed extent from the anchor edge to the opposite edge: positive from Left or
    ''' Top, negative from Right or Bottom, and 0 for center anchors or a missing default image. It
    ''' is one less than the pixel size because edges are inclusive, so a 20-pixel-wide image gives
    ''' 19 from Left, and an element with Left 5 ends at 24.
    ''' </summary>
    Public ReadOnly Property DefaultSize(anchor As ElementAnchor) As Integer
        Get
            ' TrackRating uses a fixed 64 by 11 extent instead of an image.
            If Id = ElementType.TrackRating Then
                Select Case anchor
                    Case ElementAnchor.Left
                        Return 64

                    Case ElementAnchor.Right
                        Return -64

                    Case ElementAnchor.Top
                        Return 11

                    Case ElementAnchor.Bottom
                        Return -11

                End Select
            Else
                Dim img As Bitmap = Images(ElementState.Default)

                If img IsNot Nothing Then
                    Select Case anchor
                        Case ElementAnchor.Left
                            Return img.Width - 1

                        Case ElementAnchor.Right
                            Return -img.Width + 1

                        Case ElementAnchor.Top
                            Return img.Height - 1

                        Case ElementAnchor.Bottom
                            Return -img.Height + 1
                    End Select
                End If
            End If

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Built from the Left and Top extents, so a 20 by 10 image yields 19 by 9.
    ''' </summary>
    Public ReadOnly Property DefaultSize() As Size
        Get
            Return New Size(DefaultSize(ElementAnchor.Left), DefaultSize(ElementAnchor.Top))
        End Get
    End Property

    Public ReadOnly Property Location As Point
        Get
            Return New Point(Me.Left, Me.Top)
        End Get
    End Property

    Public ReadOnly Property Size As Size
        Get
            ' Example: Left 10 and Right 29 give a width of 20.
            Return New Size(Me.Right - Me.Left + 1, Me.Bottom - Me.Top + 1)
        End Get
    End Property

    Public ReadOnly Property Bounds As Rectangle
        Get
            Return New Rectangle(Me.Left, Me.Top, Me.Right - Me.Left + 1, Me.Bottom - Me.Top + 1)
        End Get
    End Property

    Public Property Left As Integer
        Get
            Return Me.LayoutRules(0).AbsoluteLocation
        End Get
        Set(value As Integer)
            Me.LayoutRules(0).AbsoluteLocation = value
        End Set
    End Property

    Public Property Right As Integer
        Get
            Return Me.LayoutRules(2).AbsoluteLocation
        End Get
        Set(value As Integer)
            Me.LayoutRules(2).AbsoluteLocation = value
        End Set
    End Property

    Public Property Top As Integer
        Get
            Return Me.LayoutRules(1).AbsoluteLocation
        End Get
        Set(value As Integer)
            Me.LayoutRules(1).AbsoluteLocation = value
        End Set
    End Property

    Public Property Bottom As Integer
        Get
            Return Me.LayoutRules(3).AbsoluteLocation
        End Get
        Set(value As Integer)
            Me.LayoutRules(3).AbsoluteLocation = value
        End Set
    End Property

    Public ReadOnly Property Width As Integer
        Get
            Return Me.Right - Me.Left + 1
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return Me.Bottom - Me.Top + 1
        End Get
    End Property

    Public ReadOnly Property ImageSetCount As Integer
        Get
            Return Me.imageList.Length
        End Get
    End Property

    Public Property Images(state As ElementState) As Bitmap
        Get
            Return imageList(ImageIndex)(state)
        End Get
        Set(value As Bitmap)
            imageList(ImageIndex)(state) = value
        End Set
    End Property

    Public Property Images(index As Integer, state As ElementState) As Bitmap
        Get
            Return imageList(index)(state)
        End Get
        Set(value As Bitmap)
            imageList(index)(state) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored array of that set itself, so writes to its slots change the element's
    ''' images.
    ''' </summary>
    Public ReadOnly Property Images(index As Integer) As Bitmap()
        Get
            Return imageList(index)
        End Get
    End Property

    ''' <summary>
    ''' Replaces every set at once; unlike the constructor, it does not fill missing highlight or
    ''' disabled slots.
    ''' </summary>
    Public Sub SetImages(value()() As Bitmap)
        Me.imageList = value
    End Sub

    Public Sub SetImages(index As Integer, value As Bitmap())
        Me.imageList(index) = value
    End Sub
End Class
