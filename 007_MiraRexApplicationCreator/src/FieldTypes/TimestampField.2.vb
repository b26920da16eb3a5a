' Describes a server-maintained row version column of SQL Server type TIMESTAMP. The value is an
' 8-byte array that the client never sets, is never nullable and is not offered for indexing.
Option Explicit On
Option Infer Off
Option Strict On

Imports MiraRex.Utilities.CallTrace

Namespace FieldTypes
  Public Class TimestampField
  Inherits Field

#Region " Construction "

    Public Sub New(ByVal name As String)
      ' Always passes False for nullability, since the server fills this column for every row.
      MyBase.New(name, False)
    End Sub

#End Region

#Region " Overrides "

    Public Overrides ReadOnly Property IsIndexable() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "Object"
      End Get
    End Property
    Public Overrides ReadOnly Property IsServerDetermined() As Boolean
      Get
        Return True
      End Get
    End Property
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        ' An eight-element byte array is declared only to obtain the Byte() type, matching the
        ' eight bytes of a TIMESTAMP.
        Dim valueAsBytes(7) As Byte
        Return valueAsBytes.GetType()
      End Get
    End Property
    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        Return "TIMESTAMP"
      End Get
    End Property
    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.Timestamp)
    End Function

#End Region

  End Class
End Namespace
