''' <summary>
''' Lists the three playback states: playing, paused and stopped.
''' </summary>
Friend Class Media
    Public Enum PlayState
        Playing
        Paused
        Stopped
    End Enum
End Class
