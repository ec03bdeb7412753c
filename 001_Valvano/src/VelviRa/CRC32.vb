Imports System
Imports System.IO
Namespace VelviRa
Friend Class ZipConstants

    Public Const EndOfCentralDirectorySignature As UInteger = 101010256
    Public Const ZipEntrySignature As Integer = 67324752
    Public Const ZipEntryDataDescriptorSignature As Integer = 134695760
    Public Const ZipDirEntrySignature As Integer = 33639248
End Class

''' <summary>
''' Computes an Ecma32 CRC32 on a byte stream. This is the standard Zip CRC
''' computed on ZipEntries.  
''' </summary>
Friend Class CRC32
    Private Const BUFFER_SIZE As Integer = 8192
    Private _TotalBytesRead As Integer = 0

    ''' <summary>
    ''' The number of bytes read by the last CRC32 calculation.
    ''' </summary>
    Public ReadOnly Property TotalBytesRead() As Integer
        Get
            Return _TotalBytesRead
        End Get
    End Property

    ''' <summary>
    ''' Returns the CRC32 for the specified stream.
    ''' 
    ''' </summary>
    ''' <param name="input">The stream over which to calculate the CRC32</param>
    ''' <returns>the CRC32 calculation</returns>
    Public Function GetCrc32(ByVal input As Stream) As UInteger
        Return GetCrc32AndCopy(input, Nothing)
    End Function

    ''' <summary>
    ''' Returns the CRC32 for the specified stream, and writes the input
    ''' into the output stream.
    ''' 
    ''' </summary>
    ''' <param name="input">The stream over which to calculate the CRC32</param>
    ''' <param name="output">The stream into which to deflate the input</param>
    ''' <returns>the CRC32 calculation</returns>
    Public Function GetCrc32AndCopy(ByVal input As Stream, ByVal output As Stream) As UInteger
        ' The register starts at all ones and is inverted on return. For an empty stream the loop
        ' never runs, so the result is Not MaxValue = 0.
        Dim crc32Result As UInteger = UInteger.MaxValue
        Dim buffer As Byte() = New Byte(BUFFER_SIZE - 1) {}

        Dim readSize As Integer = BUFFER_SIZE

        ' Reset on each call, so the property reports only the latest stream. Reading starts at
        ' the stream's current position and the stream is not rewound.
        _TotalBytesRead = 0
        ' Each chunk is copied to output before its count is checked. The final zero-length read
        ' therefore writes nothing.
        Dim count As Integer = input.Read(buffer, 0, readSize)
        If Not (output Is Nothing) Then output.Write(buffer, 0, count)
        _TotalBytesRead += count
        Do While count > 0
            Dim n As Integer
            For n = 0 To count - 1
                ' Each byte is XORed with the low 8 bits of the register. The result picks the
                ' table entry that replaces the 8 bits shifted out.
                crc32Result = (crc32Result >> 8) Xor crc32Table((buffer(n) Xor (crc32Result And 255)))
            Next
            count = input.Read(buffer, 0, readSize)
            If Not (output Is Nothing) Then output.Write(buffer, 0, count)
            ' This counter is an Integer. With overflow checks on, a stream longer than
            ' Integer.MaxValue bytes raises OverflowException.
            _TotalBytesRead += count
        Loop
        Return Not crc32Result
    End Function


    Public Sub New()
        ' The polynomial is in bit-reversed form, to match the right shifts below.
        Dim dwPolynomial As UInteger = 3988292384
        Dim i As Integer
        Dim j As Integer


        ReDim crc32Table(255)
        For i = 0 To 255
            Dim dwCrc As UInteger = CType(i, UInteger)
            For j = 8 To 1 Step -1
                If (dwCrc And 1) = 1 Then
                    dwCrc = ((dwCrc >> 1) Xor dwPolynomial)
                Else
                    dwCrc >>= 1
                End If
            Next
            ' Entry i is the register after eight shift steps starting from i. The 256 entries
            ' cover every byte value.
            crc32Table(i) = dwCrc
        Next
    End Sub

    Private crc32Table As UInteger()
End Class
End Namespace
