Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Base class for row-based business rules that need access to a value in a
  ''' row that is referenced by a certain field.
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' The functionality of this class is provided so that the functionality
  ''' that accesses the referenced table is not duplicated. The database is queried only once
  ''' for each reference found - if multiple rows refer to the same row, the referenced row is
  ''' shared using <see cref="RowCache">row caches</see>.
  ''' </para>
  ''' <para>
  ''' This class was introduced in Version 1.0.3853.38163.
  ''' </para>
  ''' </remarks>
  Public MustInherit Class ReferencedFieldDependentRuleBase
    Inherits ReferencedRowDependentRuleBase

    Private myFieldInReferencedTable As Field
    ''' <summary>
    ''' Gets the <see cref="Table.Fields">field</see> in the referenced table that
    ''' is of interest to this business rule.
    ''' </summary>
    ''' <value>A <see cref="Field"/> instance; never <see langword="Nothing"/>.</value>
    ''' <remarks>
    ''' In descendants of this class, use this property to access this field in
    ''' <see cref="InterceptRowAndFieldBeforeSave"/>.
    ''' </remarks>
    Public ReadOnly Property FieldInReferencedTable() As Field
      Get
        Return Me.myFieldInReferencedTable
      End Get
    End Property

    ''' <summary>
    ''' Must run after MyBase.New, which sets WatchedReferenceField. The field must belong to the
    ''' master table, because it is read by name from the rows fetched from that table.
    ''' </summary>
    Private Sub NewInternal(ByVal fieldInReferencedTable As Field)
      If fieldInReferencedTable.Parent Is Me.WatchedReferenceField.MasterTable = False Then _
        Throw New ArgumentNullException("fieldInReferencedTable must belong to the " & _
          "field referenced by the watched field.")

      Me.myFieldInReferencedTable = fieldInReferencedTable
    End Sub

    ''' <summary>
    ''' checkNullability is passed through unchanged; the base constructor uses it to reject
    ''' nullable watched fields.
    ''' </summary>
    Protected Sub New( _
      ByVal watchedReferenceField As FieldTypes.ReferenceField, _
      ByVal checkNullability As Boolean, ByVal fieldInReferencedTable As Field)
      MyBase.New(watchedReferenceField, checkNullability)
      Call Me.NewInternal(fieldInReferencedTable)
    End Sub

    ''' <summary>
    ''' Can be overridden to implement something that gets done for 
    ''' each row and field before it is persisted. 
    ''' </summary>
    ''' <param name="args">Provides information about the action to be 
    ''' executed.</param>
    ''' <param name="changedRow">The row to be persisted.</param>
    ''' <param name="referencedFieldValue">The value for the 
    ''' <see cref="FieldInReferencedTable"/> field in the row referenced by
    ''' <paramref name="changedRow"/>'s value of the field watched by
    ''' this instance or <see langword="Nothing"/> if no row is referenced.
    ''' Only rows whose <see cref="DataRowState">RowState</see> is different from 
    ''' <see cref="DataRowState.Unchanged">Unchanged</see> and whose value for the
    ''' watched field changed or if <see cref="Field.IsNullable"/> is <see langword="True"/> is
    ''' not <see cref="DBNull"/> are processed.</param>
    ''' <remarks>
    ''' The <see cref="DataRow"/>s contained in <paramref name="ChangedRow"/> all belong to the 
    ''' <see cref="Table.Fields">table</see> of the field watched by this instance.
    ''' </remarks>
    Protected Overridable Sub InterceptRowAndFieldBeforeSave( _
      ByVal args As InterceptionArgs, _
      ByVal changedRow As System.Data.DataRow, ByVal referencedFieldValue As Object)
    End Sub

    Protected Overrides Sub InterceptRowBeforeSave( _
      ByVal args As InterceptionArgs, ByVal changedRow As DataRow, _
      ByVal referencedRow As DataRow)

      ' Subclasses get Nothing when no row is referenced, and DBNull when the referenced row's
      ' field is empty, so they must handle both.
      If referencedRow Is Nothing Then
        'changedRow references no row
        Call Me.InterceptRowAndFieldBeforeSave(args, changedRow, Nothing)
      Else
        ' Read by name from the referenced row, which belongs to the master table checked in
        ' NewInternal.
        Call Me.InterceptRowAndFieldBeforeSave(args, changedRow, _
          referencedRow(Me.myFieldInReferencedTable.Name))
      End If
    End Sub

    ''' <summary>
    ''' Can be overridden to implement something that gets done for 
    ''' each row and field after it is persisted. 
    ''' </summary>
    ''' <param name="args">Provides information about the action to be 
    ''' executed.</param>
    ''' <param name="changedRow">The row to be persisted.</param>
    ''' <param name="referencedFieldValue">The value for the 
    ''' <see cref="FieldInReferencedTable"/> field in the row referenced by
    ''' <paramref name="changedRow"/>'s value of the field watched by
    ''' this instance or <see langword="Nothing"/> if no row is referenced.
    ''' Only rows whose <see cref="DataRowState">RowState</see> is different from 
    ''' <see cref="DataRowState.Unchanged">Unchanged</see> and whose value for the
    ''' watched field changed or if <see cref="Field.IsNullable"/> is <see langword="True"/> is
    ''' not <see cref="DBNull"/> are processed.</param>
    ''' <remarks>
    ''' The <see cref="DataRow"/>s contained in <paramref name="ChangedRow"/> all belong to the 
    ''' <see cref="Table.Fields">table</see> of the field watched by this instance.
    ''' </remarks>
    Protected Overridable Sub InterceptRowAndFieldAfterSave( _
      ByVal args As InterceptionArgs, _
      ByVal changedRow As System.Data.DataRow, ByVal referencedFieldValue As Object)
    End Sub

    Protected Overrides Sub InterceptRowAfterSave( _
      ByVal args As InterceptionArgs, ByVal changedRow As DataRow, _
      ByVal referencedRow As DataRow)

      If referencedRow Is Nothing Then
        'changedRow references no row
        Call Me.InterceptRowAndFieldAfterSave(args, changedRow, Nothing)
      Else
        ' Same mapping as before the save: Nothing when no row is referenced, otherwise the field
        ' value, which may be DBNull.
        Call Me.InterceptRowAndFieldAfterSave(args, changedRow, _
          referencedRow(Me.myFieldInReferencedTable.Name))
      End If
    End Sub
  End Class
End Namespace
