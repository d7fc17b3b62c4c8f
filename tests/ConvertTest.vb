Imports System.IO
Imports Xunit

Public Class ConvertTest
    ''' <summary>
    ''' The .wk1 bytes are built here, record after record, before they are written to disk.
    ''' </summary>
    Private ReadOnly Sheet As New MemoryStream
    Private ReadOnly Writer As New BinaryWriter(Sheet)

    ''' <summary>
    ''' Each record is a 16-bit type, a 16-bit body length, then the body; strings go in as ASCII
    ''' ending in a zero byte.
    ''' </summary>
    Private Sub Record(ByVal nType As Short, ByVal ParamArray aBody As Object())
        Dim Body As New MemoryStream
        Dim BodyWriter As New BinaryWriter(Body)
        For Each Field As Object In aBody
            If TypeOf Field Is String Then
                BodyWriter.Write(Text.Encoding.ASCII.GetBytes(Field & ChrW(0)))
            Else
                ' Late binding picks the Write overload by the field's runtime type, so the CShort
                ' and CByte at each call set that field's width.
                BodyWriter.Write(Field)
            End If
        Next
        Writer.Write(nType)
        ' CShort throws OverflowException for a body longer than 32767 bytes.
        Writer.Write(CShort(Body.Length))
        Writer.Write(Body.ToArray())
    End Sub

    ''' <summary>
    ''' A cell record: format byte, 0-based column and row, then the value.
    ''' </summary>
    Private Sub Cell(ByVal nType As Short, ByVal nFmt As Byte, ByVal nCol As Short, ByVal nRow As Short, ByVal Value As Object)
        Record(nType, nFmt, nCol, nRow, Value)
    End Sub

    <Fact>
    Sub ConvertsEveryRecordOfAWk1SheetIntoTheXls()
        Record(0, CShort(&H406))
        Record(8, CShort(1), CByte(9))
        Record(40, CShort(4), CShort(76), CShort(2), CShort(2), CShort(66))
        Record(26, CShort(0), CShort(0), CShort(3), CShort(19))
        Cell(13, 255, 0, 0, CShort(42))
        Cell(14, 0, 1, 0, 3.5)
        Cell(14, 2, 1, 1, 1234.5678)
        Cell(14, 32, 1, 2, 9.99)
        Cell(14, 48, 1, 3, 0.25)
        Cell(14, 127, 1, 4, 8.5)
        Cell(15, 255, 25, 0, "'Last letter")
        ' The 0-based column 27 is column 28: 27 Mod 26 gives B and 27 \ 26 leaves 1, which gives
        ' A, so the cell lands in AB6.
        Cell(15, 255, 27, 5, "^Past Z")
        Record(12, CByte(0), CShort(2), CShort(2))
        Record(1)
        ' The expected listing has no A10, so nothing after the record of type 1 may reach the
        ' sheet.
        Cell(15, 255, 0, 9, "'After EOF")

        ' A random temp folder keeps runs apart; it is deleted only if the assertion passes.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        Dim Name As String = Path.Combine(Folder, "sheet")
        File.WriteAllBytes(Name & ".wk1", Sheet.ToArray())

        ' The sheet stays open for reading elsewhere, as in the program that made it.
        Using OpenElsewhere As New FileStream(Name & ".wk1", FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The converter runs in this process and gets the path without its extension; since
            ' this handle shares read access only, it must open the .wk1 for reading alone.
            AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QaExcel.exe"), {Name})
        End Using

        Assert.Equal({
            "B1 value=3.5 format=#",
            "B:B width=11 font=Courier 10 bold",
            "A1 value=42 format=#",
            "B2 value=1234.5678 format=#.00",
            "B3 value=9.99 format=#.00",
            "B4 value=0.25 format=#.#%",
            "B5 value=8.5 format=#.00",
            "Z1 value='Last letter",
            "AB6 value=^Past Z",
            "print area=A1:D20 zoom=False wide=1 tall=False page breaks=True"}, File.ReadAllLines(Name & ".xls"))
        Directory.Delete(Folder, True)
    End Sub
End Class
