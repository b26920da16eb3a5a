' Keeps a working copy of a table row and runs the table's field-based business rules on it. A row
' is created through a TableAccessor and can be seeded from an existing row. When a field value
' pair changes, the new value goes into the row and the rules run. Then every field value is
' copied back into the pair collection, so the collection also shows values the rules derived.
Imports MiraRex.ApplicationCreator.DataAccessorTypes

Namespace Wizards.DataChangeRequestWizardSteps

    Public Class BusinessRuleHandler

        Private myAccessor As TableAccessor
        Private myRow As DataRow

        ''' <summary>
        ''' Both constructors call this first, so myAccessor and myRow are set before anything else
        ''' touches them.
        ''' </summary>
        Private Sub Check(ByVal table As Table)
            If table Is Nothing Then Throw New ArgumentNullException("table")
            myAccessor = New TableAccessor(table)
            myRow = myAccessor.NewRow()
        End Sub

#Region "Constructor"

        Public Sub New(ByVal table As Table)
            Check(table)
        End Sub

        Public Sub New(ByVal table As Table, ByVal row As DataRow)
            Check(table)
            If row Is Nothing Then Throw New ArgumentNullException("row")

            ' Columns are copied by position. The source row must have at least as many columns as
            ' the new row, in the same order.
            For i As Integer = 0 To myRow.Table.Columns.Count - 1
                myRow(i) = row(i)
            Next
        End Sub

#End Region

        Public Sub CallFieldBasedBusinessRules()
            myAccessor.CallFieldBasedBusinessRules(myRow)
        End Sub

        Public ReadOnly Property Row() As DataRow
            Get
                Return myRow
            End Get
        End Property

        Public Sub HandlePairValueChanged(ByVal data As FieldValuePairCollection, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs)
            Row(e.Pair.Field.Name) = e.Pair.Value
            CallFieldBasedBusinessRules()
            ' Only fields that the pair collection contains are written back; other fields stay in
            ' the row alone.
            For Each field As Field In myAccessor.Table.Fields
                If data.Contains(field.Name) Then
                    data(field.Name).Value = Row(field.Name)
                End If
            Next
        End Sub

    End Class

End Namespace
