Namespace UpdateActions
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Determines how an index in the new table is handled.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum MoveFieldBetweenTablesIndexHandlingOption
    ''' <summary>
    ''' If the field has always been single-field indexed, the index is cloned to the
    ''' new table/field. If the constraint has never been touched yet, a field with the
    ''' same allow / deny behaviour is created. On a restricting index, duplicate entries
    ''' in the new table / field are discarded, empty entries are copied. This mode
    ''' is the best one if you want a 1:1 move with the same properties as the original
    ''' field / index.
    ''' </summary>
    ''' <remarks>On only a client update the field shall be borne as index target if possible and we want to switch,
    ''' or a field shall be added to the new table, or it shall be created as a FK and after switching the field from
    ''' the original table does not longer fulfill its task. By default no index can be created; it is set to No Index,
    ''' just like, e.g., in Non-Restricting, Non-Null-Restricting or ViewPoint-CDE applications.
    ''' </remarks>
    CloneSingleFieldIndexStrictly

    ''' <summary>
    ''' If the field has always been single-field indexed, the index is cloned to the
    ''' new table/field. If the constraint has never been touched yet, a field with the
    ''' same allow / deny behaviour is created. On a restricting index, duplicate entries
    ''' in the new table / field are discarded, empty entries are copied. If the entries
    ''' contain Null, they are replaced with <see cref="System.DBNull.Value"/>. This mode
    ''' is the best one if you want a 1:1 move with the same properties as the original
    ''' field / index, though losing the field's content.
    ''' </summary>
    ''' <remarks>On only a client update the field can be borne into the new table as single field field unique index,
    ''' but the multi-field index in the new table uses a uniqueness rule, because e.g. the values empty or Null are allowed several
    ''' times, so an automated change to single field restricting index is not possible.
    ''' By default an empty and Null value is replaced by Null, so the restriction simply goes away.
    ''' </remarks>
    CloneSingleFieldIndexTolerateNulls

    ''' <summary>
    ''' Records are moved by SQL command, no index is checked and set; if one was restricting, 
    ''' it is removed.
    ''' </summary>
    ''' <remarks>On client perform update on only a client basis, but you decided to give up the index switch to
    ''' stay the more simple way. On server update it has to be used with care, as it will destroy restrictions in the
    ''' target table and introduce pending problems.
    ''' </remarks>
    NoIndex

    ''' <summary>
    ''' Records are moved by SQL command, the entries are added to the target field
    ''' and an unrestricted Index is created for the new table / field.
    ''' </summary>
    NonUniqueIndex

    ''' <summary>
    ''' As the desired field did not allow for duplicates, so it can be that it was due
    ''' to have one record, so the desired target can be a clear <see cref="RowValidatorAction.Warn">Warning</see> -LazyRowValidator.
    ''' If we have a warning created and worth the effort, we can simply keep this warning.
    ''' As it was hardly created, it is in general not possible to predict success.
    ''' </summary>
    NonUniqueIndexWithUniquenessRowValidator

    ''' <summary>
    ''' Records are moved by SQL command, the entries are added to the target field
    ''' and an unique Index is created for the new table / field. This defaults to a server update
    ''' if you check it by hand, or a failure on client update.
    ''' </summary>
    UniqueIndex

  End Enum

End Namespace
