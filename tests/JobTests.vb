Public Class JobTests

    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Starts the built TGLEdit.exe under mono in the test's folder, as a user would.
    ''' </summary>
    Private Function Start(ByVal Switches As String) As Process
        Dim Exe As String = GetType(TGL).Assembly.Location
        Return Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & Switches) With {.WorkingDirectory = Folder, .UseShellExecute = False})
    End Function

    Private Sub Run(ByVal Switches As String)
        Assert.True(Start(Switches).WaitForExit(60000), "TGLEdit did not exit: " & Switches)
    End Sub

    ''' <summary>
    ''' Reads a TGL file as the format lays it out, each entry as "name|data|media", taking each
    ''' string from the offset that its entry gives within its block.
    ''' </summary>
    Private Function Entries(ByVal FileName As String) As String()
        Dim Bytes As Byte() = File.ReadAllBytes(Path.Combine(Folder, FileName))
        Assert.Equal(New Integer() {&H1701, 1, 0}, {BitConverter.ToInt32(Bytes, 0), BitConverter.ToInt32(Bytes, 4), BitConverter.ToInt32(Bytes, 8)})
        Dim Count As Integer = BitConverter.ToInt32(Bytes, 12)
        Dim Blocks(2) As String
        Dim Position As Integer = 16 + 12 * Count
        For k As Integer = 0 To 2
            Dim Size As Integer = BitConverter.ToInt32(Bytes, Position) * If(k = 1, 2, 1)
            Blocks(k) = If(k = 1, Encoding.Unicode, Encoding.ASCII).GetString(Bytes, Position + 4, Size)
            Position += 4 + Size
        Next
        Assert.Equal(Bytes.Length, Position)
        Return Enumerable.Range(0, Count).Select(Function(i) String.Join("|", Enumerable.Range(0, 3).Select(Function(k) Blocks(k).Substring(BitConverter.ToInt32(Bytes, 16 + 12 * i + 4 * k)).Split(ChrW(0))(0)))).ToArray()
    End Function

    <Fact>
    Public Sub DirectModeCreatesTheFileThenReplacesTheEntry()
        Run("/tgl:strings.tgl /name:Hello ""/data:Hello World"" ""/media:snd\hello.wav""")
        Assert.Equal({"Hello|Hello World|snd/hello.wav"}, Entries("strings.tgl"))

        ' The same name again, through "-" switches in another case, replaces the entry.
        Run("-TGL:strings.tgl -Name:Hello -DATA:Again")
        Assert.Equal({"Hello|Again|"}, Entries("strings.tgl"))
    End Sub

    <Fact>
    Public Sub ListModeUpdatesAnExistingFileLineByLine()
        Dim Existing As New TGL.TGLFile()
        Existing.AddUpdate("Two", "old", "old.wav")
        Existing.WriteTGL(Path.Combine(Folder, "strings.tgl"))
        File.WriteAllText(Path.Combine(Folder, "list.txt"), "One" & vbLf & "Two;d2" & vbLf & "Three;d3;m3" & vbLf & "Four;d4;m4;x" & vbLf)

        Run("/list /tgl:strings.tgl /lfile:list.txt /name:Ignored")

        Assert.Equal({"Two|d2|", "One||", "Three|d3|m3", "Four|d4|m4;x"}, Entries("strings.tgl"))
    End Sub

    <Fact>
    Public Sub AFileThatIsNotATGLFileIsNeverOverwritten()
        Dim Other As Byte() = Encoding.ASCII.GetBytes("Not a TGL file at all.")
        File.WriteAllBytes(Path.Combine(Folder, "other.tgl"), Other)

        Dim Program As Process = Start("/tgl:other.tgl /name:Hello /data:World")
        ' It waits at its "Invalid file format." box, so it is ended here.
        Dim Exited As Boolean = Program.WaitForExit(5000)
        If Not Exited Then Program.Kill()

        Assert.False(Exited, "TGLEdit should stop at its message box")
        Assert.Equal(Other, File.ReadAllBytes(Path.Combine(Folder, "other.tgl")))
    End Sub

    <Fact>
    Public Sub HelpShowsEverySwitch()
        Using Window As New Help()
            For Each Switch As String In {"/tgl:", "/name:", "/data:", "/media:", "/list", "/lfile:", "/help"}
                Assert.Contains(Switch, Window.Controls(0).Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EntriesWithEmptyFieldsSurviveAReadAndAWrite()
        Dim Written As New TGL.TGLFile()
        Written.AddUpdate("First", "", "")
        Written.AddUpdate("", "Only data", "")
        Written.AddUpdate("Third", "Data", "media/third.wav")
        Written.WriteTGL(Path.Combine(Folder, "a.tgl"))

        Dim ReadBack As New TGL.TGLFile()
        ReadBack.ReadTGL(Path.Combine(Folder, "a.tgl"))
        ReadBack.WriteTGL(Path.Combine(Folder, "b.tgl"))

        Assert.Equal({"First||", "|Only data|", "Third|Data|media/third.wav"}, Entries("a.tgl"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(Folder, "a.tgl")), File.ReadAllBytes(Path.Combine(Folder, "b.tgl")))
    End Sub
End Class
