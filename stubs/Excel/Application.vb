' Stands in for Microsoft Excel, which this machine lacks: the application, its workbooks and their
' sheets, kept in memory.

Public Class Application
    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean
    Public ReadOnly Property Workbooks As New Workbooks

    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Public Function Add() As Workbook
        Return New Workbook
    End Function
End Class

Public Class Workbook
    Private ReadOnly SheetList As New List(Of Worksheet) From {New Worksheet With {.Name = "Sheet1"}}

    ''' <summary>
    ''' The sheet of that name, found regardless of case.
    ''' </summary>
    Public ReadOnly Property Sheets(ByVal name As String) As Worksheet
        Get
            Return SheetList.First(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    Public Sub Activate()
    End Sub

    Public Sub Close()
    End Sub
End Class
