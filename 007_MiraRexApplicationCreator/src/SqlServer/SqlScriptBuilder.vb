' Generates SQL Server script text for an application description: table and visibility-view DDL,
' role creation, stored procedures, functions, and GRANT statements. Every public Append* method
' writes into one shared StringBuilder, and ToString returns everything accumulated so far. All
' output goes through Append, Line and the Indent helpers, which share the indent level, the
' line-start flag, pending padding and the compact-mode blank flag. The IF/ELSE/BEGIN/END helpers
' raise and lower the indent level in matching pairs. In compact mode, line breaks and alignment
' padding are reduced to single blanks.
Imports System.Text
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Globalization
Imports System.Diagnostics.CodeAnalysis

Namespace SqlServer
    Public Class SqlScriptBuilder
        ''' <summary>
        ''' Width of the keyword column. Keywords are padded to 9 characters so the text after them
        ''' lines up, and each indent level adds 9 spaces at the start of a line.
        ''' </summary>
        Private Const IndentWidth As Integer = 9

        ''' <summary>
        ''' Padding that IndentDelayed leaves pending. The next Append writes it before its text,
        ''' and CancelDelayedIndent drops it so that no trailing blanks are left when nothing
        ''' follows.
        ''' </summary>
        Private delayedIndent As Integer = 0
        Private sb As New StringBuilder()
        Private myCompactMode As Boolean
        ''' <summary>
        ''' In compact mode this stops consecutive whitespace requests from producing more than one
        ''' blank. Every real Append clears it again.
        ''' </summary>
        Private blankWritten As Boolean = False
        Private myIndentLevel As Integer
        ''' <summary>
        ''' True right after a line break, so the next Append first writes the indentation for the
        ''' current level.
        ''' </summary>
        Private atLineStart As Boolean = True

        ''' <summary>
        ''' Writes a single blank unless the previous output was already a compact blank. This keeps
        ''' compact output to one separator between tokens.
        ''' </summary>
        Private Sub CompactBlank()
            If Not blankWritten Then
                sb.Append(" "c)
                blankWritten = True
            End If
        End Sub

        Private Sub ResetCompactBlank()
            blankWritten = False
        End Sub

        ''' <summary>
        ''' Nesting depth used for line-start indentation. A negative value is rejected, so an
        ''' unbalanced DecreaseIndent at level 0 raises ArgumentOutOfRangeException.
        ''' </summary>
        Public Property IndentLevel() As Integer
            Get
                Return myIndentLevel
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException("IndentLevel")
                End If
                myIndentLevel = value
            End Set
        End Property

        Public Sub IncreaseIndent()
            IndentLevel += 1
        End Sub

        Public Sub DecreaseIndent()
            IndentLevel -= 1
        End Sub

        ''' <summary>
        ''' Central write routine. It writes the line-start indentation first, then any pending
        ''' delayed padding, then the text. Example: at level 2 after a line break, Append("X")
        ''' writes 18 spaces and then X.
        ''' </summary>
        Public Sub Append(ByVal text As String)
            If atLineStart And myIndentLevel > 0 Then
                sb.Append(New String(" "c, IndentWidth * myIndentLevel))
            End If
            ' Cleared before the delayed padding and the text so that only the first Append on a
            ' line gets the indentation.
            atLineStart = False
            If delayedIndent > 0 Then
                ' In compact mode the pending width is ignored and at most one blank separates the
                ' tokens.
                If myCompactMode Then
                    CompactBlank()
                Else
                    sb.Append(New String(" "c, delayedIndent))
                End If
                delayedIndent = 0
            End If
            sb.Append(text)
            ' Any real text ends the run of blanks, so a later compact blank is allowed again.
            ResetCompactBlank()
        End Sub

        ''' <summary>
        ''' Ends the current line. The flag is cleared before the CRLF is appended so the line break
        ''' itself gets no indentation spaces, which would otherwise leave trailing blanks on blank
        ''' lines.
        ''' </summary>
        Public Sub Line()
            atLineStart = False
            If myCompactMode Then
                CompactBlank()
            Else
                ' The CRLF goes through Append, so any delayed padding still pending is written
                ' before the break. Callers cancel it first when it is not wanted.
                Append(vbCrLf)
            End If
            ' The next Append on the new line adds the indentation for the current level.
            atLineStart = True
        End Sub

        Public Sub Line(ByVal text As String)
            Append(text)
            Line()
        End Sub

        ''' <summary>
        ''' Writes text and pads it with blanks to the given width. Example: "SELECT" with width 9
        ''' gets 3 blanks. The text must not be longer than the width, because a negative count
        ''' makes the String constructor throw.
        ''' </summary>
        Public Sub Indent(ByVal text As String, ByVal width As Integer)
            Append(text)
            If myCompactMode Then
                CompactBlank()
            Else
                Append(New String(" "c, width - text.Length))
            End If
        End Sub

        Public Sub Indent(ByVal text As String)
            Indent(text, IndentWidth)
        End Sub

        ''' <summary>
        ''' Writes count blanks, or a single compact blank in compact mode.
        ''' </summary>
        Public Sub Blanks(ByVal count As Integer)
            If myCompactMode Then
                CompactBlank()
            Else
                Append(New String(" "c, count))
            End If
        End Sub

        ''' <summary>
        ''' One keyword-column width of blanks. It aligns a continuation line with the text that
        ''' follows the keywords above it.
        ''' </summary>
        Public Sub Indent()
            Blanks(IndentWidth)
        End Sub

        Public Sub Indent(ByVal steps As Integer)
            For i As Integer = 1 To steps
                Indent()
            Next
        End Sub

        ''' <summary>
        ''' Writes text and defers its padding until something else is appended. Example: a type
        ''' name "INTEGER" with width 17 leaves 10 blanks pending, which appear only if OUTPUT
        ''' follows.
        ''' </summary>
        Public Sub IndentDelayed(ByVal text As String, ByVal width As Integer)
            Append(text)
            delayedIndent = width - text.Length
        End Sub

        ''' <summary>
        ''' Drops pending padding so that a value which ends a line leaves no trailing blanks.
        ''' </summary>
        Public Sub CancelDelayedIndent()
            delayedIndent = 0
        End Sub

        Public Sub IndentSelect()
            Indent("SELECT")
        End Sub

        Public Sub IndentUpdate()
            Indent("UPDATE")
        End Sub

        Public Sub IndentSet()
            Indent("SET")
        End Sub

        Public Sub IntentDelete()
            Indent("DELETE")
        End Sub

        Public Sub IndentInsert()
            Indent("INSERT")
        End Sub

        Public Sub IndentFrom()
            Indent("FROM")
        End Sub

        Public Sub IndentDelete()
            Indent("DELETE")
        End Sub

        Public Sub IndentWhere()
            Indent("WHERE")
        End Sub

        ''' <summary>
        ''' Writes IF in the keyword column and opens one indent level. The level is closed by
        ''' LineEnd after BEGIN ... END, or by an explicit DecreaseIndent when the IF governs a
        ''' single statement.
        ''' </summary>
        Public Sub IndentIf()
            Indent("IF")
            IncreaseIndent()
        End Sub

        Public Sub IndentOrderBy()
            Indent("ORDER BY")
        End Sub

        ''' <summary>
        ''' Continues a condition on a new line, aligned under the text after the keyword column,
        ''' and starts it with AND. LineOr below does the same with OR.
        ''' </summary>
        Public Sub LineAnd()
            Line()
            Indent()
            Append("AND ")
        End Sub

        Public Sub LineOr()
            Line()
            Indent()
            Append("OR ")
        End Sub

        Public Sub LineComma()
            Line(",")
        End Sub

        Public Sub LineBegin()
            Line("BEGIN")
        End Sub

        Public Sub LineReturn()
            Line("RETURN")
        End Sub

        ''' <summary>
        ''' Writes END at the current level and then closes the level opened by IndentIf or
        ''' LineElse.
        ''' </summary>
        Public Sub LineEnd()
            Line("END")
            DecreaseIndent()
        End Sub

        ''' <summary>
        ''' Writes ELSE and opens one level for the branch, which is later closed by LineEnd or
        ''' DecreaseIndent.
        ''' </summary>
        Public Sub LineElse()
            Line("ELSE")
            IncreaseIndent()
        End Sub

        ''' <summary>
        ''' A blank line precedes BEGIN TRANSACTION and COMMIT TRANSACTION. ROLLBACK gets none,
        ''' since it is written inside error branches.
        ''' </summary>
        Public Sub NewTransaction()
            Line()
            Line("BEGIN TRANSACTION;")
        End Sub

        Public Sub CommitTransaction()
            Line()
            Line("COMMIT TRANSACTION;")
        End Sub

        Public Sub RollbackTransaction()
            Line("ROLLBACK TRANSACTION;")
        End Sub

        Public Sub Go()
            Line("GO")
        End Sub

        ''' <summary>
        ''' Builds a Unicode SQL literal and doubles each apostrophe. Example: O'Neil becomes
        ''' N'O''Neil'.
        ''' </summary>
        Private Function SqlString(ByVal s As String) As String
            Return "N'" & s.Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' Writes the ORDER BY list from the table's default index. The first flag is passed ByRef
        ''' through the recursion, so the ORDER BY keyword is written once and later fields are
        ''' comma-separated.
        ''' </summary>
        Private Sub AppendOrderByFields(ByVal viewTable As ViewTable, ByRef first As Boolean)
            For Each indexField As IndexField In viewTable.Table.DefaultIndex.Fields
                Dim doAppend As Boolean
                Dim field As ReferenceField = TryCast(indexField.Field, ReferenceField)
                If field IsNot Nothing Then
                    ' If another view table in the same part is joined through this reference
                    ' field, the rows are ordered by that table's own default index instead of by
                    ' the raw key value.
                    Dim alternativeViewTable As ViewTable = viewTable.Parent.ViewTables.FindByReference(field, viewTable)
                    If alternativeViewTable Is Nothing Then
                        doAppend = True
                    Else
                        AppendOrderByFields(alternativeViewTable, first)
                        doAppend = False
                    End If
                Else
                    doAppend = True
                End If
                If doAppend Then
                    If first Then
                        IndentOrderBy()
                        first = False
                    Else
                        Append(", ")
                    End If
                    ' An unaliased table is qualified with its table name only when the part joins
                    ' more than one table. An aliased table is always qualified with its alias.
                    If viewTable.AliasName = viewTable.Table.Name Then
                        Append(SqlScriptCreator.GetFieldName(indexField.Field, viewTable.Parent.ViewTables.Count > 1, viewTable.UseNativeTable))
                    Else
                        Append(SqlScriptCreator.GetFieldName(indexField.Field, viewTable.AliasName))
                    End If
                    If indexField.Ordering = IndexField.IndexFieldOrdering.Descending Then
                        Append(" DESC")
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds permissionText to a comma-separated list when the set grants that operation.
        ''' Example: SELECT and UPDATE granted gives "SELECT, UPDATE".
        ''' </summary>
        Private Sub AppendPermission(ByRef first As Boolean, ByVal permissionSet As PermissionSet, ByVal operation As Operations, ByVal permissionText As String)
            If permissionSet(operation) Then
                If first Then
                    first = False
                Else
                    Append(", ")
                End If
                Append(permissionText)
            End If
        End Sub

        ''' <summary>
        ''' Writes one select-list column. Columns after the first start on a new line after a
        ''' comma, aligned with the first column after SELECT.
        ''' </summary>
        Private Sub AppendSelectField(ByVal vt As ViewTable, ByVal vf As ViewField, ByVal fullyQualified As Boolean, ByRef first As Boolean)
            If first Then
                first = False
            Else
                LineComma()
                Indent()
            End If
            ' The alias check uses the field's own view table (vf.Parent). The native-table choice
            ' still comes from the vt argument.
            If vf.Parent.AliasName = vf.Parent.Table.Name Then
                Append(SqlScriptCreator.GetFieldName(vf.Field, fullyQualified, vt.UseNativeTable))
            Else
                Append(SqlScriptCreator.GetFieldName(vf.Field, vf.Parent.AliasName))
            End If
            ' An AS alias is added only when the view field's name differs from the column name.
            If vf.Name <> vf.Field.Name Then
                Append(" AS ")
                Append(vf.Name)
            End If
        End Sub

        Public Sub AppendDatabaseScript(ByVal description As ApplicationDescription)
            ' CR and LF are replaced with blanks so that a multi-line name stays inside a single
            ' SQL line comment instead of spilling into code.
            Line("-- " & description.Name.Replace(vbCr, " ").Replace(vbLf, " ").Trim())
            ' Now.ToString uses the current culture, so the timestamp format follows the machine
            ' that generates the script.
            Line("-- Automatisch erstellt " & Now.ToString())
        End Sub

        Public Sub AppendImportScript(ByVal view As View, ByVal parameters As StoredProcedureParameterCollection)
            Dim insertedWithNewId As Boolean

            Line()

            Indent("DECLARE")
            ' Declares the two local variables as a DECLARE list, with the second name aligned
            ' under the first.
            Line("@RowCount INTEGER,")
            Indent()
            Line("@ImportScriptStatus INTEGER;")
            Line()
            Line("SET @ImportScriptStatus = 0;")

            NewTransaction()
            Line()

            IndentIf()
            Line("@ID IS NULL")
            LineBegin()
            ' The arguments select import-index matching, the @RowCount variable, and also
            ' accepting import permission for roles. insertedWithNewId reports whether the update
            ' script already captured @@ROWCOUNT into @RowCount.
            AppendUpdateFirstTableScript(view, parameters, True, True, True, False, insertedWithNewId)
            Line()
            ' @@ROWCOUNT must be read right after the UPDATE, so it is only captured here when the
            ' update script has not already done so.
            If Not insertedWithNewId Then
                Line("SET @RowCount = @@ROWCOUNT;")
                Line()
            End If
            IndentIf()
            Line("@RowCount = 1")
            ' When exactly one row matched by import index, the primary key and server-determined
            ' values of that row are read back into the parameters.
            AppendUpdateServerDeterminedFieldsScript(parameters, False, True)
            DecreaseIndent()
            LineElse()
            ' When no single row matched, a new GUID is assigned to @ID so the insert below has a
            ' key.
            Line("SET @ID = NEWID();")
            DecreaseIndent()
            LineEnd()
            LineElse()
            LineBegin()
            ' When @ID is given, the row is matched by primary key and the timestamp condition is
            ' left out.
            AppendUpdateFirstTableScript(view, parameters, False, True, True, True, insertedWithNewId)
            Line()
            If Not insertedWithNewId Then
                Line("SET @RowCount = @@ROWCOUNT;")
                Line()
            End If
            IndentIf()
            Line("@RowCount = 1")
            AppendUpdateServerDeterminedFieldsScript(parameters, False, False)
            DecreaseIndent()
            LineEnd()
            Line()
            ' Zero rows from either branch means the record does not exist yet. The insert writes
            ' status 0 after inserting and rolls back where its permission check fails.
            IndentIf()
            Line("@RowCount = 0")
            LineBegin()
            Line()
            AppendInsertIntoFirstTableScript(view, parameters, False, "SET @ImportScriptStatus = 0;", "ROLLBACK TRANSACTION;")
            LineEnd()

            ' The transaction is committed only while the status is still 0; any other value rolls
            ' it back.
            IndentIf()
            Line("@ImportScriptStatus = 0")
            CommitTransaction()
            DecreaseIndent()
            LineElse()
            RollbackTransaction()
            DecreaseIndent()
        End Sub

        ''' <summary>
        ''' Writes INSERT INTO with a column list and a VALUES list. Both loops apply the same
        ''' filter in the same parameter order, so each column lines up with its parameter.
        ''' Server-determined fields are left out, except the identity field when
        ''' includeIdentityField is set.
        ''' </summary>
        Private Sub WriteInsertScript(ByVal table As Table, ByVal parameters As StoredProcedureParameterCollection, ByVal includeIdentityField As Boolean)
            Line("INSERT INTO " & SqlScriptCreator.GetNativeTableName(table))
            Indent()
            Line("(")
            Indent()
            Dim first As Boolean = True
            For Each para As StoredProcedureParameter In parameters
                If Not para.Field.IsServerDetermined OrElse (includeIdentityField AndAlso TypeOf para.Field Is IdentityField) Then
                    If first Then
                        first = False
                    Else
                        LineComma()
                        Indent()
                    End If
                    Append(SqlScriptCreator.GetFieldName(para.Field, False, False))
                End If
            Next
            Line()
            Indent()
            Line(")")

            Line("VALUES")
            Indent()
            Line("(")
            Indent()
            ' first is reset so the VALUES list starts without a leading comma.
            first = True
            For Each para As StoredProcedureParameter In parameters
                If Not para.Field.IsServerDetermined OrElse (includeIdentityField AndAlso TypeOf para.Field Is IdentityField) Then
                    If first Then
                        first = False
                    Else
                        LineComma()
                        Indent()
                    End If
                    Append(para.Name)
                End If
            Next
            Line()
            Indent()
            Line(");")
        End Sub

        ''' <summary>
        ''' Inserts a row into the first table of the first view part. The insert is wrapped in IF
        ''' ... BEGIN ... END when the new values must pass a visibility check or role-based insert
        ''' restrictions; otherwise it is unconditional. Server-determined values are read back
        ''' after the insert, followed by commitStatement. A failed check runs rollbackStatement,
        ''' raises a severity-16 error and returns.
        ''' </summary>
        Public Sub AppendInsertIntoFirstTableScript(ByVal view As View, ByVal parameters As StoredProcedureParameterCollection, ByVal setIdentityFields As Boolean, ByVal commitStatement As String, ByVal rollbackStatement As String)
            Dim equalNames As Boolean
            Dim restrictAlso As Boolean
            Dim permitted As Boolean
            ' Only the first table of the first view part is written to; joined tables are never
            ' inserted.
            Dim viewTable As ViewTable = view.ViewParts(0).ViewTables(0)
            ' Writes an IF condition that checks the inserted values against the visibility rules
            ' and the referenced master rows, using the insert parameters as the field source. It
            ' returns True only if something was written.
            equalNames = AppendVisibilityRestriction(viewTable.Table, "IF", New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.InsertParameter, viewTable.Table, ISqlServerCondition.FieldSource.InsertParameter), True)
            ' When roles have row restrictions for inserts, one parenthesised OR-list is added
            ' with one term per role that may insert: the role membership test, plus that role's
            ' extra insert condition when it has one.
            restrictAlso = view.Permissions.HasRowRestrictions(Operations.InsertIntoFirstTable)
            If restrictAlso Then
                permitted = True
                For Each rolePermission As RolePermission In view.Permissions
                    If rolePermission.PermissionSet(Operations.InsertIntoFirstTable) Then
                        If permitted Then
                            ' If the visibility check already opened the IF, the role list joins
                            ' it with AND; otherwise the IF keyword is written here.
                            If equalNames Then
                                LineAnd()
                            Else
                                IndentIf()
                                ' IndentIf raises the level, but the visibility path does not,
                                ' because it writes its keyword through Indent. The level is
                                ' undone here so that the single IncreaseIndent below serves both
                                ' paths and balances the final LineEnd.
                                DecreaseIndent()
                            End If
                            Append("(")
                            permitted = False
                        Else
                            LineOr()
                        End If
                        Append(SqlScriptCreator.GetCurrentUserIsInRoleExpression(rolePermission.Role))
                        If rolePermission.AdditionalInsertRestriction IsNot Nothing Then
                            Append(String.Format(" AND ({0})", rolePermission.AdditionalInsertRestriction.GetSqlServerCondition(New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.InsertParameter, viewTable.Table, ISqlServerCondition.FieldSource.InsertParameter))))
                        End If
                    End If
                Next
                Line(")")
            ElseIf equalNames Then
                Line()
            End If
            ' One level opened for the BEGIN block, which the LineEnd after the commit statement
            ' closes.
            If equalNames Or restrictAlso Then
                IncreaseIndent()
                LineBegin()
                Line()
            End If
            Dim idField As StoredProcedureParameter = Nothing
            ' When the identity value may be supplied, the first parameter whose field is an
            ' IdentityField is used; the loop stops at the first match.
            If setIdentityFields Then
                For Each para As StoredProcedureParameter In parameters
                    If TypeOf para.Field Is IdentityField Then
                        idField = para
                        Exit For
                    End If
                Next
            End If
            Line()
            If idField Is Nothing Then
                WriteInsertScript(viewTable.Table, parameters, False)
            Else
                ' A NULL identity parameter means the server generates the value, and
                ' SCOPE_IDENTITY returns it into the parameter. Otherwise the given value is
                ' inserted explicitly with IDENTITY_INSERT switched on around the INSERT.
                IndentIf()
                Append(idField.Name)
                Line(" IS NULL")
                LineBegin()
                Line()
                WriteInsertScript(viewTable.Table, parameters, False)
                Line()
                Line(String.Format("SET {0} = SCOPE_IDENTITY();", idField.Name))
                Line()
                LineEnd()
                LineElse()
                LineBegin()
                Line()
                Append("SET IDENTITY_INSERT ")
                Append(SqlScriptCreator.GetNativeTableName(viewTable.Table))
                Line(" ON;")
                Line()
                WriteInsertScript(viewTable.Table, parameters, True)
                Line()
                Append("SET IDENTITY_INSERT ")
                Append(SqlScriptCreator.GetNativeTableName(viewTable.Table))
                Line(" OFF;")
                Line()
                LineEnd()
            End If
            ' When identity was handled above, it is excluded from the read-back; otherwise the
            ' identity is read back together with the other server-determined fields.
            AppendUpdateServerDeterminedFieldsScript(parameters, Not setIdentityFields, False)
            Line()
            Line(commitStatement)
            ' Closes the permitted branch and writes the ELSE branch. rollbackStatement is
            ' optional there, and the RAISERROR uses severity 16.
            If equalNames Or restrictAlso Then
                Line()
                LineEnd()
                LineElse()
                LineBegin()
                If Not String.IsNullOrEmpty(rollbackStatement) Then
                    Line(rollbackStatement)
                End If
                Line("RAISERROR('Sie haben nicht die notwendigen Berechtigungen, um einen Datensatz mit diesen Werten zu speichern.', 16, 1);")
                LineReturn()
                LineEnd()
            End If
        End Sub

        ''' <summary>
        ''' Adds ORDER BY unless the part is a single table filtered first by its primary key, where
        ''' at most one row can match. The condition is true for several tables, for no filter
        ''' fields, or when the first filter field is not the primary key.
        ''' </summary>
        Public Sub AppendOrderByScript(ByVal viewPart As ViewPart)
            If viewPart.ViewTables.Count > 1 OrElse viewPart.ViewTables(0).FilterFields.Count = 0 OrElse viewPart.ViewTables(0).FilterFields(0).Field IsNot viewPart.ViewTables(0).Table.PrimaryKeyField Then
                Dim first As Boolean = True
                AppendOrderByFields(viewPart.ViewTables(0), first)
                Line()
            End If
        End Sub

        ''' <summary>
        ''' Creates the database role only when no SQL role with that name exists. The name is
        ''' written as an escaped Unicode literal.
        ''' </summary>
        <SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
        Public Sub AppendRoleScript(ByVal role As Role)
            Line()
            Line(String.Format("IF NOT EXISTS(SELECT * FROM dbo.SysUsers WHERE Name = {0} AND issqlrole = 1) EXEC sp_addrole {0}, 'dbo';", SqlString(role.Name)))
        End Sub

        ''' <summary>
        ''' Writes SELECT and FROM for one view part. Columns are qualified only when the part joins
        ''' several tables. The first table is the visibility view of its table, and each later
        ''' table is joined by its join type with an ON clause built from its reference.
        ''' </summary>
        Public Sub AppendSelectFromScript(ByVal viewPart As ViewPart, ByVal seeFilterFieldsAsDisplayFields As Boolean)
            Dim fullyQualifieField As Boolean = viewPart.ViewTables.Count > 1
            Dim first As Boolean
            Line()
            IndentSelect()

            first = True
            For Each viewTable As ViewTable In viewPart.ViewTables
                For Each viewField As ViewField In viewTable.DisplayFields
                    AppendSelectField(viewTable, viewField, fullyQualifieField, first)
                Next
            Next
            ' In find-only mode the filter fields are selected too, unless the view table already
            ' contains that field.
            If seeFilterFieldsAsDisplayFields Then
                For Each viewTable As ViewTable In viewPart.ViewTables
                    For Each filterField As ViewField In viewTable.FilterFields
                        If Not viewTable.Contains(filterField.Field, False, True) Then
                            AppendSelectField(viewTable, filterField, fullyQualifieField, first)
                        End If
                    Next
                Next
            End If
            Line()
            IndentFrom()

            first = True
            For Each viewTable As ViewTable In viewPart.ViewTables
                If first Then
                    ' The first table is always read through its visibility view and written
                    ' without an alias.
                    Append(SqlScriptCreator.GetVisibilityViewName(viewTable.Table))
                    first = False
                Else
                    Line()
                    Indent()
                    ' A join type outside these four adds no keyword, which leaves a plain JOIN.
                    Select Case viewTable.JoinType
                        Case JoinType.CrossJoin
                            Append("CROSS")
                        Case JoinType.InnerJoin
                            Append("INNER")
                        Case JoinType.LeftJoin
                            Append("LEFT")
                        Case JoinType.RightJoin
                            Append("RIGHT")
                    End Select
                    Append(" JOIN ")
                    If viewTable.UseNativeTable Then
                        Append(SqlScriptCreator.GetNativeTableName(viewTable.Table))
                    Else
                        Append(SqlScriptCreator.GetVisibilityViewName(viewTable.Table))
                    End If
                    ' An alias is written only when it differs from the table name.
                    If viewTable.AliasName <> viewTable.Table.Name Then
                        Append(" AS " & viewTable.AliasName)
                    End If
                    ' A cross join takes no ON clause.
                    If viewTable.JoinType <> JoinType.CrossJoin Then
                        ' ON clause when the referenced view table is aliased: this table's
                        ' primary key, qualified by this alias, equals the reference field,
                        ' qualified by the referenced alias.
                        If viewTable.ReferencedViewTable IsNot Nothing AndAlso viewTable.ReferencedViewTable.AliasName <> viewTable.ReferencedViewTable.Table.Name Then
                            Append(String.Format(CultureInfo.InvariantCulture, " ON {0} = {1}", SqlScriptCreator.GetFieldName(viewTable.Reference.MasterTable.PrimaryKeyField, viewTable.AliasName), SqlScriptCreator.GetFieldName(viewTable.Reference, viewTable.ReferencedViewTable.AliasName)))
                        ElseIf viewTable.AliasName = viewTable.Table.Name Then
                            Append(String.Format(CultureInfo.InvariantCulture, " ON {0} = {1}", SqlScriptCreator.GetFieldName(viewTable.Reference, True, viewTable.ReferencedViewTable.UseNativeTable), SqlScriptCreator.GetFieldName(viewTable.Reference.MasterTable.PrimaryKeyField, True, viewTable.UseNativeTable)))
                        Else
                            Append(String.Format(CultureInfo.InvariantCulture, " ON {0} = {1}", SqlScriptCreator.GetFieldName(viewTable.Reference.MasterTable.PrimaryKeyField, viewTable.AliasName), SqlScriptCreator.GetFieldName(viewTable.Reference, True, viewTable.ReferencedViewTable.UseNativeTable)))
                        End If
                    End If
                End If
            Next
            Line()
        End Sub

        ''' <summary>
        ''' Writes one SELECT statement per view part, so the procedure returns one result set per
        ''' part. FindOnly decides whether filter fields are also selected.
        ''' </summary>
        Public Sub AppendSelectScript(ByVal view As View, ByVal parameters As StoredProcedureParameterCollection)
            For Each viewPart As ViewPart In view.ViewParts
                AppendSelectFromScript(viewPart, view.FindOnly)
                AppendWhereScript(viewPart, parameters, True)
                AppendOrderByScript(viewPart)
            Next
        End Sub

        ''' <summary>
        ''' Writes RETURNS TABLE for inline table functions; otherwise it writes the type of the
        ''' first parameter whose direction is ReturnValue. Without such a parameter nothing is
        ''' written.
        ''' </summary>
        Public Sub AppendReturnType(ByVal proc As Procedure)
            If proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                Append("RETURNS TABLE")
            Else
                For Each para As ProcedureParameter In proc.Parameters
                    If para.Direction = System.Data.ParameterDirection.ReturnValue Then
                        Append("RETURNS ")
                        Append(para.Template.SqlServerTypeName)
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes the drop-and-create preamble and the signature for a procedure-like object. A
        ''' SelectView is created as a plain view. Functions and procedures are dropped if they
        ''' exist, followed by GO, because CREATE FUNCTION and CREATE PROCEDURE must start their own
        ''' batch.
        ''' </summary>
        Public Sub AppendStoredProcedureHeader(ByVal proc As Procedure)
            If proc.Usage = ProcedureUsage.SelectView Then
                AppendViewHeader(SqlScriptCreator.GetStoredProcedureName(proc))
            Else
                ' FN, IF and TF are the SQL Server object types for scalar, inline table-valued
                ' and multi-statement table-valued functions. Any of them with this name is
                ' dropped.
                If proc.Usage = ProcedureUsage.ServerFunction Or proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                    Line(String.Format("IF EXISTS(SELECT * FROM dbo.SysObjects WHERE ID = OBJECT_ID(N'{0}') AND XTYPE IN (N'FN', N'IF', N'TF')) DROP FUNCTION {0};", SqlScriptCreator.GetStoredProcedureName(proc)))
                    Go()
                    Append("CREATE FUNCTION " & SqlScriptCreator.GetStoredProcedureName(proc))
                Else
                    Line(String.Format("IF EXISTS(SELECT * FROM dbo.SysObjects WHERE ID = OBJECT_ID(N'{0}') AND OBJECTPROPERTY(ID, N'IsProcedure') = 1) DROP PROCEDURE {0};", SqlScriptCreator.GetStoredProcedureName(proc)))
                    Go()
                    Append("CREATE PROCEDURE " & SqlScriptCreator.GetStoredProcedureName(proc))
                End If
                ' A function without parameters still needs "()" before RETURNS; a procedure
                ' without parameters takes no parentheses.
                If proc.Parameters.Count = 0 Then
                    If proc.Usage = ProcedureUsage.ServerFunction Or proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                        Append("() ")
                    End If
                    AppendReturnType(proc)
                    Line(" AS")
                Else
                    Line()
                    Indent()
                    Line("(")
                    Indent()
                    Dim first As Boolean = True
                    For Each para As ProcedureParameter In proc.Parameters
                        ' Return-value parameters are left out of the list, because they appear
                        ' only in RETURNS.
                        If para.Direction <> System.Data.ParameterDirection.ReturnValue Then
                            If first Then
                                first = False
                            Else
                                LineComma()
                                Indent()
                            End If
                            ' Names are padded to the longest name plus 2, for the "@" and one
                            ' blank. Example: with a longest name of 8, "@Id" is padded to 10
                            ' columns.
                            Indent("@" & para.Name, proc.Parameters.MaxNameLength + 2)
                            ' The type is padded to the width of UNIQUEIDENTIFIER plus one, 17
                            ' columns, so every OUTPUT keyword starts in the same column; for
                            ' input parameters the padding is dropped.
                            IndentDelayed(para.Template.SqlServerTypeName, "UNIQUEIDENTIFIER".Length + 1)
                            If para.Direction = System.Data.ParameterDirection.InputOutput Or para.Direction = System.Data.ParameterDirection.Output Then
                                Append("OUTPUT")
                            Else
                                CancelDelayedIndent()
                            End If
                        End If
                    Next
                    Line()
                    Indent()
                    Line(")")
                    If proc.Usage = ProcedureUsage.ServerFunction Or proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                        AppendReturnType(proc)
                        Line()
                    End If
                    Line("AS")
                End If
                Line()
                ' Opens the body: BEGIN for scalar functions, "RETURN (" for inline table
                ' functions, and SET NOCOUNT ON for procedures.
                If proc.Usage = ProcedureUsage.ServerFunction Then
                    LineBegin()
                ElseIf proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                    Line("RETURN")
                    Line("(")
                Else
                    Line("SET NOCOUNT ON;")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Header for generated view procedures. The parameter names are written as given, so the
        ''' padding is the longest name plus 1. OUTPUT is added only for SimpleOutput parameters.
        ''' </summary>
        Public Sub AppendStoredProcedureHeader(ByVal procedureName As String, ByVal parameters As StoredProcedureParameterCollection)
            Line(String.Format("IF EXISTS(SELECT * FROM dbo.SysObjects WHERE ID = OBJECT_ID(N'{0}') AND OBJECTPROPERTY(ID, N'IsProcedure') = 1) DROP PROCEDURE {0};", procedureName))
            Go()
            Append("CREATE PROCEDURE " & procedureName)
            If parameters.Count = 0 Then
                Line(" AS")
            Else
                Line()
                Indent()
                Line("(")
                Indent()
                Dim first As Boolean = True
                For Each para As StoredProcedureParameter In parameters
                    If first Then
                        first = False
                    Else
                        LineComma()
                        Indent()
                    End If
                    Indent(para.Name, parameters.MaxNameLength + 1)
                    IndentDelayed(para.Field.SqlServerTypeName, "UNIQUEIDENTIFIER".Length + 1)
                    If para.Style = FieldParameterNameStyle.SimpleOutput Then
                        Append("OUTPUT")
                    Else
                        CancelDelayedIndent()
                    End If
                Next
                Line()
                Indent()
                Line(")")
                Line("AS")
            End If
            Line()
            Line("SET NOCOUNT ON;")
        End Sub

        ''' <summary>
        ''' Writes a complete hand-written procedure or function: header, the stored text unchanged,
        ''' the closing syntax for its kind, GO, then the grants and GO.
        ''' </summary>
        Public Sub AppendStoredProcedureScript(ByVal proc As Procedure)
            Dim first As Boolean

            AppendStoredProcedureHeader(proc)
            ' For inline table functions the body text follows directly after "RETURN (".
            If proc.Usage <> ProcedureUsage.ServerInlineTableFunction Then
                Line()
            End If
            Line(proc.Text)
            If proc.Usage = ProcedureUsage.ServerFunction Then
                Line()
                Line("END;")
            ElseIf proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                Line(");")
            End If
            Go()
            Line()

            ' A procedure created as a view gets per-role table permissions as a comma-separated
            ' list. Other kinds are granted EXECUTE, or SELECT for inline table functions because
            ' they are queried like tables, to each role granted SelectFromAllTables.
            If proc.Usage = ProcedureUsage.SelectView Then
                For Each rolePermission As RolePermission In proc.Permissions
                    ' Operations is a flag set. A role holding no operation would give an empty
                    ' permission list, so it is skipped.
                    If (rolePermission.PermissionSet.Operations And Not Operations.None) <> 0 Then
                        Append("GRANT ")
                        first = True
                        AppendPermission(first, rolePermission.PermissionSet, Operations.SelectFromAllTables, "SELECT")
                        AppendPermission(first, rolePermission.PermissionSet, Operations.InsertIntoFirstTable, "INSERT")
                        AppendPermission(first, rolePermission.PermissionSet, Operations.UpdateFirstTable, "UPDATE")
                        AppendPermission(first, rolePermission.PermissionSet, Operations.DeleteFromFirstTable, "DELETE")
                        Line(" ON " & SqlScriptCreator.GetStoredProcedureName(proc) & " TO " & rolePermission.Role.Name & ";")
                    End If
                Next
            Else
                Dim grantMethod As String
                If proc.Usage = ProcedureUsage.ServerInlineTableFunction Then
                    grantMethod = "SELECT"
                Else
                    grantMethod = "EXECUTE"
                End If
                For Each role As Role In proc.Permissions.GrantedRoles(Operations.SelectFromAllTables)
                    Line(String.Format("GRANT {0} ON {1} TO {2};", grantMethod, SqlScriptCreator.GetStoredProcedureName(proc), role.Name))
                Next
            End If
            Go()
        End Sub

        ''' <summary>
        ''' Generates the stored procedure for one view and one operation. The parameters come from
        ''' SqlScriptCreator for that operation. The body is chosen by style, the batch is closed
        ''' with GO, and EXECUTE is granted to every role the view grants that operation.
        ''' </summary>
        Public Sub AppendStoredProcedureScript(ByVal view As View, ByVal style As Operations)
            Dim parameters As StoredProcedureParameterCollection = SqlScriptCreator.GetStoredProcedureParameters(view, style)
            AppendStoredProcedureHeader(SqlScriptCreator.GetStoredProcedureName(view, style), parameters)

            Dim insertedWithNewId As Boolean

            Select Case style
                Case Operations.SelectFromAllTables
                    AppendSelectScript(view, parameters)
                Case Operations.InsertIntoFirstTable
                    NewTransaction()
                    AppendInsertIntoFirstTableScript(view, parameters, True, "COMMIT TRANSACTION;", "ROLLBACK TRANSACTION;")
                Case Operations.UpdateFirstTable
                    ' Update: the UPDATE with its failure diagnostics, then the read-back of
                    ' server-determined fields, both inside one transaction that is committed at
                    ' the end.
                    NewTransaction()
                    AppendUpdateFirstTableScript(view, parameters, False, False, False, False, insertedWithNewId)
                    AppendUpdateServerDeterminedFieldsScript(parameters, False, False)
                    CommitTransaction()
                Case Operations.ImportIntoFirstTable
                    AppendImportScript(view, parameters)
                ' Delete runs without an explicit transaction; its failure branches only raise and
                ' return.
                Case Operations.DeleteFromFirstTable
                    AppendDeleteFromFirstTableScript(view, parameters)
                Case Operations.SelectFromAllTables Or Operations.InsertIntoFirstTable
            End Select

            Go()
            Line()

            For Each role As Role In view.Permissions.GrantedRoles(style)
                Line(String.Format("GRANT EXECUTE ON {0} TO {1};", SqlScriptCreator.GetStoredProcedureName(view, style), role.Name))
            Next
            Go()
        End Sub

        ''' <summary>
        ''' Writes CREATE TABLE. Each column definition comes from its field with a name width of
        ''' the longest name plus 1. Each Abort row validator that yields a condition becomes a
        ''' named CHECK constraint. Every index except the primary key index is created after the
        ''' table, and GO closes the batch.
        ''' </summary>
        Public Sub AppendTableScript(ByVal table As Table)
            Line()
            Line("CREATE TABLE " & SqlScriptCreator.GetNativeTableName(table))
            Indent()
            Line("(")
            Dim first As Boolean = True
            For Each field As Field In table.Fields
                If first Then
                    first = False
                Else
                    ' Clears any pending padding so it is not written before the comma.
                    CancelDelayedIndent()
                    LineComma()
                End If
                Indent()
                Append(field.GetSqlServerFieldScript(table.Fields.MaxNameLength + 1))
            Next
            ' The constraint number counts only validators that produced a condition, so the
            ' numbers are consecutive. Example: three Abort validators where the second gives none
            ' produce ROW_1 and ROW_2.
            Dim i As Integer = 0
            For Each rule As RowValidatorBase In table.RowValidators
                If rule.Action = RowValidatorAction.Abort Then
                    Dim condition As New ConditionBuilder
                    rule.AddSqlServerCheckExpression(condition)
                    If condition.HasCondition Then
                        LineComma()
                        Indent()
                        i += 1
                        Append(String.Format("CONSTRAINT CK_{0}_ROW_{1} CHECK({2})", table.Name, i, condition.ToString()))
                    End If
                End If
            Next
            Line()
            Indent()
            Line(");")

            For Each index As Index In table.Indexes
                If Not index Is table.PrimaryKeyIndex Then
                    Line()
                    Line(SqlScriptCreator.GetCreateIndexScript(index))
                End If
            Next
            Go()
        End Sub

        ''' <summary>
        ''' Writes the row-matching condition: either equality on every import-index field joined
        ''' with AND, or the primary key. The timestamp equality for optimistic concurrency is added
        ''' unless import behavior is requested. All comparisons are exact and unqualified.
        ''' </summary>
        Public Sub AppendUpdateWhereScript(ByVal useImportIndex As Boolean, ByVal table As Table, ByVal parameters As StoredProcedureParameterCollection, ByVal useImportBehavior As Boolean)
            If useImportIndex Then
                Dim first As Boolean = True
                For Each indexField As IndexField In table.ImportIndex.Fields
                    If first Then
                        first = False
                    Else
                        LineAnd()
                    End If
                    AppendWhereScript(parameters(indexField.Field), False, False, True)
                Next
            Else
                AppendWhereScript(parameters(table.PrimaryKeyField), False, False, True)
                If Not useImportBehavior Then
                    LineAnd()
                    AppendWhereScript(parameters(table.TimeStampedField), False, False, True)
                End If
            End If
        End Sub

        Public Sub AppendUpdateFirstTableScript(ByVal view As View, ByVal parameters As StoredProcedureParameterCollection, ByVal useImportIndex As Boolean, ByVal useRowCountVariable As Boolean, ByVal useImportPermissionAlso As Boolean, ByVal useImportBehavior As Boolean, ByRef wasRowCountSet As Boolean)
            Dim first As Boolean
            Dim importField As StoredProcedureParameter = Nothing
            ' Reset first so the caller learns whether this call wrote the @RowCount assignment.
            wasRowCountSet = False

            Line()
            Dim viewTable As ViewTable = view.ViewParts(0).ViewTables(0)
            IndentUpdate()
            Line(SqlScriptCreator.GetVisibilityViewName(viewTable.Table))

            IndentSet()
            first = True
            For Each para As StoredProcedureParameter In parameters
                If Not para.Field Is viewTable.Table.PrimaryKeyField And Not para.Field.IsServerDetermined Then
                    ' When matching by import index, those fields belong in WHERE and not in SET.
                    ' The first of them is remembered as a fallback assignment.
                    If useImportIndex AndAlso viewTable.Table.ImportIndex.Fields.Contains(para.Field) Then
                        If importField Is Nothing Then
                            importField = para
                        End If
                    Else
                        If first Then
                            first = False
                        Else
                            LineComma()
                            Indent()
                        End If
                        ' Column names are padded to the table's longest field name so the "="
                        ' signs line up.
                        Indent(SqlScriptCreator.GetFieldName(para.Field, False, False), viewTable.Table.Fields.MaxNameLength)
                        Append(" = " & para.Name)
                    End If
                End If
            Next
            ' If no column was left to assign, the first import field is set to its own parameter.
            ' That keeps the SET clause non-empty and still lets the UPDATE report whether a row
            ' matched.
            If first Then
                Indent(SqlScriptCreator.GetFieldName(importField.Field, False, False), viewTable.Table.Fields.MaxNameLength)
                Append(" = " & importField.Name)
            End If
            Line()
            IndentWhere()
            AppendUpdateWhereScript(useImportIndex, viewTable.Table, parameters, useImportBehavior)

            ' Row restrictions add an AND with an OR-list of roles allowed to update, each with
            ' its optional extra condition that compares visibility-view columns with the
            ' parameters.
            If view.Permissions.HasRowRestrictions(Operations.UpdateFirstTable) Then
                first = True
                For Each rolePermission As RolePermission In view.Permissions
                    If rolePermission.PermissionSet(Operations.UpdateFirstTable) OrElse (useImportPermissionAlso AndAlso rolePermission.PermissionSet(Operations.ImportIntoFirstTable)) Then
                        If first Then
                            LineAnd()
                            Append("(")
                            first = False
                        Else
                            LineOr()
                        End If
                        Append(SqlScriptCreator.GetCurrentUserIsInRoleExpression(rolePermission.Role))
                        If rolePermission.AdditionalUpdateRestriction IsNot Nothing Then
                            Append(String.Format(" AND ({0})", rolePermission.AdditionalUpdateRestriction.GetSqlServerCondition(New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.VisibilityView, viewTable.Table, ISqlServerCondition.FieldSource.InsertParameter))))
                        End If
                    End If
                Next
                If Not first Then
                    Line(")")
                End If
            End If
            Line(";")
            Line()

            ' @@ROWCOUNT is replaced by every later statement, so it is copied immediately when
            ' the caller needs it afterwards.
            If useRowCountVariable Then
                Line("SET @RowCount = @@ROWCOUNT;")
                Line()
                wasRowCountSet = True
            End If

            ' With import-index matching and no row restrictions, zero updated rows only means the
            ' row does not exist yet, so no diagnostics are written.
            If Not useImportIndex OrElse view.Permissions.HasRowRestrictions(Operations.UpdateFirstTable) Then
                IndentIf()
                If useRowCountVariable Then
                    Line("@RowCount = 0")
                Else
                    Line("@@ROWCOUNT = 0")
                End If
                LineBegin()

                ' The native table is checked with the same key and timestamp but without the
                ' visibility and role filters. If the row exists there, the update failed for lack
                ' of permission.
                If view.Permissions.HasRowRestrictions(Operations.UpdateFirstTable) Then
                    IndentIf()
                    Indent("EXISTS(")
                    IndentSelect()
                    IncreaseIndent()
                    Line("*")
                    IndentFrom()
                    Line(SqlScriptCreator.GetNativeTableName(viewTable.Table))
                    IndentWhere()
                    AppendUpdateWhereScript(useImportIndex, viewTable.Table, parameters, False)
                    DecreaseIndent()
                    Line(")")
                    LineBegin()
                    RollbackTransaction()
                    Line("RAISERROR('Sie haben nicht die notwendigen Berechtigungen, um diesen Datensatz zu verändern.', 16, 1);")
                    LineReturn()
                    LineEnd()
                End If

                ' With primary-key matching, a row that still exists by key alone must have a
                ' different timestamp, so the failure is reported as a concurrent change.
                If Not useImportIndex Then
                    If view.Permissions.HasRowRestrictions(Operations.UpdateFirstTable) Then
                        ' Written as ELSE IF with a manual indent increase to mirror IndentIf, so
                        ' the permission case takes precedence.
                        Indent("ELSE IF")
                        IncreaseIndent()
                    Else
                        IndentIf()
                    End If
                    Indent("EXISTS(")
                    IndentSelect()
                    IncreaseIndent()
                    Line("*")
                    IndentFrom()
                    Line(SqlScriptCreator.GetNativeTableName(viewTable.Table))
                    IndentWhere()
                    AppendWhereScript(parameters(viewTable.Table.PrimaryKeyField), False, False, True)
                    DecreaseIndent()
                    Line(")")
                    LineBegin()
                    RollbackTransaction()
                    Line("RAISERROR('Sie können diesen Datensatz nicht verändern, da er zwischenzeitlich bereits geändert wurde.', 16, 1);")
                    LineReturn()
                    LineEnd()
                End If

                LineEnd()
            End If
        End Sub

        Public Sub AppendUpdateServerDeterminedFieldsScript(ByVal parameters As StoredProcedureParameterCollection, ByVal includeIdentityField As Boolean, ByVal useImportIndex As Boolean)
            Dim first As Boolean = True
            For Each para As StoredProcedureParameter In parameters
                ' Example: a server-determined timestamp field always qualifies. With import-index
                ' matching the primary key also qualifies, so an upsert learns the ID of the row
                ' it matched.
                If (para.Field.IsServerDetermined AndAlso (includeIdentityField OrElse Not TypeOf para.Field Is IdentityField)) OrElse (useImportIndex AndAlso para.Field Is para.Field.Parent.PrimaryKeyField) Then
                    If first Then
                        Line()
                        IndentSelect()
                        first = False
                    Else
                        LineComma()
                        Indent()
                    End If
                    Append(String.Format("{0} = {1}", para.Name, SqlScriptCreator.GetFieldName(para.Field, False, False)))
                End If
            Next
            If Not first Then
                ' The table and the key parameter are taken from the parent table of the first
                ' parameter's field. This relies on every parameter belonging to the same table
                ' and the collection holding a primary-key parameter.
                Dim importParameter As StoredProcedureParameter = parameters(parameters(0).Field.Parent.PrimaryKeyField)
                Line()
                IndentFrom()
                Line(SqlScriptCreator.GetNativeTableName(importParameter.Field.Parent))
                IndentWhere()
                ' The row is located the same way it was matched or inserted: by import-index
                ' fields joined with AND, or by primary key.
                If useImportIndex Then
                    first = True
                    For Each indexField As IndexField In parameters(0).Field.Parent.ImportIndex.Fields
                        If first Then
                            first = False
                        Else
                            LineAnd()
                        End If
                        AppendWhereScript(parameters(indexField.Field), False, False, True)
                    Next
                Else
                    AppendWhereScript(importParameter, False, False, True)
                End If
                Line(";")
            End If
        End Sub

        ''' <summary>
        ''' Deletes through the visibility view, matching primary key and timestamp, and adds role
        ''' restrictions when they apply. When zero rows are deleted, it checks the native table to
        ''' report either missing permission or a concurrent change, then returns.
        ''' </summary>
        Public Sub AppendDeleteFromFirstTableScript(ByVal view As View, ByVal parameters As StoredProcedureParameterCollection)
            Dim restrictAlso As Boolean
            Line()
            Dim viewTable As ViewTable = view.ViewParts(0).ViewTables(0)
            IndentDelete()
            Append("FROM ")
            Line(SqlScriptCreator.GetVisibilityViewName(viewTable.Table))
            IndentWhere()
            Append(String.Format("{0} = {1}", SqlScriptCreator.GetFieldName(viewTable.Table.PrimaryKeyField, False, False), parameters(viewTable.Table.PrimaryKeyField).Name))
            LineAnd()
            Append(String.Format("{0} = {1}", SqlScriptCreator.GetFieldName(viewTable.Table.TimeStampedField, False, False), parameters(viewTable.Table.TimeStampedField).Name))
            ' restrictAlso serves as the first-role flag: it opens the parenthesis on the first
            ' permitted role and is cleared afterwards, so the closing parenthesis is written only
            ' if a role was listed.
            If view.Permissions.HasRowRestrictions(Operations.DeleteFromFirstTable) Then
                restrictAlso = True
                For Each rolePermission As RolePermission In view.Permissions
                    If rolePermission.PermissionSet(Operations.DeleteFromFirstTable) Then
                        If restrictAlso Then
                            LineAnd()
                            Append("(")
                            restrictAlso = False
                        Else
                            LineOr()
                        End If
                        Append(SqlScriptCreator.GetCurrentUserIsInRoleExpression(rolePermission.Role))
                        If rolePermission.AdditionalDeleteRestriction IsNot Nothing Then
                            Append(String.Format(" AND ({0})", rolePermission.AdditionalDeleteRestriction.GetSqlServerCondition(New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.VisibilityView, viewTable.Table, ISqlServerCondition.FieldSource.VisibilityView))))
                        End If
                    End If
                Next
                If Not restrictAlso Then
                    Append(")")
                End If
            End If
            Line(";")

            ' The indent levels nest here as IF (+1), inner IF (+2), subquery (+3); each LineEnd
            ' closes one level and the final LineEnd returns to the starting level.
            Line()
            IndentIf()
            Line("@@ROWCOUNT = 0")
            LineBegin()
            IndentIf()
            Indent("EXISTS(")
            IndentSelect()
            IncreaseIndent()
            Line("*")
            IndentFrom()
            Line(SqlScriptCreator.GetNativeTableName(viewTable.Table))
            IndentWhere()
            AppendUpdateWhereScript(False, viewTable.Table, parameters, False)
            DecreaseIndent()
            Line(")")
            LineBegin()
            Line("RAISERROR('Sie haben nicht die notwendigen Berechtigungen, um diesen Datensatz zu löschen.', 16, 1);")
            LineReturn()
            LineEnd()
            ' A row that still exists by key but not with the given timestamp was changed by
            ' someone else since it was read.
            Indent("ELSE IF")
            IncreaseIndent()
            Indent("EXISTS(")
            IndentSelect()
            IncreaseIndent()
            Line("*")
            IndentFrom()
            Line(SqlScriptCreator.GetNativeTableName(viewTable.Table))
            IndentWhere()
            AppendWhereScript(parameters(viewTable.Table.PrimaryKeyField), False, False, True)
            DecreaseIndent()
            Line(")")
            LineBegin()
            Line("RAISERROR('Sie können diesen Datensatz nicht löschen, da er zwischenzeitlich bereits geändert wurde.', 16, 1);")
            LineReturn()
            LineEnd()
            LineEnd()
        End Sub

        ''' <summary>
        ''' Drops an existing view of this name and starts CREATE VIEW in a new batch, since CREATE
        ''' VIEW must come first in its batch.
        ''' </summary>
        Public Sub AppendViewHeader(ByVal viewName As String)
            Line(String.Format("IF EXISTS(SELECT * FROM dbo.SysObjects WHERE ID = OBJECT_ID(N'{0}') AND OBJECTPROPERTY(ID, N'IsView') = 1) DROP VIEW {0};", viewName))
            Go()
            Line("CREATE VIEW " & viewName & " AS")
        End Sub

        Public Sub AppendViewScript(ByVal view As View)
            ' A view can hold only one SELECT, so a view with several parts is rejected.
            If view.ViewParts.Count <> 1 Then
                Throw New InvalidOperationException("AppendViewScript kann nur für einen View mit genau einem ViewPart erzeugt werden.")
            End If
            AppendViewHeader(SqlScriptCreator.GetFindViewName(view))
            AppendSelectFromScript(view.ViewParts(0), view.FindOnly)
            ' With no parameters, no filter conditions are written, so the view selects all rows
            ' visible through the visibility views.
            AppendWhereScript(view.ViewParts(0), Nothing, False)
            Line(";")
            Go()
            Dim hasGrants As Boolean
            For Each role As Role In view.Permissions.GrantedRoles(Operations.SelectFromAllTables)
                Line(String.Format("GRANT SELECT ON {0} TO {1};", SqlScriptCreator.GetFindViewName(view), role.Name))
                hasGrants = True
            Next
            ' A GO is written only when at least one GRANT was written.
            If hasGrants Then
                Go()
            End If
        End Sub

        ''' <summary>
        ''' Writes a visibility condition for a table after prefixKeyword (IF or WHERE) and returns
        ''' whether anything was written. Part one allows rows by role and select restriction. Part
        ''' two requires each restricted reference to point to a visible master row. For inserts,
        ''' roles that need not insert visible rows only bypass the reference checks.
        ''' </summary>
        Private Function AppendVisibilityRestriction(ByVal table As Table, ByVal prefixKeyword As String, ByVal args As GetSqlServerConditionArgs, ByVal onlyIfUsedForInsert As Boolean) As Boolean
            Dim firstLine As Boolean = True
            ' Only row-restricted tables get role terms. Each term reads "(role checks) AND
            ' (restriction)", and the terms are joined with OR.
            If table.EditView.Permissions.HasRowRestrictions(Operations.SelectFromAllTables) Then
                Dim attachedExpressions As New Dictionary(Of String, List(Of RolePermission))
                For Each rolePermission As RolePermission In table.EditView.Permissions
                    If rolePermission.PermissionSet(Operations.SelectFromAllTables) Then
                        Dim restriction As String
                        ' For inserts, a role's select restriction applies only when it must
                        ' insert visible rows only. An empty restriction leaves just the role
                        ' membership test.
                        If (rolePermission.InsertVisibleRowsOnly Or Not onlyIfUsedForInsert) And Not rolePermission.SelectRestriction Is Nothing Then
                            restriction = rolePermission.SelectRestriction.GetSqlServerCondition(args)
                        Else
                            restriction = String.Empty
                        End If
                        ' Roles are grouped by the exact restriction text, so roles with the same
                        ' restriction share one term. Example: roles A and B with restriction X
                        ' and role C without one give "(((A OR B) AND (X)) OR ((C)))".
                        If Not attachedExpressions.ContainsKey(restriction) Then
                            attachedExpressions(restriction) = New List(Of RolePermission)
                        End If
                        attachedExpressions(restriction).Add(rolePermission)
                    End If
                Next
                For Each key As String In attachedExpressions.Keys
                    If firstLine Then
                        Line()
                        Indent(prefixKeyword)
                        Append("(")
                        firstLine = False
                    Else
                        LineOr()
                    End If
                    Append("(")
                    Dim firstIsThere As Boolean = True
                    For Each rolePermission As RolePermission In attachedExpressions(key)
                        If firstIsThere Then
                            Append("(")
                            firstIsThere = False
                        Else
                            Append(" OR ")
                        End If
                        Append(SqlScriptCreator.GetCurrentUserIsInRoleExpression(rolePermission.Role))
                    Next
                    Append(")")
                    If key.Length > 0 Then
                        Append(String.Format(" AND ({0})", key))
                    End If
                    Append(")")
                Next
                Append(")")
            End If
            ' Reference fields that the table reports as skippable get no master-row check.
            Dim fields As Collection(Of ReferenceField) = table.FindReferenceFieldsSkippableForVisibilityCheck()
            Dim firstIsThere2 As Boolean = False
            For Each field As Field In table.Fields
                Dim referenceField As ReferenceField = TryCast(field, ReferenceField)
                If referenceField IsNot Nothing Then
                    If Not fields.Contains(referenceField) Then
                        ' Only references to another table whose master table has row-based select
                        ' restrictions are checked, unless the field opts out of the parent check.
                        If Not referenceField.MasterTable Is table AndAlso Not referenceField.OmmitParentReferenceVisibilityCheck AndAlso referenceField.HasMasterTableRowBasedRestrictions(Operations.SelectFromAllTables) Then
                            If firstLine Then
                                Line()
                                Indent(prefixKeyword)
                                firstLine = False
                            Else
                                LineAnd()
                            End If
                            ' For inserts, all reference checks are grouped inside "((" so that
                            ' roles exempt from visible-only inserts can be ORed against the whole
                            ' group below.
                            If onlyIfUsedForInsert And Not firstIsThere2 Then
                                firstIsThere2 = True
                                Append("((")
                            End If
                            ' A nullable reference also passes when its value is NULL.
                            If referenceField.IsNullable Then
                                Append("(")
                                Append(SqlScriptCreator.GetFieldSource(field, args.FieldSource))
                                Append(" IS NULL OR ")
                            End If
                            Append(SqlScriptCreator.GetFieldSource(field, args.FieldSource))
                            ' The referenced value must be in the ID column of the master table's
                            ' visibility view, meaning a row the current user can see.
                            Append(String.Format(" IN (SELECT {0} FROM {1})", "ID", SqlScriptCreator.GetVisibilityViewName(referenceField.MasterTable)))
                            If referenceField.IsNullable Then
                                Append(")")
                            End If
                        End If
                    End If
                End If
            Next
            ' Closes the reference-check group, ORs each select-permitted role that is not limited
            ' to visible-only inserts, and closes the outer parenthesis.
            If onlyIfUsedForInsert And firstIsThere2 Then
                Append(")")
                For Each rolePermission As RolePermission In table.EditView.Permissions
                    If rolePermission.PermissionSet(Operations.SelectFromAllTables) And Not rolePermission.InsertVisibleRowsOnly Then
                        LineOr()
                        Append(SqlScriptCreator.GetCurrentUserIsInRoleExpression(rolePermission.Role))
                    End If
                Next
                Append(")")
            End If
            Return Not firstLine
        End Function

        ''' <summary>
        ''' Like SqlString, but Nothing becomes the unquoted NULL keyword. Example: It's becomes
        ''' N'It''s'.
        ''' </summary>
        Public Shared Function FormatStringForSqlServer(ByVal value As String) As String
            If value Is Nothing Then
                Return "NULL"
            Else
                Return "N'" & value.Replace("'", "''") & "'"
            End If
        End Function

        ''' <summary>
        ''' Creates the visibility view for a table: every column, plus one CASE column named
        ''' &lt;field&gt;AsFriendlyName for each enumeration field, read from the native table and
        ''' filtered by the full visibility condition.
        ''' </summary>
        Public Sub AppendVisibilityView(ByVal table As Table)
            AppendViewHeader(SqlScriptCreator.GetVisibilityViewName(table))
            Dim first As Boolean = True
            IndentSelect()
            For Each field As Field In table.Fields
                If first Then
                    first = False
                Else
                    CancelDelayedIndent()
                    LineComma()
                    Indent()
                End If
                Append(field.Name)
            Next
            ' Each enumeration field maps its stored values to their friendly names, with the
            ' value formatted in the invariant culture so the number is written the same on every
            ' machine.
            For Each field As Field In table.Fields
                Dim [enum] As EnumerationField = TryCast(field, EnumerationField)
                If [enum] IsNot Nothing Then
                    CancelDelayedIndent()
                    LineComma()
                    Indent()
                    Append("CASE ")
                    Append([enum].Name)
                    For Each entry As EnumerationField.Entry In [enum].Entries
                        Line()
                        Indent()
                        ' The five blanks equal the width of "CASE ", so the WHEN lines line up
                        ' under the column name.
                        Append("     WHEN ")
                        Append(entry.Value.ToString(CultureInfo.InvariantCulture))
                        Append(" THEN ")
                        Append(FormatStringForSqlServer(entry.FriendlyName))
                    Next
                    ' ELSE NULL is written only for nullable enumeration fields.
                    If [enum].IsNullable Then
                        Line()
                        Indent()
                        Append("     ELSE NULL")
                    End If
                    Line()
                    Indent()
                    Append("END AS ")
                    Append([enum].Name)
                    Append("AsFriendlyName")
                End If
            Next
            Line()
            IndentFrom()
            Append(SqlScriptCreator.GetNativeTableName(table))
            ' The condition reads native-table columns and applies every role's select
            ' restriction, because onlyIfUsedForInsert is False.
            AppendVisibilityRestriction(table, "WHERE", New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.NativeTable, Nothing, ISqlServerCondition.FieldSource.NativeTable), False)
            Line(";")
            Go()
        End Sub

        ''' <summary>
        ''' Writes one filter condition for a parameter, by its style or, when forceExactFilter is
        ''' set, as exact equality. Nullable equality is spelled out as "both NULL or equal",
        ''' because "=" never matches NULL in SQL.
        ''' </summary>
        Public Sub AppendWhereScript(ByVal para As StoredProcedureParameter, ByVal qualifiedWithTableName As Boolean, ByVal useNativeTable As Boolean, ByVal forceExactFilter As Boolean)
            Dim style As FieldParameterNameStyle
            If forceExactFilter Then
                style = FieldParameterNameStyle.SimpleInput
            Else
                style = para.Style
            End If
            Select Case style
                Case FieldParameterNameStyle.SimpleInput, FieldParameterNameStyle.SimpleOutput
                    If para.Field.IsNullable Then
                        Append(String.Format("(({0} IS NULL AND {1} IS NULL) OR ({0} = {1}))", SqlScriptCreator.GetFieldName(para.Field, qualifiedWithTableName, useNativeTable), para.Name))
                    Else
                        Append(String.Format("{0} = {1}", SqlScriptCreator.GetFieldName(para.Field, qualifiedWithTableName, useNativeTable), para.Name))
                    End If
                Case FieldParameterNameStyle.MinimumSelectionInput
                    ' A NULL bound parameter disables that bound. Example: "(@From IS NULL OR
                    ' @From <= column)" keeps every row when @From is NULL.
                    Append(String.Format("({0} IS NULL OR {0} <= {1})", para.Name, SqlScriptCreator.GetFieldName(para.Field, qualifiedWithTableName, useNativeTable)))
                Case FieldParameterNameStyle.MaximumSelectionInput
                    Append(String.Format("({0} IS NULL OR {0} >= {1})", para.Name, SqlScriptCreator.GetFieldName(para.Field, qualifiedWithTableName, useNativeTable)))
                Case FieldParameterNameStyle.LikeSelectionInput
                    ' The parameter is used as the LIKE pattern as given, so any wildcards must
                    ' already be in the value.
                    Append(String.Format("{0} LIKE {1}", SqlScriptCreator.GetFieldName(para.Field, qualifiedWithTableName, useNativeTable), para.Name))
            End Select
        End Sub

        ''' <summary>
        ''' Writes the conditions of every parameter bound to the field, joined with AND; a field
        ''' with a minimum and a maximum parameter gives two conditions. A field with no parameter
        ''' writes nothing.
        ''' </summary>
        Public Sub AppendWhereScript(ByVal parameters As StoredProcedureParameterCollection, ByVal field As Field, ByVal qualifiedWithTableName As Boolean, ByVal useNativeTable As Boolean, ByVal forceExactFilter As Boolean)
            Dim first As Boolean
            first = True
            For Each para As StoredProcedureParameter In parameters
                If para.Field Is field Then
                    If first Then
                        first = False
                    Else
                        LineAnd()
                    End If
                    AppendWhereScript(para, qualifiedWithTableName, useNativeTable, forceExactFilter)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes the WHERE clause of a view part: the filter-field conditions of all tables, then
        ''' optionally the arbitrary restrictions of the first table. WHERE is written before the
        ''' first condition and AND before later ones. Nothing is written when parameters is
        ''' Nothing.
        ''' </summary>
        Public Sub AppendWhereScript(ByVal viewPart As ViewPart, ByVal parameters As StoredProcedureParameterCollection, ByVal withArbitraryRestrictions As Boolean)
            Dim first As Boolean
            Dim fullyQualified As Boolean = viewPart.ViewTables.Count > 1
            first = True
            If Not parameters Is Nothing Then
                If viewPart.HasFilterFields Then
                    For Each viewTable As ViewTable In viewPart.ViewTables
                        For Each viewField As ViewField In viewTable.FilterFields
                            If first Then
                                IndentWhere()
                                first = False
                            Else
                                LineAnd()
                            End If
                            AppendWhereScript(parameters, viewField.Field, fullyQualified, viewTable.UseNativeTable, viewField.ForceExactFilter)
                        Next
                    Next
                End If
                If withArbitraryRestrictions Then
                    ' Arbitrary restrictions read visibility-view columns and native-table values,
                    ' and are written only for the first table of the part.
                    For Each restriction As ArbitraryRestrictionExpression In viewPart.ViewTables(0).Table.ArbitraryRestrictionExpressions
                        If first Then
                            IndentWhere()
                            first = False
                        Else
                            LineAnd()
                        End If
                        Append(restriction.Expression.GetSqlServerCondition(New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.VisibilityView, Nothing, ISqlServerCondition.FieldSource.NativeTable)))
                    Next
                End If
            End If
            ' The line is ended only if a WHERE clause was started.
            If Not first Then
                Line()
            End If
        End Sub

        ''' <summary>
        ''' For every non-primary index of every table, writes the text from GetIfIndexExistsScript
        ''' followed by that index's CREATE INDEX, each in its own GO batch.
        ''' </summary>
        Public Sub AppendEnsureIndexesScript(ByVal description As ApplicationDescription)
            For Each table As Table In description.Database.Tables
                For Each index As Index In table.Indexes
                    If Not index Is table.PrimaryKeyIndex Then
                        Append(SqlScriptCreator.GetIfIndexExistsScript(table, index, True))
                        Line(SqlScriptCreator.GetCreateIndexScript(index))
                        Go()
                    End If
                Next
            Next
        End Sub

        Friend Sub AppendFixDefaultConstraintNamesScript(ByVal description As ApplicationDescription)
            ' The stored statements are trimmed so that Line adds exactly one line break before
            ' GO.
            Append(My.Resources.SqlServerSqlStatements.FixDefaultConstraintNamesStatements.Trim)
            Line()
            Go()
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' compactMode produces single-line output with single blanks in place of line breaks and
        ''' alignment padding.
        ''' </summary>
        Public Sub New(ByVal compactMode As Boolean)
            myCompactMode = compactMode
        End Sub

        Public Property CompactMode() As Boolean
            Get
                Return myCompactMode
            End Get
            Set(ByVal value As Boolean)
                myCompactMode = value
                ' Cleared so the first blank requested after switching modes is written.
                blankWritten = False
            End Set
        End Property

        ''' <summary>
        ''' Returns all script text appended so far. Output keeps accumulating, so successive
        ''' Append* calls build one combined script.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sb.ToString()
        End Function
    End Class
End Namespace
