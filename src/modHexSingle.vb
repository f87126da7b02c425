''' <summary>
''' Conversion between a Single and the 8 hex digits the detectors and stations send for it: the
''' IEEE-754 bit pattern of the 32-bit word, most significant digit first ("3F800000" is 1.0).
''' </summary>
Public Module modHexSingle

    '---------------------------------------------------
    ' Purpose: 8 hex digits to Single
    '
    ' Accepts: hex: the bit pattern, e.g. "3F800000"
    '
    ' Returns: the Single value
    '---------------------------------------------------
    Public Function Hex2Single(ByVal hex As String) As Single
        Dim bits As UInteger = Convert.ToUInt32(hex.Trim(), 16)
        Return BitConverter.ToSingle(BitConverter.GetBytes(bits), 0)
    End Function

    '---------------------------------------------------
    ' Purpose: Single to 8 hex digits
    '
    ' Accepts: value: the Single
    '
    ' Returns: the bit pattern as 8 upper-case hex digits
    '---------------------------------------------------
    Public Function Single2Hex(ByVal value As Single) As String
        Dim bits As UInteger = BitConverter.ToUInt32(BitConverter.GetBytes(value), 0)
        Return bits.ToString("X8")
    End Function

End Module
