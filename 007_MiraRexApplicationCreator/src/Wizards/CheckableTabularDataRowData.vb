Imports System.Data

Namespace Wizards
    ''' <summary>
    ''' Data that is used with the CheckableTabularDataCollectionWizardStep
    ''' class must be of a (sub)type of CheckableTabularDataBase. This
    ''' class makes sure that DataRows can be used as well.
    ''' </summary>
    Public Class CheckableTabularDataRowData
        Inherits CheckableTabularDataBase

        Public Sub New(ByVal row As DataRow)
            If row Is Nothing Then Throw New ArgumentNullException("row")
            myRow = row
        End Sub 'New

        Private myRow As DataRow

        ''' <summary>
        ''' The index is ignored and the column is looked up by field.Name. A name that is not in
        ''' the row's table throws from the DataRow indexer.
        ''' </summary>
        Public Overrides Function GetColumnData(ByVal index As Integer, ByVal field As Field) As Object
            Return myRow(field.Name)
        End Function 'GetColumnData

    End Class 'CheckableTabularDataRowData

End Namespace
