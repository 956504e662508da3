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
    ''' Waits for the shown message box with this title and presses Return on it, as a user would.
    ''' </summary>
    Private Sub Answer(ByVal Title As String)
        Assert.True(Process.Start("xdotool", "search --sync --onlyvisible --name """ & Title & """ key Return").WaitForExit(30000), "No box: " & Title)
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

        ' The same name again, through "-" switches in another case, replaces the entry; empty
        ' arguments leave two spaces in a row and a trailing one on the command line.
        Run("-TGL:strings.tgl """" -Name:Hello -DATA:Again """"")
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
        Dim Whole As New TGL.TGLFile()
        Whole.AddUpdate("One", "first", "")
        Whole.WriteTGL(Path.Combine(Folder, "whole.tgl"))
        ' The first stops at "Invalid file format.", the second at "Error in read process.".
        For Each Kept As Byte() In {Encoding.ASCII.GetBytes("Not a TGL file at all."), File.ReadAllBytes(Path.Combine(Folder, "whole.tgl")).Take(40).ToArray()}
            File.WriteAllBytes(Path.Combine(Folder, "other.tgl"), Kept)

            Dim Program As Process = Start("/tgl:other.tgl /name:Hello /data:World")
            Answer("File Error")
            Dim Exited As Boolean = Program.WaitForExit(5000)
            If Not Exited Then Program.Kill()

            Assert.True(Exited, "TGLEdit should end after its box")
            Assert.Equal(Kept, File.ReadAllBytes(Path.Combine(Folder, "other.tgl")))
        Next
    End Sub

    <Fact>
    Public Sub HelpShowsEverySwitch()
        Using Window As New Help()
            For Each Switch As String In {"/tgl:", "/name:", "/data:", "/media:", "/list", "/lfile:", "/help"}
                Assert.Contains(Switch, Window.Controls(0).Text)
            Next
        End Using

        ' An unknown switch opens Help after its box, and nothing is written.
        Dim Program As Process = Start("/tgl:strings.tgl /name:Hello /unknown")
        Answer("Command Line Error")
        Dim Exited As Boolean = Program.WaitForExit(5000)
        If Not Exited Then Program.Kill()
        Assert.False(Exited, "Help should stay open")
        Assert.False(File.Exists(Path.Combine(Folder, "strings.tgl")))
    End Sub

    <Fact>
    Public Sub EntriesWithEmptyFieldsSurviveAReadAndAWrite()
        Dim Written As New TGL.TGLFile()
        Written.AddUpdate("First", "", "")
        Written.AddUpdate("", "Only data", "")
        Written.AddUpdate("Third", "Data € Ω", "media/third.wav")
        Written.WriteTGL(Path.Combine(Folder, "a.tgl"))

        Dim ReadBack As New TGL.TGLFile()
        ReadBack.ReadTGL(Path.Combine(Folder, "a.tgl"))
        ReadBack.WriteTGL(Path.Combine(Folder, "b.tgl"))

        Assert.Equal({"First||", "|Only data|", "Third|Data € Ω|media/third.wav"}, Entries("a.tgl"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(Folder, "a.tgl")), File.ReadAllBytes(Path.Combine(Folder, "b.tgl")))
    End Sub
End Class
