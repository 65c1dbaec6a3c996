Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Form1 reads skin.xml from Application.StartupPath, which inside the test host is the host's
''' own folder, while the source skin, Stretch and Reload resolve against the working directory.
''' So each test puts its skin files in that folder, works from there, and removes them after.
''' </summary>
Public MustInherit Class SkinTestBase
    Implements IDisposable

    Protected ReadOnly Folder As String = Application.StartupPath
    Private ReadOnly writtenFiles As New List(Of String)
    Private ReadOnly previousDirectory As String = Environment.CurrentDirectory
    Private form As Form1

    Protected Sub New()
        Environment.CurrentDirectory = Folder
        MediaPlayManager.CaptureFftData = True
        UserConfiguration.NowPlayingOptions.PlayerShowLoveRating = True
        UserConfiguration.NowPlayingOptions.PlayerShowRating = True
        UserConfiguration.LayoutOptions.PlayerEnlargeProgressBar = False
    End Sub

    ''' <summary>
    ''' Copies the sample skin that the build puts beside the test assembly.
    ''' </summary>
    Protected Sub UseSampleSkin()
        Dim source As String = AppDomain.CurrentDomain.BaseDirectory
        If Path.GetFullPath(source).TrimEnd(Path.DirectorySeparatorChar) = Folder Then Return
        For Each file In {"skin.xml", "sourceskin.xml"}.Concat(Directory.GetFiles(Path.Combine(source, "images")).Select(Function(f) Path.Combine("images", Path.GetFileName(f))))
            WriteFile(file, IO.File.ReadAllBytes(Path.Combine(source, file)))
        Next
    End Sub

    Protected Sub WriteFile(name As String, data As Byte())
        Dim target As String = Written(name)
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        File.WriteAllBytes(target, data)
    End Sub

    ''' <summary>
    ''' The path of a file in the folder that is removed after the test.
    ''' </summary>
    Protected Function Written(name As String) As String
        Dim target As String = Path.Combine(Folder, name)
        writtenFiles.Add(target)
        Return target
    End Function

    Protected Sub WriteFile(name As String, text As String)
        WriteFile(name, System.Text.Encoding.UTF8.GetBytes(text))
    End Sub

    ''' <summary>
    ''' A PNG in horizontal bands of the given colours, top to bottom, each rows pixels high.
    ''' </summary>
    Protected Sub WriteImage(name As String, width As Integer, rows As Integer, ParamArray colours() As Color)
        Using image As New Bitmap(width, rows * colours.Length), stream As New MemoryStream
            For y = 0 To image.Height - 1
                For x = 0 To width - 1
                    image.SetPixel(x, y, colours(y \ rows))
                Next
            Next
            image.Save(stream, Imaging.ImageFormat.Png)
            WriteFile(name, stream.ToArray())
        End Using
    End Sub

    Protected Function OpenForm() As Form1
        form = New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Friend ReadOnly Property Panel As PlayerPanel
        Get
            Return form.Controls.OfType(Of PlayerPanel)().Single()
        End Get
    End Property

    Friend Shared Function Find(id As ElementType) As Element
        Return Array.Find(Skin.ControlElements, Function(e) e.Id = id)
    End Function

    ''' <summary>
    ''' Clicks a checkbox as a user does: it toggles Checked and raises Click.
    ''' </summary>
    Protected Shared Sub Click(box As CheckBox)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Protected Shared Function Render(control As Control) As Bitmap
        Dim image As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(image, New Rectangle(0, 0, control.Width, control.Height))
        Return image
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        For Each file In writtenFiles.Distinct()
            IO.File.Delete(file)
        Next
        For Each folderWritten In writtenFiles.Select(AddressOf Path.GetDirectoryName).Distinct()
            If folderWritten <> Folder AndAlso Not Directory.EnumerateFileSystemEntries(folderWritten).Any() Then Directory.Delete(folderWritten)
        Next
        Environment.CurrentDirectory = previousDirectory
    End Sub
End Class
