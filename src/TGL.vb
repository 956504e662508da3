' Saves and loads a list of named entries, each with a text and a media file name, in a binary
' package. The package holds a header of four integers and a table of three start offsets per
' entry. After that come three blocks holding all names, all texts and all media names, each
' string ending in a zero. TGLFile keeps the entries in vStrings: AddUpdate inserts or replaces
' them by name, WriteTGL serializes them and ReadTGL rebuilds the array from a file. ReadTGL ends
' the whole program on a bad header or a read error rather than returning.
Option Explicit On 

Imports System.IO

Public Class TGL

    ''' <summary>
    ''' These are the first three header integers, written in this order, and ReadTGL stops the
    ''' program unless each one matches exactly.
    ''' </summary>
    Private Const MAGIC_NUMBER As Integer = &H1701
    Private Const MAJOR_VER_NUM As Integer = 1
    Private Const MINOR_VER_NUM As Integer = 0
    Private Const PACKAGE_EXTENSION As String = "tgl"

    Public Class TGLString
        Public StringData As String
        Public StringName As String
        Public MediaFileName As String
        Public Sub New()
        End Sub
        Public Sub New(ByVal Name As String, ByVal Data As String, ByVal Media As String)
            StringName = Name
            StringData = Data
            MediaFileName = Media
        End Sub
    End Class

    Public Class TGLFile

        ''' <summary>
        ''' The array starts empty, so writing before any AddUpdate produces a count of zero and
        ''' three zero-length blocks.
        ''' </summary>
        Private vStrings() As TGLString = New TGLString() {}
        Public Sub WriteTGL(ByVal OutputFileName As String)
            Dim i As Integer
            Dim thString As TGL.TGLString
            Dim strStreamer As FileStream
            Dim binStreamer As BinaryWriter
            Dim strChar As Integer
            Dim lngSName As Integer
            Dim lngSMedia As Integer
            Dim lngSData As Integer
            Dim SName As String
            Dim SMedia As String
            Dim SData As String
            Dim StrAll As String = ""
            Dim StrAllInfo As String = ""
            Dim strAllMedia As String = ""
            On Error GoTo WriteError
            strStreamer = New FileStream(OutputFileName, FileMode.Create, FileAccess.Write, FileShare.None)
            binStreamer = New BinaryWriter(strStreamer)
            binStreamer.Write(MAGIC_NUMBER)
            binStreamer.Write(MAJOR_VER_NUM)
            binStreamer.Write(MINOR_VER_NUM)
            binStreamer.Write(vStrings.Length)
            binStreamer.Flush()
            'Write the text
            For i = 0 To vStrings.Length - 1
                thString = vStrings(i)
                ' Each entry records where its strings begin, so the running offsets are written
                ' before this entry's lengths are added. For example, names "ab" and "c" give name
                ' offsets 0 and 3 and a five-character name block "ab", zero, "c", zero.
                binStreamer.Write(lngSName)
                binStreamer.Write(lngSData)
                binStreamer.Write(lngSMedia)
                SName = thString.StringName
                SData = thString.StringData
                ' Backslashes in media paths are stored as forward slashes.
                SMedia = Replace(thString.MediaFileName, "\", "/")
                StrAll = StrAll & SName & Chr(&H0)
                StrAllInfo = StrAllInfo & SData & Chr(&H0)
                strAllMedia = strAllMedia & SMedia & Chr(&H0)
                ' The +1 counts the zero terminator appended above.
                lngSName = lngSName + Len(SName) + 1
                lngSData = lngSData + Len(SData) + 1
                lngSMedia = lngSMedia + Len(SMedia) + 1
                binStreamer.Flush()
            Next i
            'We have an array of characters
            binStreamer.Write(lngSName)
            ' The final running total, written just before, is the block length, and ReadTGL uses
            ' it as the end offset of the last entry. Names and media names take one byte per
            ' character.
            For strChar = 1 To lngSName
                binStreamer.Write(CByte(Asc(StrAll.Chars(strChar - 1))))
            Next strChar
            'Write unicode strings
            binStreamer.Write(lngSData)
            For strChar = 1 To lngSData
                ' Texts take two bytes per character, so their offsets and length count
                ' characters, not bytes.
                binStreamer.Write(CUShort(AscW(StrAllInfo.Chars(strChar - 1))))
            Next strChar
            binStreamer.Write(lngSMedia)
            For strChar = 1 To lngSMedia
                binStreamer.Write(CByte(Asc(strAllMedia.Chars(strChar - 1))))
            Next strChar
            strStreamer.Close()
            Exit Sub
WriteError:
            ' Callers get no error back, and only this message reports the failure.
            MessageBox.Show("Error in write process.", "File Error")
            Exit Sub
        End Sub
        Public Sub ReadTGL(ByVal InputFileName As String)
            Dim j As Integer
            Dim i As Integer
            Dim strStreamer As FileStream
            Dim binStreamer As BinaryReader
            Dim strChar As Integer
            Dim lngIndOffset() As Integer
            Dim lngDatOffset() As Integer
            Dim lngMedOffset() As Integer
            Dim maxStrI As Integer
            Dim StrAll As String
            Dim StrAllInfo As String
            Dim strAllMedia As String
            On Error GoTo ReadError
            strStreamer = New FileStream(InputFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            binStreamer = New BinaryReader(strStreamer)
            strChar = binStreamer.ReadInt32()
            ' End terminates the whole application, not just this read.
            If MAGIC_NUMBER <> strChar Then
                MessageBox.Show("Invalid file format.", "File Error")
                End
            End If
            strChar = binStreamer.ReadInt32()
            If MAJOR_VER_NUM <> strChar Then
                MessageBox.Show("Invalid file format.", "File Error")
                End
            End If
            strChar = binStreamer.ReadInt32()
            If MINOR_VER_NUM <> strChar Then
                MessageBox.Show("Invalid file format.", "File Error")
                End
            End If
            maxStrI = binStreamer.ReadInt32()
            ' Each table entry takes 12 bytes (three Int32), so a count that the remaining bytes
            ' cannot hold is rejected before any array is sized.
            If maxStrI < 0 OrElse maxStrI > (strStreamer.Length - strStreamer.Position) \ 12 Then
                GoTo ReadError
            End If
            ' The extra slot at index maxStrI receives each block's total length, serving as the
            ' end offset of the last entry.
            ReDim lngIndOffset(maxStrI)
            ReDim lngDatOffset(maxStrI)
            ReDim lngMedOffset(maxStrI)
            For i = 0 To maxStrI - 1
                lngIndOffset(i) = binStreamer.ReadInt32()
                lngDatOffset(i) = binStreamer.ReadInt32()
                lngMedOffset(i) = binStreamer.ReadInt32()
            Next i
            ' After the loop, i equals maxStrI, so the block lengths land in the extra slot.
            lngIndOffset(i) = binStreamer.ReadInt32()
            If lngIndOffset(i) > strStreamer.Length - strStreamer.Position Then
                GoTo ReadError
            End If
            ' The leading space shifts every file offset by one, which the Substring calls undo
            ' with +1.
            StrAll = " "
            For j = 1 To lngIndOffset(i)
                strChar = binStreamer.ReadByte()
                If strChar = 0 Then
                    ' Zeros, including terminators, become character 1, and the terminators are
                    ' later dropped by the -1 in each Substring length.
                    strChar = &H1
                End If
                StrAll = StrAll & Chr(strChar)
            Next j
            lngDatOffset(i) = binStreamer.ReadInt32()
            ' CLng keeps the doubled length from overflowing Integer.
            If CLng(lngDatOffset(i)) * 2 > strStreamer.Length - strStreamer.Position Then
                GoTo ReadError
            End If
            StrAllInfo = " "
            For j = 1 To lngDatOffset(i)
                strChar = binStreamer.ReadByte()
                ' Reads the two bytes low byte first, matching the UShort that WriteTGL wrote.
                strChar = strChar + 256 * binStreamer.ReadByte()
                If strChar = 0 Then
                    strChar = &H1
                End If
                StrAllInfo = StrAllInfo & ChrW(strChar)
            Next j
            lngMedOffset(i) = binStreamer.ReadInt32()
            If lngMedOffset(i) > strStreamer.Length - strStreamer.Position Then
                GoTo ReadError
            End If
            strAllMedia = " "
            For j = 1 To lngMedOffset(i)
                strChar = binStreamer.ReadByte()
                If strChar = 0 Then
                    strChar = &H1
                End If
                strAllMedia = strAllMedia & Chr(strChar)
            Next j
            binStreamer.Close()
            strStreamer.Close()
            strStreamer.Dispose()
            ' A count of zero gives ReDim vStrings(-1), an empty array.
            ReDim vStrings(maxStrI - 1)
            For i = 0 To maxStrI - 1
                ' With name offsets 0 and 3 and a total of 5, StrAll is a space, "ab", char 1,
                ' "c", char 1. Entry 0 takes Substring(1, 2) = "ab" and entry 1 takes Substring(4,
                ' 1) = "c". Offsets that decrease or exceed a block make Substring fail, and On
                ' Error sends that to ReadError.
                vStrings(i) = New TGL.TGLString(StrAll.Substring(lngIndOffset(i) + 1, lngIndOffset(i + 1) - lngIndOffset(i) - 1), StrAllInfo.Substring(lngDatOffset(i) + 1, lngDatOffset(i + 1) - lngDatOffset(i) - 1), strAllMedia.Substring(lngMedOffset(i) + 1, lngMedOffset(i + 1) - lngMedOffset(i) - 1))
            Next i
            Exit Sub
ReadError:
            MessageBox.Show("Error in read process.", "File Error")
            ' End, as for a wrong header, so the callers never write over a file that failed to read.
            End
        End Sub
        ''' <summary>
        ''' Finds the first entry with the same name, and if there is none the loop leaves i equal
        ''' to the length. In that case the new array gets one more slot and the entry is appended;
        ''' otherwise the entry at i is replaced. A new array is always built, so anyone holding the
        ''' old array still sees its old contents.
        ''' </summary>
        Public Sub AddUpdate(ByVal Name As String, ByVal Data As String, ByVal Media As String)
            Dim i As Integer
            Dim j As Integer
            Dim newArray() As TGLString
            For i = 0 To vStrings.Length - 1
                If (vStrings(i).StringName = Name) Then
                    Exit For
                End If
            Next i
            If (i > vStrings.Length - 1) Then
                ReDim newArray(i)
            Else
                ReDim newArray(vStrings.Length - 1)
            End If
            For j = 0 To vStrings.Length - 1
                newArray(j) = vStrings(j)
            Next j
            newArray(i) = New TGLString(Name, Data, Media)
            vStrings = newArray
        End Sub
    End Class
End Class
