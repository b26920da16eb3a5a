' Builds a stored procedure that deletes old entries from a row change log table. A row is deleted
' only if its change time is earlier than both the caller's @DeleteBefore date and the current
' date minus the table's minimum days to keep. When the log table has a parent field, a parameter
' for that parent is added and the deletion is limited to that parent's rows. The number of
' deleted rows is returned in an output parameter.
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Globalization, System.Text

Namespace ProcedureTypes
    ''' <summary>
    ''' Provides a <see cref="Procedure" /> which deletes old rows from a 
    ''' <see cref="RowChangeLogTable" />.
    ''' </summary>
    Public Class DeleteOldRowChangeLogEntriesProcedure
        Inherits Procedure

#Region "Construction Methods"

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        Public Sub New(ByVal rowChangeLogTable As RowChangeLogTable)
            MyBase.New("ToolsDeleteOld" & rowChangeLogTable.Name & "Rows", ProcedureUsage.ActionOnly)

            Me.FriendlyName = String.Concat(rowChangeLogTable.FriendlyName, " - Alte Protokolldaten löschen")
            Me.AutoOffer = True
            Me.InteractiveWarning = "Möchten Sie die Änderungsprotokolleinträge wirklich löschen?"
            ' Allows up to four hours, for large log tables.
            Me.CommandTimeoutSeconds = 14400

            Me.Description = String.Format("Dieser Befehl löscht alte Aufzeichnungen in der Datei {0} vor einem anzugebenden Datum.", rowChangeLogTable.FriendlyName)
            ' The note about kept days is added only when a minimum number of days is set.
            If rowChangeLogTable.MinimumDaysToKeepOnLogDeletion > 0 Then
                Me.Description = Me.Description + String.Format(" Einträge der letzten {0:N0} Tage werden unabhängig vom eingegebenen Datum nicht gelöscht.", rowChangeLogTable.MinimumDaysToKeepOnLogDeletion)
            End If

            Dim fkParameter As ProcedureParameter
            If rowChangeLogTable.ParentField Is Nothing Then
                fkParameter = Nothing
            Else
                ' Holds on to the parameter so its name can be used in the WHERE clause later.
                fkParameter = Me.Parameters.Add(rowChangeLogTable.ParentField.MasterTable, False, ParameterDirection.Input)
            End If
            Me.Parameters.Add(New DateTimeField("DeleteBefore", False) With {.FriendlyName = "Änderungsprotokoll löschen vor"}, ParameterDirection.Input)
            Me.Parameters.Add(New IntegerField("DeletedEntries", True, 0, Integer.MaxValue) With {.FriendlyName = "Gelöschte Einträge"}, ParameterDirection.Output)

            Dim statement As New StringBuilder()
            ' Both bounds must hold. Example: with 30 days to keep and a @DeleteBefore in the
            ' future, only entries older than 30 days go. With 0 days, the second bound is simply
            ' the current time. The invariant culture keeps the day count free of group
            ' separators.
            statement.AppendFormat("DELETE FROM {0} WHERE {1} < @DeleteBefore AND {1} < DATEADD(DAY, -{2}, GETDATE())", SqlScriptCreator.GetNativeTableName(rowChangeLogTable), rowChangeLogTable.ChangeTimeField.Name, rowChangeLogTable.MinimumDaysToKeepOnLogDeletion.ToString(CultureInfo.InvariantCulture))
            If rowChangeLogTable.ParentField Is Nothing = False Then
                statement.Append(String.Format(" AND {0} = @{1}", rowChangeLogTable.ParentField.Name, fkParameter.Name))
            End If
            statement.AppendLine(";")
            statement.AppendLine("SET @DeletedEntries = @@ROWCOUNT;")

            Me.Text = statement.ToString()
        End Sub

#End Region

    End Class
End Namespace
