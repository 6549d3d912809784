' Computes a CRC-32 checksum of a stream with a lookup table for the reflected polynomial
' &HEDB88320. The constructor fills the table, then GetCrc32 reads the stream in blocks from its
' current position until Read returns 0.
Imports System.IO

Public Class Crc32Calculator
    ''' <summary>
    ''' Holds the CRC of each single byte value, filled by the constructor before any GetCrc32 call.
    ''' </summary>
    Private crc32Table() As Integer
    Private Const BUFFER_SIZE As Int32 = 1024

    Private shifter As New BitShifter()

    Public Function GetCrc32(ByRef stream As System.IO.Stream) As Integer
        ' Set the initial CRC value to all 1s.
        Dim crc32Result As Integer = &HFFFFFFFF
        Dim buffer(BUFFER_SIZE) As Byte
        Dim readSize As Integer = BUFFER_SIZE

        Dim count As Integer = stream.Read(buffer, 0, readSize)

        Do While (count > 0)
            Dim i As Integer
            ' The byte XOR the CRC's low byte picks a table entry, which is XORed with the CRC
            ' shifted right by 8.
            For i = 0 To count - 1
                ' Watch out for a "pseudo overflow" at 0x80000000 .
                crc32Result = shifter.RShift(crc32Result, 8) Xor crc32Table(buffer(i) Xor (crc32Result And &HFF))
            Next
            count = stream.Read(buffer, 0, readSize)
        Loop

        ' Inverting the running value is CRC-32's final XOR with all ones.
        Return (Not (crc32Result))
    End Function

    Public Sub New()
        Dim dwPolynomial As Integer = &HEDB88320
        Dim i, j As Integer

        ReDim crc32Table(256)
        Dim dwCrc As Integer

        For i = 0 To 255
            dwCrc = i
            ' Eight steps, one per bit: shift right and XOR in the polynomial when the dropped bit
            ' was 1.
            For j = 8 To 1 Step -1
                If (dwCrc And 1) = 1 Then
                    dwCrc = (shifter.RShift(dwCrc, 1) Xor dwPolynomial)
                Else
                    dwCrc = shifter.RShift(dwCrc, 1)
                End If

            Next

            crc32Table(i) = dwCrc
        Next

    End Sub

End Class
