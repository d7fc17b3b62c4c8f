''' <summary>
''' Numeric record-type and cell-format codes for the .wk1 records that Main recognises.
''' </summary>
Enum OpCode
    BOF = 0
    EOF = 1
    ColWidth = 8
    DataDouble = 14
    PrintMargin = 40
    DataInteger = 13
    DataString = 15
    PrintRange = 26
End Enum

Enum FormatCode As Byte
    _Protected = 255
    _Unprotected = 127
    _Percentage = 48
    _Currency = 32
    _Fixed = 0
End Enum
