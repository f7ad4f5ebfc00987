''' <summary>
''' One class, so the tests that share ReadData run one after another.
''' </summary>
Public Class ZFileTests
    ''' <summary>
    ''' Runs Act and closes each message box it opens, giving the message texts shown.
    ''' </summary>
    Private Shared Function BoxesShown(Act As Action) As List(Of String)
        Dim Shown As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so it still fires while a modal message
        ' box runs its own loop inside Act.
        Dim T As New Timer With {.Interval = 200}
        AddHandler T.Tick, Sub()
                               ' ToList takes a copy because closing forms changes OpenForms
                               ' during the loop.
                               For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                   ' Under Mono the box keeps its text in a private field.
                                   Shown.AddRange(From Fld In F.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                  Where Fld.FieldType Is GetType(String) Select CStr(Fld.GetValue(F)))
                                   ' Closing the box ends its modal loop, letting Act go on.
                                   F.Close()
                               Next
                           End Sub
        T.Start()
        Act()
        ' Stopped before returning so it closes no later window.
        T.Stop()
        Return Shown
    End Function

    <Fact>
    Public Sub SaveThenOpenGivesTheTableBack()
        For N = 5 To 130
            For i = 0 To 11
                ReadData(N, i) = (N * 12 + i) Mod 256
            Next
        Next
        Dim FileName = Path.GetTempFileName
        File_Save(FileName)
        Dim Lines = File.ReadAllLines(FileName)
        ' One header line plus one line for each row from 5 to 130.
        Assert.Equal(127, Lines.Length)
        Assert.Equal(DatFirstName, Lines(0))
        Assert.Equal("3C 3D 3E 3F 40 41 42 43 44 45 46 47 ", Lines(1))
        Assert.Equal("00 01 02 03 04 05 06 07 08 09 0A 0B ", Lines(60))

        ' Cleared so the asserts below prove the values came back from the file.
        ReadData(5, 0) = 0
        ReadData(130, 11) = 0
        File_Open(FileName)
        File.Delete(FileName)
        Assert.Equal(&H3C, ReadData(5, 0))
        ' 1571 Mod 256 = 35.
        Assert.Equal((130 * 12 + 11) Mod 256, ReadData(130, 11))
        Dim Grid = Global.Analog1.My.MyProject.Forms.Form1.DataGridView1
        Assert.Equal(126, Grid.RowCount)
        ' Grid row 0 shows ReadData row 5; grid row 59 is row 64, whose cell 10 holds 0A.
        Assert.Equal("3C", Grid.Rows(0).Cells(0).Value)
        Assert.Equal("0A", Grid.Rows(59).Cells(10).Value)
    End Sub

    <Fact>
    Public Sub OpenShowsAMessageForAWrongHeaderOrAnUnreadableFile()
        ' A marker that must survive the rejected header.
        ReadData(5, 0) = 7
        Dim FileName = Path.GetTempFileName
        File.WriteAllLines(FileName, {"Other", "FF FF FF FF FF FF FF FF FF FF FF FF "})
        Assert.Contains(LangStr(1219), BoxesShown(Sub() File_Open(FileName)))
        Assert.Equal(7, ReadData(5, 0))

        ' A missing file gives the read-failure message instead.
        File.Delete(FileName)
        Assert.Contains(LangStr(1220), BoxesShown(Sub() File_Open(FileName)))
    End Sub

    <Fact>
    Public Sub FormDataLoadReadsDataLoadDatWhenItIsThere()
        Dim FileName = Path.Combine(Application.StartupPath, "DataLoad.dat")
        ' The short third line shows rows fill from 5 onward and a partial line still sets its
        ' leading bytes.
        File.WriteAllLines(FileName, {DatFirstName, "01 02 03 04 05 06 07 08 09 0A 0B 0C ", "FF"})
        FormDataLoad()
        File.Delete(FileName)
        Assert.Equal(1, ReadData(5, 0))
        Assert.Equal(12, ReadData(5, 11))
        Assert.Equal(255, ReadData(6, 0))

        ' With the file gone, FormDataLoad leaves ReadData as it is.
        ReadData(5, 0) = 9
        FormDataLoad()
        Assert.Equal(9, ReadData(5, 0))
    End Sub

    <Fact>
    Public Sub MCodeReadUndoesMCodeWrite()
        For Each C In "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
            Assert.Equal(CStr(C), MCodeREAD(MCodeWRITE(C)))
        Next
        ' A character outside the set maps to 255, and 255 reads back as an empty string.
        Assert.Equal(255, MCodeWRITE("#"))
        Assert.Equal("", MCodeREAD(255))
    End Sub
End Class
