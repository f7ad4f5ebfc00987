''' <summary>
''' The program's start and the shared members that Module1_ZFile uses.
''' </summary>
Module Module1
    '数据文件首行
    Public Const DatFirstName As String = "Analog1 DataFile"
    '参数表: 每行12个字节
    Public ReadData(130, 11) As Byte
    <STAThread()>
    Sub Main()
        Application.Run(Form1)
    End Sub
    Public Function LangStr(N As Integer) As String
        Select Case N
            Case 1219
                Return "打开文件错误！"
            Case 1220
                Return "读取文件失败！"
            Case Else
                Return ""
        End Select
    End Function
    Public Function MsgboxCH(Str As String, Style As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(Str, Style, "Analog1")
    End Function
    Public Function HEXss(A As Byte) As String
        Return A.ToString("X2")
    End Function
    ''' <summary>
    ''' Shows ReadData rows 5 to 130 in the main window's table.
    ''' </summary>
    Public Sub ReadToLoad()
        With Form1.DataGridView1
            .ColumnCount = 12
            .RowCount = 126
            For N = 5 To 130
                For i = 0 To 11
                    .Rows(N - 5).Cells(i).Value = HEXss(ReadData(N, i))
                Next i
            Next N
        End With
    End Sub
End Module
