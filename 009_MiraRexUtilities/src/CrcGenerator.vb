''' <summary>CRC-32 (the IEEE polynomial, reflected, as in ZIP) over bytes accepted one at a time.</summary>
Public Class CrcGenerator

  Private Shared ReadOnly myTable As UInteger() = CreateTable()
  Private myValue As UInteger = &HFFFFFFFFUI

  Private Shared Function CreateTable() As UInteger()
    Dim table(255) As UInteger
    For n As Integer = 0 To 255
      Dim c As UInteger = CUInt(n)
      For k As Integer = 1 To 8
        c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
      Next
      table(n) = c
    Next
    Return table
  End Function

  Public Sub Reset()
    myValue = &HFFFFFFFFUI
  End Sub

  Public Sub Accept(ByVal value As Byte)
    myValue = myTable(CInt((myValue Xor value) And &HFFUI)) Xor (myValue >> 8)
  End Sub

  ''' <summary>The CRC of the bytes accepted since the last Reset.</summary>
  Public ReadOnly Property Crc() As UInteger
    Get
      Return myValue Xor &HFFFFFFFFUI
    End Get
  End Property

End Class
