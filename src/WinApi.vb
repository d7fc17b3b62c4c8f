Namespace Global.WinApi

    Module code

        ''' <summary>
        ''' Turns a 1-based column number into Excel's column letters: 1 is A, 27 is AA.
        ''' </summary>
        Function i2ExcelCol(ByVal iCol As Integer) As String
            Dim R As String = ""
            While iCol > 0
                R = Chr(Asc("A") + (iCol - 1) Mod 26) & R
                iCol = (iCol - 1) \ 26
            End While
            i2ExcelCol = R
        End Function

    End Module

    ''' <summary>
    ''' Text built up from bytes: adding a Byte() appends one character a byte, up to the first zero
    ''' byte.
    ''' </summary>
    Class StringFast
        Private Buffer As New System.Text.StringBuilder

        Shared Widening Operator CType(ByVal cText As String) As StringFast
            Dim R As New StringFast
            R.Buffer.Append(cText)
            Return R
        End Operator

        Shared Operator +(ByVal x As StringFast, ByVal aBytes As Byte()) As StringFast
            For Each nByte As Byte In aBytes
                If nByte = 0 Then Exit For
                x.Buffer.Append(ChrW(nByte))
            Next
            Return x
        End Operator

        Overrides Function ToString() As String
            Return Buffer.ToString
        End Function
    End Class

End Namespace
