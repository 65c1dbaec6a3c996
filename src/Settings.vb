''' <summary>
''' Holds a single process-wide flag for DPI scaling.
''' </summary>
Friend Class Settings
    Public Shared DpiScaling As Boolean
End Class
