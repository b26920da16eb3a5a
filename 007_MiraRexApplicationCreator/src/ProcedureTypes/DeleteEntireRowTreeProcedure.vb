' Builds a stored procedure that deletes one row of a start table together with every row that
' references it through detail references, at any depth. The constructor names and labels the
' procedure and then calls BuildText, which declares the parameters, emits a confirmation-phrase
' check and calls BuildDeleteStatement. BuildDeleteStatement walks the reference tree depth-first
' through a shared join list. It emits the deepest DELETE first, so referencing rows are removed
' before the rows they point to, and the start row is removed last.
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace ProcedureTypes
    ''' <summary>
    ''' Provides a <see cref="Procedure" /> which deletes a row from a <see cref="Table" />
    ''' together with all rows in other tables that reference it, directly or indirectly.
    ''' </summary>
    Public Class DeleteEntireRowTreeProcedure
        Inherits Procedure

        ''' <summary>
        ''' Recursively builds a <c>DELETE</c> statement with recursive <c>JOIN</c>s.
        ''' </summary>
        Private Sub BuildDeleteStatement(ByVal builder As SqlScriptBuilder, ByVal startTable As Table, ByVal joinList As List(Of ReferenceField))
            ' The table to delete from is the start table at the root, and otherwise the table
            ' holding the most recently added reference.
            Dim joinTable As Table
            If joinList.Count = 0 Then
                joinTable = startTable
            Else
                joinTable = joinList(joinList.Count - 1).Parent
            End If

            ' Recursing before emitting this table's own DELETE puts every detail table's DELETE
            ' ahead of it in the script.
            For Each xfk As ReferenceField In joinTable.FindDetailReferences(False, False)
                ' The same list is shared by all calls, so each reference is removed again after
                ' its subtree, leaving the path intact for the next sibling.
                joinList.Add(xfk)
                Me.BuildDeleteStatement(builder, startTable, joinList)
                joinList.Remove(xfk)
            Next

            builder.IndentDelete()
            builder.Line(SqlScriptCreator.GetNativeTableName(joinTable))
            builder.IndentFrom()
            builder.Line(SqlScriptCreator.GetNativeTableName(joinTable))

            ' Joins back up the path from the current table toward the start table; entry 0 is not
            ' joined because the WHERE clause filters on it directly. Example: with path [B.A,
            ' C.B], this emits DELETE C FROM C INNER JOIN B ON B's key = C.B WHERE B.A = @A.
            For index As Integer = joinList.Count - 1 To 1 Step -1
                Dim xfk As ReferenceField = joinList(index)
                builder.Indent()
                builder.Append("INNER JOIN ")
                builder.Append(SqlScriptCreator.GetNativeTableName(xfk.MasterTable))
                builder.Append(" ON ")
                builder.Append(SqlScriptCreator.GetFieldName(xfk.MasterTable.PrimaryKeyField, True, True))
                builder.Append(" = ")
                builder.Line(SqlScriptCreator.GetFieldName(xfk, True, True))
            Next

            builder.IndentWhere()
            ' At the root the start table is filtered by its own primary key; deeper down, by the
            ' first reference, which points at the start table.
            If joinList.Count = 0 Then
                builder.Append(SqlScriptCreator.GetFieldName(startTable.PrimaryKeyField, True, True))
            Else
                builder.Append(SqlScriptCreator.GetFieldName(joinList(0), True, True))
            End If
            builder.Append(" = @")
            builder.Line(startTable.Name)

            builder.Line()
            ' Adds each statement's affected row count to the output total.
            builder.Line("SET @Geloescht = @Geloescht + @@ROWCOUNT")
            builder.Line()
        End Sub

        ''' <summary>
        ''' Builds the procedure text.
        ''' </summary>
        Private Sub BuildText(ByVal startTable As Table)
            ' Builds the confirmation field with the exact sentence the caller must send for the
            ' deletion to run.
            Dim confirmationPhraseParameter As New ConfirmationPhraseField("Confirmation", String.Concat("Ich möchte den gewählten Datensatz in '", startTable.FriendlyName, "' und alles darunter unwiderruflich löschen!"))
            confirmationPhraseParameter.FriendlyName = "Sicherheitsabfrage"

            With Me.Parameters
                .Add(startTable, False, ParameterDirection.Input)
                .Add(confirmationPhraseParameter, ParameterDirection.Input)
                .Add(New IntegerField("Geloescht", True, 0, Integer.MaxValue) With {.FriendlyName = "Gelöschte Datensätze"}, ParameterDirection.Output)
            End With

            Dim builder As New SqlScriptBuilder()
            ' Emits IF the phrase differs, RAISERROR; otherwise a BEGIN block that holds all the
            ' DELETEs.
            builder.IndentIf()
            builder.Append("@Confirmation <> ")
            builder.Line(confirmationPhraseParameter.FormatValueForSqlServer(confirmationPhraseParameter.ConfirmationPhrase))
            builder.Line("RAISERROR('Wrong confirmation phrase.', 16, 1)")
            builder.DecreaseIndent()
            builder.LineElse()
            builder.LineBegin()

            builder.Line()
            ' Resets the output counter before the DELETE statements add their row counts to it.
            builder.Line("SET @Geloescht = 0")
            builder.Line()
            Dim joinList As New List(Of ReferenceField)()
            Me.BuildDeleteStatement(builder, startTable, joinList)

            builder.LineEnd()
            Me.Text = builder.ToString()
        End Sub

        ''' <summary>
        ''' Initializes a <see cref="DeleteEntireRowTreeProcedure" /> for a specific <see cref="Table" />.
        ''' </summary>
        Public Sub New(ByVal startTable As Table)
            MyBase.New("DeleteEntireRowTree" & startTable.Name, ProcedureUsage.ActionOnly)
            Me.FriendlyName = String.Concat(startTable.FriendlyName, " vollständig löschen")
            Me.Description = String.Concat("Dieser Befehl löscht einen Datensatz aus '", startTable.FriendlyName, "' einschließlich aller darunter gespeicherten Datensätze UNWIDERBRINGLICH.")

            Me.BuildText(startTable)
            Me.InteractiveWarning = String.Concat("Wollen Sie tatsächlich den gewählten Datensatz in '", startTable.FriendlyName, "' und alle darunter gespeicherten Datensätze unwiderbringlich löschen?")
            Me.KeepDialogOpen = True
        End Sub
    End Class
End Namespace
