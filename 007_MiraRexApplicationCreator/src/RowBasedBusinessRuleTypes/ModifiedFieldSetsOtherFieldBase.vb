Option Strict On
Imports System.Data

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Manages database interception rules to set a field depending on changes made to
  ''' another field in the same row.
  ''' </summary>
  ''' <remarks>
  ''' This rule waits for modifications of a trigger field. If such a field is found
  ''' to be modified, the target field's new value is set depending on the old and
  ''' new values of the trigger field. This setting of the target value is delegated
  ''' to a derived class in <c>SetTargetValue(InterceptionArgs, DataRow, Object, Object)</c>.
  ''' </remarks>
  Public MustInherit Class ModifiedFieldSetsOtherFieldBase : Inherits RowBasedBusinessRuleBase
#Region " Constructors "
#Region " Protected Constructor ModifiedFieldSetsOtherFieldBase(...) "
    ''' <summary>
    ''' Both fields must be in one table, because they are read and written on the same DataRow.
    ''' </summary>
    Protected Sub New(ByVal triggerField As Field, ByVal targetField As Field, ByVal nullSetsNull As Boolean)
      MyBase.New()
      If triggerField Is Nothing Then Throw New ArgumentNullException("triggerField")
      If targetField Is Nothing Then Throw New ArgumentNullException("targetField")
      If Not (triggerField.Parent Is targetField.Parent) Then Throw New ArgumentException( _
        "triggerField and targetField must belong to the same table.")
      myTriggerField = triggerField
      myTargetField = targetField
      myNullSetsNull = nullSetsNull
    End Sub
#End Region
#End Region

#Region " Properties "
    Private myTriggerField As Field
    ''' <summary>
    ''' Triggers the rule execution when modified.
    ''' </summary>
    Public ReadOnly Property TriggerField() As Field
      Get
        Return myTriggerField
      End Get
    End Property

    Private myTargetField As Field
    ''' <summary>
    ''' Set depending on <see cref="TriggerField"/>'s value
    ''' </summary>
    ''' <remarks>
    ''' Logic to set this field is absent in this base class. It is usually delegated
    ''' to a descendant.
    ''' </remarks>
    Public ReadOnly Property TargetField() As Field
      Get
        Return myTargetField
      End Get
    End Property

    ''' <summary>
    ''' Determines whether NULL values in the <see cref="TriggerField"/> cause a NULL
    ''' value in the <see cref="TargetField"/> or shall leave the <see cref="TargetField"/> untouched.
    ''' </summary>
    Public ReadOnly Property NullSetsNull() As Boolean
      Get
        Return myNullSetsNull
      End Get
    End Property
    Private myNullSetsNull As Boolean

    ''' <summary>
    ''' Reads or sets the DataRow's target Field's Value.
    ''' </summary>
    Protected Default Property TargetFieldValue(ByVal row As DataRow) As Object
      Get
        Return row(myTargetField.Name)
      End Get
      Set(ByVal Value As Object)
        row(myTargetField.Name) = Value
      End Set
    End Property
#End Region

#Region " InterceptBeforeSave(ByVal args As DataLayer.InterceptionArgs) "
    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      'Delegate the setting of the target value to the descendant.
      '1. Loop through all added or modified rows.
      For Each row As DataRow In args.ChangedRows
        Dim RowState As DataRowState = row.RowState
        If RowState = DataRowState.Added Or RowState = DataRowState.Modified Then
          '2. When a TriggerField has not been set but a value for the target shall be automatically set in this case... 
          Dim curTriggerFieldValue As Object = row(myTriggerField.Name)
          ' With NullSetsNull, a NULL trigger always clears the target, even if the trigger did
          ' not change. SetTargetValue is not called then. Without it, a change to NULL reaches
          ' SetTargetValue with DBNull as the new value.
          If Convert.IsDBNull(curTriggerFieldValue) AndAlso myNullSetsNull Then
            TargetFieldValue(row) = Convert.DBNull
          Else
            '3. When the trigger value has really changed, delegate the setting of the target value to the descendant.
            Dim oldTriggerFieldValue As Object
            ' Added rows have no Original version. With DBNull as the old value, a new row with a
            ' non-null trigger counts as changed.
            If RowState = DataRowState.Added Then
              oldTriggerFieldValue = DBNull.Value
            Else
              oldTriggerFieldValue = row(myTriggerField.Name, DataRowVersion.Original)
            End If
            ' An unchanged trigger leaves the target as it is, so values set by hand in the target
            ' survive.
            If Not (Field.AreValuesEqual(oldTriggerFieldValue, curTriggerFieldValue)) Then
              SetTargetValue(args, row, oldTriggerFieldValue, curTriggerFieldValue)
            End If
          End If
        End If
      Next
    End Sub
#End Region
#Region " protected MustOverride Sub SetTargetValue(args As InterceptionArgs, row As DataRow, oldTriggerFieldValue As Object, newTriggerFieldValue As Object) "
    ''' <summary>
    ''' Implements the business logic to set a different field's value in dependency on changes
    ''' made to the trigger field.
    ''' </summary>
    ''' <remarks>
    ''' Called only when newTriggerFieldValue is not equal to oldTriggerFieldValue.
    ''' </remarks>
    Protected MustOverride Sub SetTargetValue(ByVal args As InterceptionArgs, _
      ByVal row As DataRow, ByVal oldTriggerFieldValue As Object, ByVal newTriggerFieldValue As Object)
#End Region

  End Class
End Namespace
