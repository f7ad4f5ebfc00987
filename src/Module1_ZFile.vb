''' <summary>
''' Saves and loads parameter tables as text: a header line, then one line of 12 hex bytes per
''' ReadData row.
''' </summary>
Module Module1_ZFile
    '----------------------------------------------
    '-------------特殊函数——文件--------------------
    '文件数据0-1000
    Public StrWrite(1000) As String
    ''' <summary>
    ''' StrRead is filled by FormDataLoad with one raw text line per slot, and slot 0 holds the
    ''' header, which is skipped. StrWrite uses the same index as the ReadData row it was built
    ''' from, so File_Save reads StrWrite(5) to StrWrite(130).
    ''' </summary>
    Public StrRead(1000) As String
    ''' <summary>
    ''' Reads the whole file into a local buffer first and only copies values into ReadData once the
    ''' header matches DatFirstName. Any exception goes to the Catch, including one from ReadToLoad.
    ''' A file longer than 1000 lines overruns ReadMsg and is also caught there.
    ''' </summary>
    Public Sub File_Open(FileName As String)
        Dim ReadMsg(1000) As String
        Dim SumCount, LineCount As Integer
        Try
            Using iStreamReader As New System.IO.StreamReader(FileName)
                SumCount = 0
                Do
                    ' At end of file ReadLine returns Nothing, and that Nothing is also stored.
                    ' This makes SumCount one more than the number of text lines.
                    ReadMsg(SumCount) = iStreamReader.ReadLine
                    SumCount += 1
                Loop Until (ReadMsg(SumCount - 1) Is Nothing)

                ' Counts the text lines. For example, a header plus 126 data lines makes SumCount
                ' 128 and LineCount 127, so the loop below runs N = 1 to 126 and fills rows 5 to
                ' 130.
                LineCount = SumCount - 1
            End Using
            If ReadMsg(0) <> DatFirstName Then
                ' On a header mismatch ReadData is left untouched and ReadToLoad is not called.
                MsgboxCH(LangStr(1219), MsgBoxStyle.Critical) '"打开文件错误！"
            Else
                ' Starting at 1 skips the header. The upper bound LineCount - 1 is the last real
                ' text line.
                For N = 1 To LineCount - 1
                    ' Each row takes exactly 12 values. On a short line, Mid returns fewer than
                    ' two characters for the later positions.
                    For i = 0 To 11
                        ' Spaces are removed and value i is taken from characters 2i+1 and 2i+2.
                        ' For example, "0A 1F" becomes "0A1F", and i = 1 reads "1F" = 31.
                        ReadData(4 + N, i) = Val("&H" & Mid(Replace(ReadMsg(N), " ", ""), 2 * i + 1, 2))
                    Next i
                Next N
                ' Called only after every row is copied, so it sees the whole table.
                ReadToLoad()
            End If
        Catch ex As Exception
            ' A missing file, a read failure and a parse or ReadToLoad error all show message
            ' 1220, while a header mismatch shows 1219.
            MsgboxCH(LangStr(1220), MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' There is no Try here, so an error from opening or writing the file reaches the caller.
    ''' </summary>
    Public Sub File_Save(FileName As String)
        ' StrWrite must be refreshed from ReadData before writing, or stale lines would be saved.
        SaveDatachang(5, 130)
        ' The StreamWriter(path) constructor replaces any existing file instead of appending to
        ' it.
        Dim iStreamWriter As New System.IO.StreamWriter(FileName)
        iStreamWriter.WriteLine(DatFirstName)
        iStreamWriter.Flush()
        ' Rows 5 to 130 give 126 data lines after the header, matching the 4 + N mapping in
        ' File_Open.
        For N = 5 To 130
            iStreamWriter.WriteLine(StrWrite(N))
            iStreamWriter.Flush()
        Next
        ' Close flushes any remaining output and releases the file, so File_Open can reopen it
        ' afterwards.
        iStreamWriter.Close()
    End Sub
    ''' <summary>
    ''' Loads DataLoad.dat from the program folder into ReadData rows using the same line layout as
    ''' File_Open. Unlike File_Open, it does not check the header, does not call ReadToLoad and
    ''' shows no message on failure.
    ''' </summary>
    Public Sub FormDataLoad()
        Dim SumCount, LineCount As Integer
        ' The path depends only on Application.StartupPath, not on the current directory.
        Dim strfilename As String = Application.StartupPath & "\DataLoad.dat"
        Try
            Using iStreamReader As New System.IO.StreamReader(strfilename)
                SumCount = 0
                Do
                    StrRead(SumCount) = iStreamReader.ReadLine
                    SumCount += 1
                Loop Until StrRead(SumCount - 1) Is Nothing
            End Using
            ' If the file is missing, the exception comes before any line is read. SumCount is
            ' then 0 and LineCount is -1, so the parse loop runs zero times and ReadData keeps its
            ' old values.
            LineCount = SumCount - 1
        Catch
            LineCount = SumCount - 1
        End Try
        ' Parsing is outside the Try, so a parse error here reaches the caller. The loop bound
        ' keeps older lines left in StrRead from an earlier, longer file out of this load.
        For N = 1 To LineCount - 1
            For i = 0 To 11
                ReadData(4 + N, i) = Val("&H" & Mid(Replace(StrRead(N), " ", ""), 2 * i + 1, 2))
            Next i
        Next N
    End Sub
#Region "编码与解码"
    ''' <summary>
    ''' Maps one character to its device code. Any other input, including longer strings, gives 255.
    ''' </summary>
    Public Function MCodeWRITE(SS As String) As Integer
        ' Select Case compares the whole string with each literal and returns the first match. For
        ' example, "A" gives &H3A = 58, and MCodeREAD(&H3A) gives back "A". Adding a character
        ' needs a new case here and the reverse case in MCodeREAD.
        Select Case SS
            Case "0"
                Return &H30
            Case "1"
                Return &HF
            Case "2"
                Return &H14
            Case "3"
                Return &H43
            Case "4"
                Return &H1C
            Case "5"
                Return &H45
            Case "6"
                Return &H6
            Case "7"
                Return &H3C
            Case "8"
                Return &H7A
            Case "9"
                Return &H6F
            Case "A"
                Return &H3A
            Case "B"
                Return &H21
            Case "C"
                Return &HC
            Case "D"
                Return &HD
            Case "E"
                Return &HE
            Case "F"
                Return &H1
            Case "G"
                Return &H10
            Case "H"
                Return &H11
            Case "I"
                Return &H18
            Case "J"
                Return &H13
            Case "K"
                Return &H2
            Case "L"
                Return &H15
            Case "M"
                Return &H16
            Case "N"
                Return &H17
            Case "O"
                Return &H12
            Case "P"
                Return &H19
            Case "Q"
                Return &H1A
            Case "R"
                Return &H1B
            Case "S"
                Return &H4
            Case "T"
                Return &H1D
            Case "U"
                Return &H1E
            Case "V"
                Return &H1F
            Case "W"
                Return &H20
            Case "X"
                Return &HB
            Case "Y"
                Return &H22
            Case "Z"
                Return &H23
            Case "a"
                Return &H24
            Case "b"
                Return &H25
            Case "c"
                Return &H80
            Case "d"
                Return &H27
            Case "e"
                Return &H28
            Case "f"
                Return &H8D
            Case "g"
                Return &H2A
            Case "h"
                Return &H2B
            Case "i"
                Return &H2C
            Case "j"
                Return &H63
            Case "k"
                Return &H2E
            Case "l"
                Return &H2F
            Case "m"
                Return &H0
            Case "n"
                Return &H31
            Case "o"
                Return &H32
            Case "p"
                Return &H33
            Case "q"
                Return &H34
            Case "r"
                Return &H99
            Case "s"
                Return &H36
            Case "t"
                Return &H37
            Case "u"
                Return &H9C
            Case "v"
                Return &H39
            Case "w"
                Return &HA
            Case "x"
                Return &H3B
            Case "y"
                Return &H7
            Case "z"
                Return &H58
            Case Else
                ' 255 is not a case in MCodeREAD, so a character without a code comes back as ""
                ' after a round trip.
                Return 255
        End Select
    End Function
    ''' <summary>
    ''' Reverse of MCodeWRITE. Both tables must stay in step. Unknown codes, including 255, give "".
    ''' </summary>
    Public Function MCodeREAD(SS As Byte) As String
        ' SS is a Byte, so only 0 to 255 can arrive here. Note that &H0 is a real code:
        ' MCodeREAD(0) returns "m", not "", so a zero byte decodes to a letter.
        Select Case SS
            Case &H30
                Return "0"
            Case &HF
                Return "1"
            Case &H14
                Return "2"
            Case &H43
                Return "3"
            Case &H1C
                Return "4"
            Case &H45
                Return "5"
            Case &H6
                Return "6"
            Case &H3C
                Return "7"
            Case &H7A
                Return "8"
            Case &H6F
                Return "9"
            Case &H3A
                Return "A"
            Case &H21
                Return "B"
            Case &HC
                Return "C"
            Case &HD
                Return "D"
            Case &HE
                Return "E"
            Case &H1
                Return "F"
            Case &H10
                Return "G"
            Case &H11
                Return "H"
            Case &H18
                Return "I"
            Case &H13
                Return "J"
            Case &H2
                Return "K"
            Case &H15
                Return "L"
            Case &H16
                Return "M"
            Case &H17
                Return "N"
            Case &H12
                Return "O"
            Case &H19
                Return "P"
            Case &H1A
                Return "Q"
            Case &H1B
                Return "R"
            Case &H4
                Return "S"
            Case &H1D
                Return "T"
            Case &H1E
                Return "U"
            Case &H1F
                Return "V"
            Case &H20
                Return "W"
            Case &HB
                Return "X"
            Case &H22
                Return "Y"
            Case &H23
                Return "Z"
            Case &H24
                Return "a"
            Case &H25
                Return "b"
            Case &H80
                Return "c"
            Case &H27
                Return "d"
            Case &H28
                Return "e"
            Case &H8D
                Return "f"
            Case &H2A
                Return "g"
            Case &H2B
                Return "h"
            Case &H2C
                Return "i"
            Case &H63
                Return "j"
            Case &H2E
                Return "k"
            Case &H2F
                Return "l"
            Case &H0
                Return "m"
            Case &H31
                Return "n"
            Case &H32
                Return "o"
            Case &H33
                Return "p"
            Case &H34
                Return "q"
            Case &H99
                Return "r"
            Case &H36
                Return "s"
            Case &H37
                Return "t"
            Case &H9C
                Return "u"
            Case &H39
                Return "v"
            Case &HA
                Return "w"
            Case &H3B
                Return "x"
            Case &H7
                Return "y"
            Case &H58
                Return "z"
            Case Else
                Return ""
        End Select
    End Function
#End Region
    ''' <summary>
    ''' Builds StrWrite rows A to B as 12 values, each followed by a space.
    ''' </summary>
    Public Sub SaveDatachang(A As Integer, B As Integer)
        Dim StrLine As String
        ' A and B are both inclusive ReadData row numbers, and File_Save passes 5 and 130, which
        ' gives 126 rows.
        For N = A To B
            StrLine = ""
            ' Every value, including the twelfth, is followed by a space. File_Open removes all
            ' spaces before slicing, so this trailing space does no harm. For example, if HEXss
            ' gives "0A" and "1F" for 10 and 31, the row starts "0A 1F ".
            For i = 0 To 11
                ' File_Open reads exactly two characters per value, so each HEXss result must be
                ' two characters wide for the row to load back.
                StrLine = StrLine & HEXss(ReadData(N, i)) & Space(1)
            Next i
            ' The row is stored at the same index N as its ReadData row, and StrWrite slots
            ' outside A to B keep whatever they held before.
            StrWrite(N) = StrLine
        Next N
    End Sub

End Module
