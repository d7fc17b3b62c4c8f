' Converts a .wk1 worksheet, named on the command line without its extension, into an Excel
' workbook saved beside it as .xls. Main opens Excel through the RENVIDEX_Excel_ helpers. It then
' reads the file as a run of records, each an Int16 type followed by an Int16 length, and maps
' column widths, the print range, and numeric and text cells onto the new sheet. Afterwards it
' saves the sheet and releases the three COM references, leaving Excel running and visible.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System
Imports System.IO
Imports WinApi

Module Main
    Public CmdArgs As String()

    <STAThread()> _
    Sub Main(ByVal _CmdArgs As String())
        CmdArgs = _CmdArgs

        If CmdArgs.Length <= 0 Then
            MsgBox("Invalid number of arguments")
            System.Windows.Forms.Application.Exit()
            Exit Sub
        End If
        '
        Dim saSourceFile As String = CmdArgs(0)
        ' The argument is a base path: "report" is checked as "report.wk1" and later saved as
        ' "report.xls".
        If System.IO.File.Exists(saSourceFile & ".wk1") = False Then
            MsgBox("File Not Found : " & saSourceFile)
            System.Windows.Forms.Application.Exit()
            Exit Sub
        End If

        Dim xlApp As Application = Nothing
        Dim xlWorkBook As Workbook = Nothing
        Dim xlWorkSheet As Worksheet = Nothing
        Dim lsOk As Boolean = Nothing

        ' lsOk starts False, and only the success path of Excel_Init sets it True.
        Excel_Init(lsOk, xlApp, xlWorkBook, xlWorkSheet)
        If lsOk = False Then
            MsgBox("Excell could not be loaded")
        Else
            Dim InputFile As New FileStream(saSourceFile & ".wk1", FileMode.Open, FileAccess.Read)
            If InputFile.CanRead = False Then
                MsgBox("Source File IO Error")
            Else
                Dim BR As New BinaryReader(InputFile)
                Excel_App_SetDisplayAlerts(xlApp, True)
                xlApp.Visible = True
                xlWorkBook.Activate()

                Dim cFontName As String = "Courier"
                Dim nFontSize As Integer = 10
                Dim IsFontBold As Boolean = True
                Dim cFormat As String = ""
                Dim nOpCode As Integer = 0
                Dim cLastNumberFormat As String = " "

                ' Apart from the EOF record, only the end of the stream stops the loop. Each
                ' branch must consume exactly its own record so that the next two reads land on a
                ' record header.
                While InputFile.Position < InputFile.Length
                    Dim nRecordType = BR.ReadInt16
                    Dim nRecordLen = BR.ReadInt16

                    Select Case nRecordType
                        Case OpCode.BOF
                            BR.ReadBytes(nRecordLen)

                        Case OpCode.EOF
                            Exit While

                        Case OpCode.ColWidth
                            ' The column index is zero-based, hence the +1; a width byte of 12
                            ' gives an Excel column width of 14.
                            Dim pCol As Integer = BR.ReadInt16
                            Dim nLen As Char = BR.ReadChar
                            Excel_Range_SetLen(xlWorkSheet, 1, pCol + 1, Asc(nLen) + 2)

                            ' Every column given a width also gets the bold Courier size-10 font
                            ' across the whole column.
                            With xlWorkSheet.Columns(code.i2ExcelCol(pCol + 1) & ":" & code.i2ExcelCol(pCol + 1))
                                .Font.Name = cFontName
                                .Font.Bold = True
                                .Font.Size = nFontSize
                            End With
                        Case OpCode.PrintMargin
                            ' The margin fields are read only to move past the record; none of
                            ' them reaches PageSetup.
                            Dim nTop As Integer = BR.ReadInt16
                            Dim nLeft As Integer = BR.ReadInt16
                            Dim nBottom As Integer = BR.ReadInt16
                            Dim nRight As Integer = BR.ReadInt16
                            Dim nRows As Integer = BR.ReadInt16
                            With xlWorkSheet.PageSetup

                            End With



                        Case OpCode.PrintRange
                            Dim nRow1, nRow2, nCol1, nCol2 As Integer
                            nCol1 = BR.ReadInt16
                            nRow1 = BR.ReadInt16
                            nCol2 = BR.ReadInt16
                            nRow2 = BR.ReadInt16
                            With xlWorkSheet.PageSetup
                                .PrintArea = CellAddress(nRow1 + 1, nCol1 + 1) & ":" & CellAddress(nRow2 + 1, nCol2 + 1)
                                xlWorkSheet.DisplayPageBreaks = True
                                ' Zoom must be False for the FitToPages settings to apply;
                                ' FitToPagesTall = False fits the width to one page with no limit
                                ' on the number of pages down.
                                .Zoom = False
                                .FitToPagesWide = 1
                                .FitToPagesTall = False

                            End With


                        Case OpCode.DataDouble, OpCode.DataInteger, OpCode.DataString

                            ' All three cell records begin with a format byte followed by the
                            ' zero-based column and row, 5 bytes in all.
                            Dim nFmtCode As Byte = BR.ReadByte
                            Dim nCol As Integer = BR.ReadInt16 + 1
                            Dim nRow As Integer = BR.ReadInt16 + 1

                            If nRecordType = OpCode.DataInteger Then
                                Dim nData As Integer = BR.ReadInt16
                                Excel_Cell_SetValue(xlWorkSheet, nRow, nCol, nData, "#")

                            ElseIf nRecordType = OpCode.DataDouble Then
                                Dim nData As Double = BR.ReadDouble()

                                ' Format bytes below 32 set the number of decimal places: 0 gives
                                ' "#" and 2 gives "#.00". A byte of 32 gives "#.00", 48 gives
                                ' "#.#%", and any other byte, such as 255, falls back to "#.00".
                                Select Case nFmtCode
                                    Case Is < FormatCode._Currency
                                        If nFmtCode = FormatCode._Fixed Then
                                            cFormat = "#"
                                        Else
                                            cFormat = "#." & StrDup(nFmtCode, "0")
                                        End If
                                    Case FormatCode._Currency
                                        cFormat = "#.00"
                                    Case FormatCode._Percentage
                                        cFormat = "#.#%"
                                    Case Else
                                        cFormat = "#.00"
                                End Select

                                Excel_Cell_SetValue(xlWorkSheet, nRow, nCol, nData, cFormat)

                            ElseIf nRecordType = OpCode.DataString Then
                                ' Subtracting the 5 header bytes leaves the text length, so the
                                ' read ends on the next record header.
                                Dim nStrLen As Integer = nRecordLen - 5
                                Dim varStringData As StringFast = ""
                                varStringData += BR.ReadBytes(nStrLen)
                                Dim cField As String = varStringData.ToString
                                Excel_Cell_SetValue(xlWorkSheet, nRow, nCol, cField)

                                xlWorkSheet.Cells(nRow, nCol).select()
                            End If

                        Case Else
                            ' Unhandled record types are skipped by their declared length, which
                            ' keeps the reader aligned on the next header.
                            BR.ReadBytes(nRecordLen)
                    End Select
                End While
                InputFile.Close()
            End If

            Dim Target As String = saSourceFile & ".xls"
            ' This is reached in both branches above, so a source that reports it cannot be read
            ' still yields an .xls of the empty sheet.
            Excel_WorkSheet_SaveAs(xlWorkSheet, Target)
        End If

        ' Only the COM references are released here; the visible Excel window and its workbook
        ' stay open.
        releaseObject_COM(xlApp)
        releaseObject_COM(xlWorkBook)
        releaseObject_COM(xlWorkSheet)
    End Sub


End Module
