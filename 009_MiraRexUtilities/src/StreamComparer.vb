''' <summary>
''' Compares two streams or files byte by byte and reports whether they match or how the first
''' differs from the second. Every overload checks its arguments and then reaches the stream
''' version. That version compares lengths first, then reads both streams in equal-sized chunks
''' until a byte differs or a read returns nothing. The file overloads open both files for reading
''' while still letting others read them, and close them when the comparison ends.
''' </summary>
Public Module StreamComparer

#Region " StreamComparer "
    ''' <summary>
    ''' Each result describes the first argument relative to the second: Shorter and Longer come
    ''' from the lengths alone, and ContentSmaller and ContentGreater come from the first differing
    ''' byte.
    ''' </summary>
    Public Enum ComparisonResult
        Identical
        Shorter
        Longer
        ContentSmaller
        ContentGreater
    End Enum

    ''' <summary>
    ''' The overloads that take no size use this value both as the FileStream buffer size and as the
    ''' comparison chunk size.
    ''' </summary>
    Public Const DefaultFileBufferSize As Integer = 65536

    Public Function Compare(ByVal stream1 As IO.Stream, ByVal stream2 As IO.Stream, ByVal bufferSize As Integer) As ComparisonResult
        If stream1 Is Nothing Then Throw New ArgumentNullException("stream1")
        If stream2 Is Nothing Then Throw New ArgumentNullException("stream2")
        If bufferSize < 1 Then Throw New ArgumentOutOfRangeException("buffersize", "buffersize must be greater than 0.")

        ' Length is read here, so both streams must support it. With equal lengths only the
        ' contents decide, and two empty streams are identical without any read.
        If stream1.Length < stream2.Length Then Return ComparisonResult.Shorter
        If stream1.Length > stream2.Length Then Return ComparisonResult.Longer
        If stream1.Length = 0 Then Return ComparisonResult.Identical

        Dim buffer1(bufferSize - 1) As Byte
        Dim buffer2(bufferSize - 1) As Byte

        ' Starts as False, so the first pass reads stream2 first, and later passes alternate which
        ' stream is read first.
        Dim isStream1First As Boolean
        While True
            Dim byteCount1 As Integer
            Dim byteCount2 As Integer
            If isStream1First Then
                byteCount1 = stream1.Read(buffer1, 0, bufferSize)
                byteCount2 = stream2.Read(buffer2, 0, bufferSize)
                isStream1First = False
            Else : byteCount2 = stream2.Read(buffer2, 0, bufferSize)
                byteCount1 = stream1.Read(buffer1, 0, bufferSize)
                isStream1First = True
            End If

            ' Both reads must return the same count because bytes are compared by index within the
            ' chunk; an uneven read throws instead of comparing misaligned data.
            If byteCount1 <> byteCount2 Then Throw New StreamComparerException("Could not read an identical number of bytes from both streams.")

            For i As Integer = 0 To byteCount1 - 1
                Dim byte1 As Byte = buffer1(i)
                Dim byte2 As Byte = buffer2(i)

                ' Bytes compare as unsigned values, so 200 counts as greater than 100.
                If byte1 < byte2 Then Return ComparisonResult.ContentSmaller
                If byte1 > byte2 Then Return ComparisonResult.ContentGreater
            Next

            ' A read of 0 bytes marks the end. After the last data is read, one more pass
            ' reads 0 bytes; for example 131072 bytes with 65536
            ' reads 65536, 65536, 0 and then returns Identical.
            If byteCount1 = 0 Then Return ComparisonResult.Identical
        End While
    End Function

    Public Function Compare(ByVal fileName1 As String, ByVal fileName2 As String, ByVal bufferSize As Integer) As ComparisonResult
        If String.IsNullOrEmpty(fileName1) Then Throw New ArgumentNullException("fileName1")
        If String.IsNullOrEmpty(fileName2) Then Throw New ArgumentNullException("filename2")
        If bufferSize < 1 Then Throw New ArgumentOutOfRangeException("buffersize", "buffersize must be greater than 0.")

        ' The buffer size goes to both FileStream constructors and to the comparison, so one value
        ' sets every read size.
        Using stream1 As New IO.FileStream(fileName1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, bufferSize), _
                    stream2 As New IO.FileStream(fileName2, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, bufferSize)
            Return Compare(stream1, stream2, bufferSize)
        End Using
    End Function

    Public Function Compare(ByVal fileName1 As String, ByVal fileName2 As String) As ComparisonResult
        If String.IsNullOrEmpty(fileName1) Then Throw New ArgumentNullException("fileName1")
        If String.IsNullOrEmpty(fileName2) Then Throw New ArgumentNullException("filename2")

        Using stream1 As New IO.FileStream(fileName1, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, DefaultFileBufferSize), _
                    stream2 As New IO.FileStream(fileName2, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, DefaultFileBufferSize)
            Return Compare(stream1, stream2, DefaultFileBufferSize)
        End Using
    End Function

    Public Function Compare(ByVal file1 As IO.FileInfo, ByVal file2 As IO.FileInfo, ByVal bufferSize As Integer) As ComparisonResult
        If file1 Is Nothing Then Throw New ArgumentNullException("file1")
        If file2 Is Nothing Then Throw New ArgumentNullException("filename2")
        If bufferSize < 1 Then Throw New ArgumentOutOfRangeException("buffersize", "buffersize must be greater than 0.")
        ' The FileInfo lengths settle size differences and empty files before anything is opened,
        ' so such files are never read.
        If file1.Length < file2.Length Then Return ComparisonResult.Shorter
        If file1.Length > file2.Length Then Return ComparisonResult.Longer
        If file1.Length = 0 Then Return ComparisonResult.Identical

        Using stream1 As New IO.FileStream(file1.FullName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, bufferSize), _
                    stream2 As New IO.FileStream(file2.FullName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, bufferSize)
            Return Compare(stream1, stream2, bufferSize)
        End Using
    End Function

    Public Function Compare(ByVal file1 As IO.FileInfo, ByVal file2 As IO.FileInfo) As ComparisonResult
        Return Compare(file1, file2, DefaultFileBufferSize)
    End Function
#End Region

End Module

''' <summary>
''' This exception is raised only when the two streams yield different read counts; the protected
''' constructor lets it be rebuilt from serialized data.
''' </summary>
<Serializable()> _
Public Class StreamComparerException
    Inherits Exception
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
       ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
