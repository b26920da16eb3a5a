' Adds a non-nullable row sequence field to an existing table in three queued steps. The field is
' first added as nullable, then every existing row is set to 0 by direct SQL, and then the field
' is made non-nullable. The step order lets the NOT NULL change succeed on a table that already
' has rows.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
    ''' -----------------------------------------------------------------------------
    ''' Project	 : MiraRex.ApplicationCreator
    ''' Class	 : UpdateActions.AddRowSequenceField
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Add a row sequence field.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Partial Public Class AddRowSequenceField
        Inherits RecursiveUpdateActionBase

        Private _AddedField As RowSequenceField

        Public ReadOnly Property AddedField() As RowSequenceField
            Get
                Return _AddedField
            End Get
        End Property

        Public Sub New(ByVal table As Table, ByVal fieldName As String)
            MyBase.New(table.Parent.Parent)

            _AddedField = New RowSequenceField(fieldName)
            AddedField.IsNullable = True

            SubActions.Add(New AddField(table, AddedField))

            ' No WHERE clause is used, so every row gets 0. The result has the form "UPDATE
            ' <native table> SET <field> = 0;".
            SubActions.Add(New DirectSql(Me.Application, String.Format("UPDATE {0} SET {1} = 0;", SqlServer.SqlScriptCreator.GetNativeTableName(table), SqlServer.SqlScriptCreator.GetFieldName(AddedField, False, True))))

            ' Runs only after the UPDATE, so no existing row still holds NULL when nullability is
            ' removed.
            SubActions.Add(New ChangeFieldNullability(AddedField, False))
        End Sub

    End Class
End Namespace
