Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Base class for row-based business rules that need access to a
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
  ''' This class was introduced in Version 1.0.5735.
  ''' </para>
  ''' </remarks>
  ''' <seealso cref="ReferencedFieldDependentRuleBase"/>
  Public MustInherit Class ReferencedRowDependentRuleBase
    Inherits RowBasedBusinessRuleBase

    Private myWatchedReferenceField As FieldTypes.ReferenceField
    ''' <summary>
    ''' Gets the <see cref="FieldTypes.ReferenceField"/> monitored by this business rule: Only
    ''' rows whose <see cref="DataRowState">RowState</see> is different from
    ''' <see cref="DataRowState.Unchanged">Unchanged</see> and whose value for this field changed
    ''' or if <see cref="Field.IsNullable"/> is <see langword="True"/> is not
    ''' <see cref="DBNull"/> are processed.
    ''' </summary>
    ''' <value>A <see cref="FieldTypes.ReferenceField"/> instance; 
    ''' never <see langword="Nothing"/></value>
    ''' <remarks>
    ''' In descendants of this class, use this property to access the 
    ''' <see cref="FieldTypes.ReferenceField"/> watched by the rule.
    ''' </remarks>
    Protected ReadOnly Property WatchedReferenceField() As FieldTypes.ReferenceField
      Get
        Return Me.myWatchedReferenceField
      End Get
    End Property

    ''' <summary>
    ''' checkNullability True rejects a nullable watched field. The subclasses shown pass False and
    ''' handle DBNull references themselves.
    ''' </summary>
    Protected Sub New( _
      ByVal watchedReferenceField As FieldTypes.ReferenceField, _
      ByVal checkNullability As Boolean _
    )
      MyBase.New()
      If checkNullability AndAlso watchedReferenceField.IsNullable Then _
        Throw New ArgumentException("watchedReferenceField must not be nullable.", _
                                    "watchedReferenceField")

      Me.myWatchedReferenceField = watchedReferenceField
    End Sub

    ''' <summary>
    ''' Can be overridden to implement something that gets done for 
    ''' each row before it is persisted. 
    ''' </summary>
    ''' <param name="args">Provides information about the action to be 
    ''' executed.</param>
    ''' <param name="changedRow">The row to be persisted.</param>
    ''' <param name="referencedRow">The <see cref="DataRow"/> referenced by
    ''' <paramref name="changedRow"/>'s value of the field watched by
    ''' this instance or <see langword="Nothing"/> if the value is <see cref="DBNull"/>.
    ''' Only rows whose <see cref="DataRowState">RowState</see> is different from 
    ''' <see cref="DataRowState.Unchanged">Unchanged</see> and whose value for the
    ''' watched field changed or if <see cref="Field.IsNullable"/> is <see langword="True"/> is
    ''' not <see cref="DBNull"/> are processed.</param>
    ''' <remarks>
    ''' The <see cref="DataRow"/>s contained in <paramref name="ChangedRow"/> all belong to the 
    ''' <see cref="FieldTypes.ReferenceField.MasterTable"/> of the watched field.
    ''' </remarks>
    Protected Overridable Sub InterceptRowBeforeSave( _
      ByVal args As InterceptionArgs, ByVal changedRow As DataRow, _
      ByVal referencedRow As DataRow)
    End Sub

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      ' Each changed row is read by the watched field's name, so the rule may only be attached to
      ' that field's own table.
      If args.TableToSave Is Me.myWatchedReferenceField.Parent = False Then _
        Throw New InvalidOperationException( _
                    String.Format( _
                      "Field {0} belongs to table {1}, but table {2} should be saved.", _
                      Me.myWatchedReferenceField.Name, _
                      Me.myWatchedReferenceField.Parent.Name, _
                      args.TableToSave.Name _
                    ) _
                  )

      Dim referencedId As Object
      Dim referencedRow As DataRow
      For Each changedRow As DataRow In args.ChangedRows
        ' Only added and modified rows are passed on. Nothing here checks whether the watched
        ' field itself changed.
        If changedRow.RowState = DataRowState.Added Or changedRow.RowState = DataRowState.Modified _
          Then

          referencedId = changedRow(Me.myWatchedReferenceField.Name)
          ' The hook still runs when there is no reference, with referencedRow Nothing, so
          ' subclasses can react to a cleared reference.
          If Convert.IsDBNull(referencedId) Then
            'changedRow references no row
            Call Me.InterceptRowBeforeSave(args, changedRow, Nothing)
          Else
            ' Reference values must be Guids; any other type makes CType throw
            ' InvalidCastException. The row comes from args.RowCache, which is shared by all rows
            ' of this save.
            referencedRow = args.RowCache.GetRow(Me.myWatchedReferenceField.MasterTable, _
              CType(referencedId, Guid))
            Call Me.InterceptRowBeforeSave(args, changedRow, referencedRow)
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Can be overridden to implement something that gets done for 
    ''' each row after it is persisted. 
    ''' </summary>
    ''' <param name="args">Provides information about the action to be 
    ''' executed.</param>
    ''' <param name="changedRow">The row to be persisted.</param>
    ''' <param name="referencedRow">The <see cref="DataRow"/> referenced by
    ''' <paramref name="changedRow"/>'s value of the field watched by
    ''' this instance or <see langword="Nothing"/> if the value is <see cref="DBNull"/>.
    ''' Only rows whose <see cref="DataRowState">RowState</see> is different from 
    ''' <see cref="DataRowState.Unchanged">Unchanged</see> and whose value for the
    ''' watched field changed or if <see cref="Field.IsNullable"/> is <see langword="True"/> is
    ''' not <see cref="DBNull"/> are processed.</param>
    ''' <remarks>
    ''' The <see cref="DataRow"/>s contained in <paramref name="ChangedRow"/> all belong to the 
    ''' <see cref="FieldTypes.ReferenceField.MasterTable"/> of the watched field.
    ''' </remarks>
    Protected Overridable Sub InterceptRowAfterSave( _
      ByVal args As InterceptionArgs, ByVal changedRow As DataRow, _
      ByVal referencedRow As DataRow)
    End Sub

    ''' <summary>
    ''' Same guard as before the save, so the after-save hook also fails at once when attached to
    ''' the wrong table.
    ''' </summary>
    Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
      If args.TableToSave Is Me.myWatchedReferenceField.Parent = False Then _
        Throw New InvalidOperationException( _
                    String.Format( _
                      "Field {0} belongs to table {1}, but table {2} should be saved.", _
                      Me.myWatchedReferenceField.Name, _
                      Me.myWatchedReferenceField.Parent.Name, _
                      args.TableToSave.Name _
                    ) _
                  )

      Dim referencedId As Object
      Dim referencedRow As DataRow
      ' Unlike InterceptBeforeSave, there is no RowState filter here: every row in ChangedRows
      ' reaches the hook.
      For Each changedRow As DataRow In args.ChangedRows
        referencedId = changedRow(Me.myWatchedReferenceField.Name)
        If Convert.IsDBNull(referencedId) Then
          'changedRow references no row
          Call Me.InterceptRowAfterSave(args, changedRow, Nothing)
        Else
          referencedRow = args.RowCache.GetRow(Me.myWatchedReferenceField.MasterTable, _
            CType(referencedId, Guid))
          Call Me.InterceptRowAfterSave(args, changedRow, referencedRow)
        End If
      Next
    End Sub
  End Class
End Namespace
