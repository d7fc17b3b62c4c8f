' Stands in for an Excel worksheet: it keeps what it is given and saves it as a plain-text listing.
Imports System.Globalization
Imports System.IO

Public Class Worksheet
    Public Name As String
    Public Property DisplayPageBreaks As Boolean
    Public ReadOnly Property PageSetup As New PageSetup
    Private ReadOnly Ranges As New Dictionary(Of String, Range)

    ''' <summary>
    ''' The range at an address such as "B3", "A:A" or, given two, "A1:C2"; the same address gives the
    ''' same range.
    ''' </summary>
    Public ReadOnly Property Range(ByVal address As String, Optional ByVal address2 As String = Nothing) As Range
        Get
            If address2 IsNot Nothing Then address &= ":" & address2
            address = address.ToUpperInvariant()
            If Not Ranges.ContainsKey(address) Then Ranges(address) = New Range With {.Sheet = Me, .Address = address}
            Return Ranges(address)
        End Get
    End Property

    Public ReadOnly Property Columns(ByVal address As String) As Range
        Get
            Return Range(address)
        End Get
    End Property

    ''' <summary>
    ''' The cell at a 1-based row and column; setting it sets the cell's value.
    ''' </summary>
    Public Property Cells(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Return Range(ColumnLetters(col) & row)
        End Get
        Set(ByVal value As Object)
            Range(ColumnLetters(col) & row).Value = value
        End Set
    End Property

    Private Shared Function ColumnLetters(ByVal col As Integer) As String
        Dim first As String = If(col > 26, ColumnLetters((col - 1) \ 26), "")
        Return first & ChrW(AscW("A"c) + (col - 1) Mod 26)
    End Function

    ''' <summary>
    ''' Writes a line for each range given a value, format, width, font or merge, then the page setup.
    ''' </summary>
    Public Sub SaveAs(ByVal filename As String)
        Dim lines As New List(Of String)
        For Each r As Range In Ranges.Values
            Dim line As String = r.Address
            If r.Value IsNot Nothing Then line &= " value=" & Convert.ToString(r.Value, CultureInfo.InvariantCulture)
            If r.NumberFormat IsNot Nothing Then line &= " format=" & r.NumberFormat
            If r.ColumnWidth IsNot Nothing Then line &= " width=" & Convert.ToString(r.ColumnWidth, CultureInfo.InvariantCulture)
            If r.Font.Name IsNot Nothing Then line &= " font=" & r.Font.Name & " " & r.Font.Size & If(r.Font.Bold, " bold", "")
            If r.Merged Then line &= " merged"
            If line <> r.Address Then lines.Add(line)
        Next
        With PageSetup
            lines.Add("print area=" & .PrintArea & " zoom=" & .Zoom & " wide=" & .FitToPagesWide & " tall=" & .FitToPagesTall & " page breaks=" & DisplayPageBreaks)
        End With
        File.WriteAllLines(filename, lines)
    End Sub
End Class

Public Class Range
    Friend Sheet As Worksheet
    Friend Address As String
    Friend Value As Object
    Friend Merged As Boolean
    Public Property NumberFormat As Object
    Public Property ColumnWidth As Object
    Public Property HorizontalAlignment As Constants
    Public ReadOnly Property Font As New Font

    ''' <summary>
    ''' The column of this cell, as the range "A:A".
    ''' </summary>
    Public ReadOnly Property EntireColumn As Range
        Get
            Dim col As String = Address.TrimEnd("0123456789".ToCharArray())
            Return Sheet.Range(col & ":" & col)
        End Get
    End Property

    Public Sub Merge()
        Merged = True
    End Sub

    ' Selection only moves the cursor on screen, which this stand-in has not.
    Public Sub [Select]()
    End Sub
End Class

Public Class Font
    Public Property Name As String
    Public Property Size As Double
    Public Property Bold As Boolean
End Class

Public Class PageSetup
    Public Property PrintArea As String
    Public Property Zoom As Object
    Public Property FitToPagesWide As Object
    Public Property FitToPagesTall As Object
End Class

Public Enum Constants
    xlCenter
End Enum
