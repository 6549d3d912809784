''' <summary>
''' Shift helper of Crc32Calculator. VB's >> on an Integer is arithmetic (it copies the sign bit), a
''' CRC-32 needs the logical shift that fills with zeros.
''' </summary>
Public Class BitShifter
    ''' <summary>
    ''' Logical right shift: &amp;H80000000 shifted by 8 gives &amp;H800000.
    ''' </summary>
    Public Function RShift(ByVal value As Integer, ByVal count As Integer) As Integer
        If count = 0 Then Return value
        Return CInt((CLng(value) And &HFFFFFFFFL) >> count)
    End Function
End Class
