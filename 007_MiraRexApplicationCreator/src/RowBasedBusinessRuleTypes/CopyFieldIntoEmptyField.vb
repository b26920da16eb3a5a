Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Copies the value of a <see cref="Field">field</see> in a 
  ''' <see cref="DataRow">row</see> to another field in the same row if the new row's value is 
  ''' <see cref="DBNull"/>.
  ''' </summary>
  ''' <remarks>
  ''' <para>This class was introduced in version 1.0.5735.</para>
  ''' </remarks>
  Public Class CopyFieldIntoEmptyField
    Inherits RowBasedBusinessRuleBase

    ''' <summary>
    ''' Gets the field whose value is copied to <see cref="TargetField"/> if 
    ''' <see cref="TargetField"/>'s value is <see cref="DBNull"/>.
    ''' </summary>
    ''' <value>A <see cref="Field"/> instance; never <see langword="Nothing"/>.</value>
    Public ReadOnly Property SourceField() As Field

    ''' <summary>
    ''' Gets the field whose value is set to the value of <see cref="SourceField"/> if its own
    ''' value is <see cref="DBNull"/>.
    ''' </summary>
    ''' <value>A <see cref="Field"/> instance; never <see langword="Nothing"/>.</value>
    Public ReadOnly Property TargetField() As Field

    Public Sub New( _
      ByVal sourceField As Field, _
      ByVal targetField As Field _
    )
      MyBase.New()
      If sourceField Is Nothing Then Throw New ArgumentNullException("sourceField")
      If targetField Is Nothing Then Throw New ArgumentNullException("targetField")
      ' Both fields are read from the same DataRow, so they must belong to the same table.
      If sourceField.Parent Is targetField.Parent = False Then _
        Throw New ArgumentException( _
                    String.Format( _
                      "Fields {0}.{1} and {2}.{3} do not belong to the same table.", _
                      sourceField.Parent.Name, sourceField.Name, _
                      targetField.Parent.Name, targetField.Name _
                    ) _
                  )

      ' Copying a field onto itself would never change anything.
      If sourceField Is targetField Then _
        Throw New ArgumentException( _
                    "sourceField and targetField must be different fields." _
                  )

      ' Keeps this rule from ever writing a system field.
      If targetField.IsSystemField Then _
        Throw New ArgumentException( _
                    "targetField must not be a SystemField.", "targetField" _
                  )

      Me.SourceField = sourceField
      Me.TargetField = targetField
    End Sub

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      For Each changedRow As DataRow In args.ChangedRows
        ' Added and modified rows only. A target that already holds a value is never overwritten,
        ' and a DBNull source leaves the target DBNull. A target cleared during an edit is
        ' refilled from the source on save.
        If changedRow.RowState = DataRowState.Added Or changedRow.RowState = DataRowState.Modified _
          Then
          'new row (added) or changed row (modified)

          If Convert.IsDBNull(changedRow(Me.TargetField.Name)) Then
            'targetfield is empty
            changedRow(Me.TargetField.Name) = changedRow(Me.SourceField.Name)
          End If
        End If
      Next
    End Sub
  End Class
End Namespace
