Option Strict On
Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Is a helper to implement row based business rules that need to run the sum of
  ''' a numeric field from a child table and test its value vs. master data.
  ''' </summary>
  Public MustInherit Class ChildFieldSumCalculatorBase : Inherits RowBasedBusinessRuleBase
#Region " Constructors "
#Region " Protected Sub New(parentTable As Table, childField As NumericField) "
    ''' <summary>
    ''' Builds one query that sums childField. It walks the shortest reference path from the child
    ''' table to parentTable, adding a joined node for each reference in between. Only the reference
    ''' into parentTable gets the key condition, so that path must end at parentTable.
    ''' </summary>
    Protected Sub New(ByVal parentTable As Table, ByVal childField As NumericField)
      MyBase.New()
      If parentTable Is Nothing Then Throw New ArgumentNullException("parentTable")
      If childField Is Nothing Then Throw New ArgumentNullException("childField")
      myChildField = childField
      myQuery = New AdHocAnalysis.QueryDefinition(childField.Parent, False)
      With myQuery.Root.FieldInfos
        'Add sum on child field
        .Add(myChildField).GroupCalculation = FieldInfo.GroupCalculationType.Sum
        'Create key field relation to the parent table
        Dim currentNode As TableNodeBase = myQuery.Root
        For Each foreignReference As FieldTypes.ReferenceField In _
          childField.Parent.FindShortestPath(parentTable, True)
          If foreignReference.MasterTable Is parentTable Then
            'Add key field restriction on the final reference field
            myKeyCondition = New EqualsCondition
            currentNode.FieldInfos.Add(foreignReference).Conditions.Add(myKeyCondition)
          Else
            'In between reference field: Create or find corresponding table nodes
            currentNode = currentNode.Nodes.Add(currentNode.Nodes.ValidReferences.GetUniqueItem(foreignReference))
          End If
        Next
      End With
    End Sub
#End Region
#End Region

#Region " Abstract interface definition "
#Region " protected MustOverride ProcessSum(interceptionArgs, currentRow, detailSum) "
    ''' <summary>
    ''' Receives 0 when there are no child rows or the sum is NULL.
    ''' </summary>
    Protected MustOverride Sub ProcessSum(ByVal args As InterceptionArgs, _
      ByVal currentRow As DataRow, ByVal detailSum As Decimal)
#End Region
#Region " protected ShallProcessRow(interceptionArgs, currentRow) "
    Protected Overridable Function ShallProcessRow(ByVal args As InterceptionArgs, _
      ByVal currentRow As DataRow) As Boolean
      Return True
    End Function
#End Region
#End Region

#Region " Properties "
#Region " ChildField As NumericField "
    Private myChildField As NumericField
    Protected ReadOnly Property ChildField() As NumericField
      Get
        Return myChildField
      End Get
    End Property
#End Region
#End Region

#Region " Working Data "
    Private myQuery As QueryDefinition
    Private myKeyCondition As EqualsCondition
#End Region

#Region " FinishInterception(ByVal args As DataLayer.InterceptionArgs) "
    Public Overrides Sub FinishInterception(ByVal args As InterceptionArgs)
      ' Only added or modified rows that pass ShallProcessRow are checked.
      For Each row As DataRow In args.ChangedRows
        If (row.RowState = DataRowState.Added Or row.RowState = DataRowState.Modified) _
          AndAlso ShallProcessRow(args, row) Then
          'Load the sum of the child field for the current row.
          myKeyCondition.Value = row("ID")
          Dim result As DataTable = myQuery.LoadData(args.Transaction)
          Dim ChildSum As Decimal = 0
          ' An empty result or a NULL sum leaves ChildSum at 0.
          If result.Rows.Count > 0 Then
            Dim value As Object = result.Rows(0)(0)
            If Not Convert.IsDBNull(value) Then ChildSum = CType(value, Decimal)
          End If
          ProcessSum(args, row, ChildSum)
        End If
      Next
    End Sub
#End Region

  End Class
End Namespace
