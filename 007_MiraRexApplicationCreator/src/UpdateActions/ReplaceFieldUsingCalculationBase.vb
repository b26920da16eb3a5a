' Base class for update actions that swap a field for a new one whose values are computed in SQL
' from the old one. The constructor queues several steps: rename the old field if the names clash,
' add the new field as nullable after it, fill it with an UPDATE, restore its nullability, move
' the indexes over, and remove the old field. Update statements are determined before the old
' field object's name and friendly name are put back.
Namespace UpdateActions
    ''' -----------------------------------------------------------------------------
    ''' Project	 : MiraRex.ApplicationCreator
    ''' Class	 : UpdateActions.ReplaceFieldUsingCalculationBase
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Base class to generate the Action instances necessary to replace a field using 
    ''' the calculation provided by derived class.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public MustInherit Class ReplaceFieldUsingCalculationBase
        Inherits RecursiveUpdateActionBase

        Public Sub New(ByVal oldField As Field, ByVal newField As Field, ByVal calculationSql As String)
            MyBase.New(oldField.Parent.Parent.Parent)

            If newField Is Nothing Then Throw New ArgumentNullException("newField")
            If Not newField.Parent Is Nothing Then Throw New ArgumentException("newField must not yet belong to a table.", "newField")
            If String.IsNullOrEmpty(calculationSql) Then Throw New ArgumentNullException("calculationSql")

            ' The original name, friendly name and the new field's intended nullability are saved
            ' first, because the steps below change all three.
            Dim oldName As String = oldField.Name, name As String = oldName, friendlyName As String = oldField.FriendlyName, isNullable As Boolean = newField.IsNullable

            ' The comparison ignores case, so "Price" and "price" clash. The old field is then
            ' renamed to "PriceRenamed", and the statements are determined right away, before the
            ' new field with the original name is added.
            If String.Compare(oldName, newField.Name, True) = 0 Then
                oldName &= "Renamed"
                SubActions.Add(New RenameField(oldField, oldName))
                SubActions.DetermineUpdateStatements()
            End If

            newField.IsNullable = True
            SubActions.Add(New AddField(oldField, newField, AddField.AddLocation.AfterExistingField))

            ' {0} in calculationSql is replaced by the old column's current name. For example,
            ' "{0} * 100" with a renamed old field gives "UPDATE <table> SET Price = PriceRenamed
            ' * 100;".
            SubActions.Add(New DirectSql(Me.Application, _
                String.Format("UPDATE {0} SET {1} = {2};", SqlServer.SqlScriptCreator.GetNativeTableName(oldField.Parent), newField.Name, _
                    String.Format(calculationSql, oldName))))

            If Not isNullable Then SubActions.Add(New ChangeFieldNullability(newField, False))
            SubActions.Add(New ReplaceFieldInIndexes(oldField, newField))

            SubActions.Add(New RemoveField(oldField))

            ' The statements are fixed here, before the next two lines restore the old field's
            ' name and friendly name on the model object.
            SubActions.DetermineUpdateStatements()

            oldField.Name = name
            oldField.FriendlyName = friendlyName
        End Sub
    End Class
End Namespace
