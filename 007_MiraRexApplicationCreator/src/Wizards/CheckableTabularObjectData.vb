' Extends the array-backed row with a typed view of its first column. The constructor checks that
' a first value exists and converts to TFirstColumn, and FirstDataColumn reads that value back
' through GetColumnData with the field given at construction.
Imports System
Imports System.Diagnostics.CodeAnalysis

Namespace Wizards
    Public Class CheckableTabularObjectData(Of TFirstColumn)
        Inherits CheckableTabularObjectData

        <SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId:="value")>
        Public Sub New(ByVal firstColumnField As Field, ByVal ParamArray columnData() As Object)
            ' The base constructor stores the array before the checks below run, and an empty
            ' array then throws ArgumentException.
            MyBase.New(columnData)
            If firstColumnField Is Nothing Then Throw New ArgumentNullException("firstColumnField")
            If columnData.Length < 1 Then Throw New ArgumentException("columnData must contain at least one element.")
            ' Ensure that the type of the first column is correct.
            Dim value As TFirstColumn = CType(columnData(0), TFirstColumn)
            myFirstColumnField = firstColumnField
        End Sub

        Private myFirstColumnField As Field

        Public ReadOnly Property FirstDataColumn() As TFirstColumn
            Get
                Return CType(GetColumnData(0, myFirstColumnField), TFirstColumn)
            End Get
        End Property

    End Class 'CheckableTabularObjectData

End Namespace
