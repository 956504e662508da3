''' <summary>
''' Runs as a command-line tool the first time the form is shown. It splits the raw command line
''' into arguments and reads switches from them, which choose one of two modes: list mode or
''' single-entry mode. Both modes load any existing TGL file into a TGL.TGLFile, apply AddUpdate
''' calls, write the file back and exit the application, with TextBox1 and ProgressBar1 showing each
''' stage. A bad switch, a missing required switch or a help switch opens the Help form and closes
''' this one instead.
''' </summary>
Friend Class Form1
	Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		Dim i, iCount As Integer
        Dim CMD As String = System.Environment.CommandLine
		Dim TempArr(), CMDArr() As String

		Dim CMDChars As Char
		Dim inQuotes As Boolean = False
		Dim argMax As Integer = 0

		ProgressBar1.Value = 0

        ReDim CMDArr(0)
		' Splits on spaces outside double quotes, and the quotes themselves are dropped, so prog
		' /name:"a b" -list gives the slots prog, /name:a b and -list; slot 0 always holds the
		' program path.
		For i = 0 To CMD.Length - 1
            CMDChars = CMD.Chars(i)

			If CMDChars = """" And inQuotes = True Then
				inQuotes = False
			ElseIf CMDChars = """" And inQuotes = False Then
				inQuotes = True
			ElseIf inQuotes = True Then
                CMDArr(argMax) = CMDArr(argMax) & CMDChars
			ElseIf inQuotes = False And CMDChars = " " Then
				argMax = argMax + 1
				' The array grows by exactly one slot per separating space. The new slot starts as
				' Nothing, which VB concatenation treats as an empty string.
				If argMax > (CMDArr.Length - 1) Then
					ReDim TempArr(argMax)
					For iCount = 0 To argMax - 1
						TempArr(iCount) = CMDArr(iCount)
					Next iCount
					CMDArr = TempArr
					TempArr = Nothing
				End If
			Else
                CMDArr(argMax) = CMDArr(argMax) & CMDChars
            End If


        Next

        Dim UseList1 As Boolean = False
        Dim TGLString As String = ""
        Dim ListString As String = ""
        Dim NameString As String = ""
        Dim DatString As String = ""
        Dim MediaString As String = ""

        ' A length of 1 means only the program path was given, so there are no switches to act on.
        If CMDArr.Length > 1 Then

            For iCount = 1 To CMDArr.Length - 1
                ' Two spaces in a row, or a trailing one, leave a slot empty; it is skipped.
                If CMDArr(iCount) = "" Then
                    Continue For
                End If

                ' Switches match by prefix, ignore case and accept / or -. Remove strips the
                ' prefix length, so -TGL:out.tgl becomes out.tgl. A repeated switch overwrites the
                ' earlier value.
                If CMDArr(iCount).ToLower.StartsWith("/list") Or CMDArr(iCount).ToLower.StartsWith("-list") Then
                    UseList1 = True
                ElseIf CMDArr(iCount).ToLower.StartsWith("/tgl:") Or CMDArr(iCount).ToLower.StartsWith("-tgl:") Then
                    TGLString = CMDArr(iCount).Remove(0, 5)
                ElseIf CMDArr(iCount).ToLower.StartsWith("/lfile:") Or CMDArr(iCount).ToLower.StartsWith("-lfile:") Then
                    ListString = CMDArr(iCount).Remove(0, 7)
                ElseIf CMDArr(iCount).ToLower.StartsWith("/name:") Or CMDArr(iCount).ToLower.StartsWith("-name:") Then
                    NameString = CMDArr(iCount).Remove(0, 6)
                ElseIf CMDArr(iCount).ToLower.StartsWith("/data:") Or CMDArr(iCount).ToLower.StartsWith("-data:") Then
                    DatString = CMDArr(iCount).Remove(0, 6)
                ElseIf CMDArr(iCount).ToLower.StartsWith("/media:") Or CMDArr(iCount).ToLower.StartsWith("-media:") Then
                    MediaString = CMDArr(iCount).Remove(0, 7)
                ElseIf CMDArr(iCount).ToLower.StartsWith("/help") Or CMDArr(iCount).ToLower.StartsWith("-help") Then
                    DisplayHelp()
                    Exit Sub
                Else
                    ' Any unrecognised argument aborts the whole run before any file is touched.
                    MsgBox("Error: " & CMDArr(iCount), MsgBoxStyle.Critical, "Command Line Error")
                    DisplayHelp()
                    Exit Sub
                End If

            Next

        Else
            MsgBox("Error: No Commands", MsgBoxStyle.Critical, "Command Line Error")
            DisplayHelp()
            Exit Sub
        End If

        ' List mode needs an existing list file. Direct mode needs only a name, while data and
        ' media may stay empty. The TGL path is not checked here; if it does not exist, a new
        ' empty TGLFile is written.
        If UseList1 Then
            If Not System.IO.File.Exists(ListString) Then
                MsgBox("Error: No List File", MsgBoxStyle.Critical, "Command Line Error")
                DisplayHelp()
            Else
                UseList(TGLString, ListString)
            End If
        Else
            If NameString = "" Then
                MsgBox("Error: No String Name", MsgBoxStyle.Critical, "Command Line Error")
                DisplayHelp()
            Else
                DirectString(TGLString, NameString, DatString, MediaString)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Help is shown before this form closes; Help's own handlers end the process.
    ''' </summary>
    Public Sub DisplayHelp()
        My.Forms.Help.Show()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Applies one AddUpdate per list-file line. The line is split on ";" into at most three parts,
    ''' name;data;media, and any missing part is passed as "". For example, a;b;c;d gives a, b and
    ''' c;d.
    ''' </summary>
    Public Sub UseList(ByVal TGLFile As String, ByVal ListFile As String)
        Dim LFStream As System.IO.FileStream
        Dim LFRead As System.IO.StreamReader

        Dim InString As String
        Dim StringArr() As String

        Dim TGLData As TGL.TGLFile = New TGL.TGLFile()
        TextBox1.Text = "Loading TGL File..."
        If System.IO.File.Exists(TGLFile) Then
            TGLData.ReadTGL(TGLFile)
        End If
        ProgressBar1.Value = 25
        TextBox1.Text = TextBox1.Text & vbCrLf & "Updating TGL..."

        LFStream = New System.IO.FileStream(ListFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        LFRead = New System.IO.StreamReader(LFStream)

        Do While Not LFRead.EndOfStream
            InString = LFRead.ReadLine
            StringArr = InString.Split(";", 3, StringSplitOptions.None)

            Select Case StringArr.Length
                Case 3
                    TGLData.AddUpdate(StringArr(0), StringArr(1), StringArr(2))
                Case 2
                    TGLData.AddUpdate(StringArr(0), StringArr(1), "")
                Case 1
                    TGLData.AddUpdate(StringArr(0), "", "")
            End Select
            ' Maps stream position onto 25 to 75, so 500 of 1000 bytes gives 25 + 25 = 50.
            ' Position counts bytes the reader has buffered, so the bar can run ahead of the lines
            ' processed.
            ProgressBar1.Value = 25 + (50 * LFStream.Position / LFStream.Length)
        Loop


        ProgressBar1.Value = 75
        TextBox1.Text = TextBox1.Text & vbCrLf & "Writing TGL File..."
        LFStream.Close()

        TGLData.WriteTGL(TGLFile)
        ProgressBar1.Value = 100
        TextBox1.Text = TextBox1.Text & vbCrLf & "Done"
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Works like UseList but with a single entry, so the progress steps are fixed values.
    ''' </summary>
    Public Sub DirectString(ByVal TGLFile As String, ByVal Name As String, ByVal Data As String, ByVal Media As String)

        Dim TGLData As TGL.TGLFile = New TGL.TGLFile()
        TextBox1.Text = "Loading TGL File..."
        If System.IO.File.Exists(TGLFile) Then
            TGLData.ReadTGL(TGLFile)
        End If

        ProgressBar1.Value = 45
        TextBox1.Text = TextBox1.Text & vbCrLf & "Updating TGL..."
        TGLData.AddUpdate(Name, Data, Media)

        ProgressBar1.Value = 55
        TextBox1.Text = TextBox1.Text & vbCrLf & "Writing TGL File..."
        TGLData.WriteTGL(TGLFile)
        ProgressBar1.Value = 100
        TextBox1.Text = TextBox1.Text & vbCrLf & "Done"
        Application.Exit()
    End Sub


End Class
