''' <summary>
''' Groups shared option flags under three nested classes for now-playing, player and layout
''' settings; the two player display flags for love and rating start True, and every other option
''' starts at its type's default.
''' </summary>
Friend Class UserConfiguration
    Public Class NowPlayingOptions
        Public Shared PlayerShowLoveRating As Boolean = True
        Public Shared PlayerShowRating As Boolean = True
    End Class

    Public Class PlayerOptions
        Public Shared EqualiserEnabled As Boolean
        Public Shared DspEnabled As Boolean
        Public Shared TrackRepeatMode As RepeatMode
        Public Shared ShuffleEnabled As Boolean
        Public Shared AutoDjEnabled As Boolean
    End Class

    Public Class LayoutOptions
        Public Shared PlayerShowRemainingTime As Boolean
        Public Shared PlayerEnlargeProgressBar As Boolean
    End Class
End Class
