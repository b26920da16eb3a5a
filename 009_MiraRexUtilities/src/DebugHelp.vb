' Formats a DataRow as readable text for debugging, one indented "name: value" line per column
' under an optional header line. It also provides a logging target that hands exceptions to the
' Exception Management Application Block's ExceptionManager, and a serializable exception type
' with the usual four constructors.
Imports System.Text
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Public Module DebugHelp

    Public Function DataRowToString(ByVal row As System.Data.DataRow) As String
        If row Is Nothing Then Throw New ArgumentNullException("row")
        ' Unlike the overload below, a null row throws here, because the default header reads the
        ' name of the row's DataSet.
        Return DataRowToString(row, "Contents of current row in " & row.Table.DataSet.DataSetName)
    End Function

    Public Function DataRowToString(ByVal row As System.Data.DataRow, ByVal hint As String) As String
        ' A null row yields an empty string rather than an exception.
        If row Is Nothing Then Return String.Empty

        Dim result As New Text.StringBuilder
        ' An empty or null hint omits the header line, so the output starts directly with the
        ' first column.
        If Not String.IsNullOrEmpty(hint) Then
            result.Append(hint)
            result.Append(Environment.NewLine)
        End If
        For Each col As DataColumn In row.Table.Columns
            ' Each column gives one line such as "    Id: 5", in the column order of the row's
            ' table.
            result.Append("    " & col.ColumnName & ": " & row(col.ColumnName).ToString)
            result.Append(Environment.NewLine)
        Next
        Return result.ToString
    End Function

End Module

#Region "Logging-Target EventLog"
Public Class EventLogLoggingTarget
    Implements ILoggingTarget

    Public Sub Log(ByVal ex As System.Exception) Implements ILoggingTarget.Log
        ' Publishing and its configuration are left entirely to ExceptionManager.
        ExceptionManager.Publish(ex)
    End Sub
End Class
#End Region

#Region "Specialized Exceptions"
<Serializable()> _
Public Class ExcelHelperException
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
    ''' <summary>
    ''' This constructor lets the serialization runtime rebuild the exception from its serialized
    ''' data.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
#End Region
