' Collects checkable table rows in a UniqueReferenceItemsCollection. It also provides a plain row
' type that stores its column values in the array given at construction and looks them up by
' position.
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.Utilities.Collections

Namespace Wizards

    <SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="DataBase")> Public Class CheckableTabularDataBaseCollection
        Inherits UniqueReferenceItemsCollection(Of CheckableTabularDataBase)

        Public Sub New()
        End Sub

    End Class 'CheckableTabularDataBaseCollection

    Public Class CheckableTabularObjectData
        Inherits CheckableTabularDataBase

        Public Sub New(ByVal ParamArray columnData() As Object)
            myColumnData = columnData
        End Sub

        Private myColumnData() As Object

        ''' <summary>
        ''' The field argument is ignored here. An index outside the array, for example 3 when three
        ''' values are stored, yields DBNull.Value instead of throwing.
        ''' </summary>
        Public Overrides Function GetColumnData(ByVal index As Integer, ByVal field As Field) As Object
            If index < 0 OrElse index >= myColumnData.Length Then
                Return DBNull.Value
            Else
                Return myColumnData(index)
            End If
        End Function 'GetColumnData

    End Class 'CheckableTabularObjectData

End Namespace
