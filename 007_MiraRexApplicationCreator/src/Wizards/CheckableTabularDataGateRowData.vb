Namespace Wizards
    ''' <summary>
    ''' Data that is used with the CheckableTabularDataCollectionWizardStep
    ''' class must be of a (sub)type of CheckableTabularDataBase. This
    ''' class makes sure that DataGateRowBases can be used as well.
    ''' </summary>
    Public Class CheckableTabularDataGateRowData
        Inherits CheckableTabularDataBase

        Public Sub New(ByVal row As DataGateRowBase)
            If row Is Nothing Then Throw New ArgumentNullException("row")
            myRow = row
        End Sub 'New

        Private myRow As DataGateRowBase

        Public ReadOnly Property Row() As DataGateRowBase
            Get
                Return myRow
            End Get
        End Property

        ''' <summary>
        ''' A field with a Parent is read as a regular field of the row. A field without one is read
        ''' as a supplement field.
        ''' </summary>
        Public Overrides Function GetColumnData(ByVal index As Integer, ByVal field As Field) As Object
            ' Either use supplement or base field.
            If field.Parent IsNot Nothing Then
                Return myRow.UntypedFieldValue(field)
            Else
                Return myRow.GetUntypedSupplementFieldValue(field)
            End If
        End Function 'GetColumnData

    End Class 'CheckableTabularDataGateRowData

End Namespace
