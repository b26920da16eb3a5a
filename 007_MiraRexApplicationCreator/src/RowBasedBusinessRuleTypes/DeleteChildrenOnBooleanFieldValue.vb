Option Strict On
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports System.Data

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Implements an interception rule that deletes detail rows when the boolean field
  ''' of their parent row has been set to the triggering value.
  ''' </summary>
  Public Class DeleteChildrenOnBooleanFieldValue : Inherits RowBasedBusinessRuleBase

#Region " Constructors "
#Region " Public Sub New(booleanField As Field, trueMeansDeleteChildren As Boolean, childReference As FieldTypes.ReferenceField) : Link tables "
    Public Sub New(ByVal booleanField As FieldTypes.BooleanField, ByVal trueMeansDeleteChildren As Boolean, _
      ByVal childReference As FieldTypes.ReferenceField)
      ' childReference must point at the table that holds booleanField, because the parent IDs
      ' collected are rows of that table.
      If booleanField Is Nothing Then Throw New ArgumentNullException("booleanField")
      If childReference Is Nothing Then Throw New ArgumentNullException("childReference")
      If Not (childReference.MasterTable Is booleanField.Parent) Then Throw New ArgumentException( _
        "The childReference must refer the table with the booleanField.")
      myBooleanField = booleanField
      myTrueMeansDeleteChildren = trueMeansDeleteChildren
      myChildReference = childReference
    End Sub
#End Region
#End Region

#Region " Public Properties "
#Region " BooleanField As FieldTypes.BooleanField "
    ''' <summary>
    ''' Returns the <see cref="FieldTypes.BooleanField"/> that triggers the deletion of children
    ''' rows when set to the <see cref="TrueMeansDeleteChildren"/> value.
    ''' </summary>
    Public ReadOnly Property BooleanField() As FieldTypes.BooleanField
      Get
        Return myBooleanField
      End Get
    End Property
    Private myBooleanField As FieldTypes.BooleanField
#End Region
#Region " TrueMeansDeleteChildren As Boolean "
    ''' <summary>
    ''' Returns the <see cref="Boolean"/> value in the <see cref="BooleanField"/> that's
    ''' considered to trigger the deletion of children rows.
    ''' </summary>
    Public ReadOnly Property TrueMeansDeleteChildren() As Boolean
      Get
        Return myTrueMeansDeleteChildren
      End Get
    End Property
    Private myTrueMeansDeleteChildren As Boolean
#End Region
#Region " ChildReference As  FieldTypes.ReferenceField "
    ''' <summary>
    ''' Returns the <see cref="FieldTypes.ReferenceField"/> in the child table that
    ''' points to the <see cref="BooleanField"/> table rows that triggers the row deletion.
    ''' </summary>
    Public ReadOnly Property ChildReference() As FieldTypes.ReferenceField
      Get
        Return myChildReference
      End Get
    End Property
    Private myChildReference As FieldTypes.ReferenceField
#End Region
#End Region

#Region " Working data "
    Private myParentIds As New List(Of Guid)
#End Region

#Region " InterceptBeforeSave(ByVal args As DataLayer.InterceptionArgs) "
    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      'Collect the IDs of all parent rows that have entered the trigger state.
      myParentIds.Clear()
      For Each row As DataRow In args.ChangedRows
        ' Only modified rows count. The current value is tested, not whether it changed, so any
        ' edit of a row already in the trigger state deletes its children again. A NULL flag never
        ' equals a Boolean and never triggers.
        If row.RowState = DataRowState.Modified AndAlso _
          row(BooleanField.Name).Equals(TrueMeansDeleteChildren) Then
          ' IDs are collected before the save. The deletion follows in InterceptAfterSave within
          ' the same transaction.
          myParentIds.Add(CType(row("ID"), Guid))
        End If
      Next
    End Sub
#End Region

#Region " InterceptAfterSave(ByVal args As DataLayer.InterceptionArgs) : Delete detail items "
    Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
      'Check whether children rows must be deleted.
      If myParentIds.Count > 0 Then
        'Delete children.
        Dim ChildAccessor As New DataAccessorTypes.DetailTableAccessor(ChildReference)
        For Each ParentID As Guid In myParentIds
          ' LoadData returns the number of child rows. With zero there is nothing to delete or
          ' save.
          If ChildAccessor.LoadData(args.Transaction, False, ParentID) > 0 Then
            'Delete all children.
            For Each row As DataRow In ChildAccessor.FirstTable.Rows
              row.Delete()
            Next
            ChildAccessor.SaveData(args.Transaction, True)
          End If
        Next
        ' Cleared so a later save does not repeat the deletions.
        myParentIds.Clear()
        ' Reported whenever any parent qualified, even if no children were found.
        args.Accessor.TablesModifiedByBusinessRules.Include(ChildReference.Parent)
      End If
    End Sub
#End Region

  End Class
End Namespace
