' Thin wrappers over the Excel interop object model, addressed by 1-based row and column numbers.
' Excel_Init creates the application, a new workbook and that workbook's sheet named "sheet1",
' which the other helpers then act on. CellAddress turns a row and column into the address string
' that every Range-based helper uses. releaseObject_COM is the last step: it releases each COM
' reference and forces a garbage collection.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports WinApi

Module RENVIDEX_Excel_


    ''' <summary>
    ''' The three objects are created in order, and lsOk is set only after all of them succeed. Any
    ''' exception is shown in a message box, and lsOk keeps the caller's value.
    ''' </summary>
    Sub Excel_Init(ByRef lsOk As Boolean, ByRef xlApp As Application, ByRef xlWorkBook As Workbook, ByRef xlWorkSheet As Worksheet)
        Try
            xlApp = New Application()
            xlWorkBook = xlApp.Workbooks.Add
            ' The sheet is looked up by name, so a new workbook without a sheet called "sheet1"
            ' throws here.
            xlWorkSheet = xlWorkBook.Sheets("sheet1")
            lsOk = True
        Catch comex As COMException
            MessageBox.Show("Error accessing Excel: " & comex.ToString())
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.ToString())
        End Try
    End Sub

    Sub Excel_App_SetDisplayAlerts(ByRef xlApp As Application, ByVal IsOn As Boolean)
        xlApp.DisplayAlerts = IsOn
    End Sub

    Sub Excel_WorkSheet_SaveAs(ByRef xlWorkSheet As Worksheet, ByVal cFileName As String)
        xlWorkSheet.SaveAs(cFileName)
    End Sub

    Sub Excel_WorkBook_Close(ByRef xlWorkBook As Workbook)
        xlWorkBook.Close()
    End Sub

    Sub Excel_App_Quit(ByRef xlApp As Application)
        xlApp.Quit()
    End Sub

    Sub Excel_Range_SetLen(ByVal xlWorkSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal nLen As Integer)
        ' iRow only picks a cell for the address; the width is applied to that cell's entire
        ' column.
        xlWorkSheet.Range(CellAddress(iRow, iCol)).EntireColumn.ColumnWidth = nLen
    End Sub

    Sub Excel_Merge(ByVal xlWorkSheet As Worksheet, ByVal iRow1 As Integer, ByVal iCol1 As Integer, ByVal iRow2 As Integer, ByVal iCol2 As Integer)
        xlWorkSheet.Range(CellAddress(iRow1, iCol1), CellAddress(iRow2, iCol2)).Merge()
    End Sub

    Sub Excel_Cell_SetValue(ByVal xlWorkSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal xValue As Object, Optional ByVal cFmt As String = Nothing)
        ' The value is written before the format. A cFmt of Nothing leaves the cell's format
        ' unchanged, but an empty string is still applied.
        xlWorkSheet.Cells(iRow, iCol) = xValue
        If Not cFmt Is Nothing Then
            xlWorkSheet.Range(CellAddress(iRow, iCol)).NumberFormat = cFmt
        End If
    End Sub

    Sub Excel_Range_SetFontBold(ByVal xlWorkSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal lsON As Boolean)
        xlWorkSheet.Range(CellAddress(iRow, iCol)).Font.Bold = lsON
    End Sub

    Sub Excel_Range_SetHorizontalAlignment(ByVal xlWorkSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal _xVal As Constants)
        xlWorkSheet.Range(CellAddress(iRow, iCol)).HorizontalAlignment = _xVal
    End Sub

    Sub Excell_Range_SetNumberFormat(ByVal xlWorkSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal cVal As String)
        xlWorkSheet.Range(CellAddress(iRow, iCol)).NumberFormat = cVal
    End Sub

    Sub Excel_Cell_SetData(ByVal xlWorkSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal xValue As Object, ByVal cFontName As String, ByVal nFontSize As Integer, ByVal IsBoldON As Boolean, ByVal cFmt As String)
        Dim xRng As Range
        xRng = xlWorkSheet.Range(CellAddress(iRow, iCol))
        xlWorkSheet.Cells(iRow, iCol) = xValue
        xRng.NumberFormat = cFmt

        xRng.Font.Name = cFontName
        xRng.Font.Size = nFontSize
        xRng.Font.Bold = IsBoldON

    End Sub

    Function CellAddress(ByVal iRow As Integer, ByVal iCol As Integer) As String
        ' The column part comes from code.i2ExcelCol, and the row number is appended as trimmed
        ' digits.
        CellAddress = code.i2ExcelCol(iCol) & iRow.ToString().Trim()

    End Function

    Sub releaseObject_COM(ByVal obj As Object)
        Try
            ' obj is passed ByVal, so clearing it affects only the local copy; GC.Collect runs
            ' whether or not the release throws.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

End Module
