' Builds, when the model is defined, a SQL Server inline table function that returns the IDs of
' main-table rows where any of the listed string fields starts with an entered search pattern.
' Each listed field can be reached through a chain of reference fields. Create checks its inputs,
' resolves every path into joins and OR'ed LIKE conditions, registers the function with the
' database and returns the supplement. At query time GetSelectStatement selects from that
' function. Check gives the function the same select permissions as the table's edit view.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace FindViewSupplementTypes

	Public Class SearchTextInSeveralTables
		Inherits RowIsInQueryBase

		''' <summary>
		''' Private, so instances come only from Create, which has already built and registered the
		''' function passed in here.
		''' </summary>
		Private Sub New(ByVal name As String, ByVal mainTable As Table, ByVal template As FieldTypes.StringField, ByVal supportFunction As Procedure)
			MyBase.New(name, mainTable, template)
			If supportFunction Is Nothing Then
				Throw New ArgumentNullException("supportFunction")
			End If
			Me.mySupportFunction = supportFunction
		End Sub

		Public Shared Function Create(ByVal name As String, ByVal mainTable As Table, ByVal ParamArray stringFieldPaths() As String) As SearchTextInSeveralTables
			If Not Identifier.IsValid(name) Then
				Throw New ArgumentException("name must be a valid Identifier.", "name")
			ElseIf mainTable Is Nothing Then
				Throw New ArgumentNullException("table")
			ElseIf mainTable.Parent Is Nothing Then
				Throw New ArgumentException("table must belong to a Database.", "table")
			End If

			' The parameter length grows to the longest searched field, starting at 1, and is
			' clamped to 4000 further down.
			Dim maxLength As Integer = 1
			' Maps a dotted path, rooted at the main table's name, to its alias number; T0 is the
			' main table and the count gives the next number. With "Customer.Name" and
			' "Customer.City" on table Orders, "Orders.Customer" becomes T1 once and both
			' conditions read T1.
			Dim tableAliases As New Dictionary(Of String, Integer)
			Dim fromAndWhere As New System.Text.StringBuilder
			Dim where As New System.Text.StringBuilder
			fromAndWhere.AppendLine("SELECT   T0.ID")
			fromAndWhere.AppendLine(String.Format("FROM     {0} AS T0", SqlScriptCreator.GetTableSource(mainTable, ISqlServerCondition.FieldSource.VisibilityView)))
			tableAliases.Add(mainTable.Name, 0)
			For Each fieldPath As String In stringFieldPaths
				Dim table As Table = mainTable
				Dim arr() As String = fieldPath.Split("."c)
				Dim currentTableAlias As String = mainTable.Name
				' Once any reference in the chain is nullable, this and every later join on the
				' path becomes LEFT, so a null link does not drop the main row.
				Dim isJoinNullable As Boolean = False
				' Every segment but the last names a reference field; a path without a dot joins
				' nothing and reads the field from T0.
				For Each referenceName As String In arr.Take(arr.Length - 1)
					Dim joinField As ReferenceField = TryCast(table.Fields(referenceName), ReferenceField)
					If joinField Is Nothing Then
						Throw New ArgumentException(String.Format("There is no ReferenceField '{0}' in table '{1}'.", referenceName, table.Name))
					End If
					If joinField.IsNullable Then
						isJoinNullable = True
					End If
					Dim newAlias As String = currentTableAlias & "." & referenceName
					If Not tableAliases.ContainsKey(newAlias) Then
						' The new alias number is the count before the Add below, so the T number
						' in the join text matches the one stored.
						fromAndWhere.AppendLine(String.Format("         {0} JOIN {1} AS T{2:0} ON T{2:0}.{3} = T{4:0}.{5}", Utilities.LogicFunctions.IIf(isJoinNullable, "LEFT", "INNER"), SqlScriptCreator.GetTableSource(joinField.MasterTable, ISqlServerCondition.FieldSource.NativeTable), tableAliases.Count, "ID", tableAliases(currentTableAlias), joinField.Name))
						tableAliases.Add(newAlias, tableAliases.Count)
					End If
					currentTableAlias = newAlias
					table = joinField.MasterTable
				Next
				Dim fieldName As String = arr(arr.Length - 1)
				Dim stringField As FieldTypes.StringField = TryCast(table.Fields(fieldName), FieldTypes.StringField)
				If stringField Is Nothing Then
					Throw New ArgumentException(String.Format("There is no StringField '{0}' in table '{1}'.", fieldName, table.Name))
				End If
				' The first condition opens the WHERE clause and the others are OR'ed, so a row is
				' returned when any one field matches.
				If where.Length = 0 Then
					where.Append("WHERE    ") '--- The subsequent entries will begin with a line break then "      OR".
				Else
					where.Append("         OR ") '--- After a line break the subsequent entries are started with this.
				End If
				' Turns the entered text into a prefix pattern: ? becomes _ and * becomes %, then
				' % is appended, so "M*er" matches "Müller" and "Meiers". The parameter is named
				' after the supplement.
				where.AppendLine(String.Format("T{0:0}.{1} LIKE (REPLACE(REPLACE(@{2}, N'?', N'_'), N'*', N'%') + N'%')", tableAliases(currentTableAlias), fieldName, name))
				If stringField.MaxLength > maxLength Then
					maxLength = stringField.MaxLength
				End If
			Next
			If maxLength > 4000 Then
				maxLength = 4000
			End If
			Dim newField As New FieldTypes.StringField(name, True, 1, maxLength)
			' The function name joins a fixed prefix, the table name and the supplement name, so
			' two supplements on one table need different names.
			Dim supportProcedure As New Procedure("SearchTextInSeveralTables" & mainTable.Name & name, fromAndWhere.ToString & where.ToString, ProcedureUsage.ServerInlineTableFunction)
			supportProcedure.Parameters.Add(newField, ParameterDirection.Input)
			mainTable.Parent.Procedures.Add(supportProcedure)

			Return New SearchTextInSeveralTables(name, mainTable, newField, supportProcedure)
		End Function

		Private ReadOnly mySupportFunction As Procedure

		Protected Overrides Function GetSelectStatement(ByVal enteredValue As Object, ByVal parameterName As String, ByVal useLiteralValues As Boolean) As String
			Dim valueText As String
			If useLiteralValues Then
				valueText = Template.FormatValueForSqlServer(enteredValue)
			Else
				valueText = parameterName
			End If
			Return String.Format("SELECT {0} FROM {1}({2})", "ID", SqlScriptCreator.GetStoredProcedureName(mySupportFunction), valueText)
		End Function

		''' <summary>
		''' Each role allowed SelectFromAllTables on the main table's edit view gets the same right
		''' on the function, so anyone who can read the table can run the search.
		''' </summary>
		Public Overrides Sub Check()
			MyBase.Check()
			For Each r As Role In MainTable.EditView.Permissions.GrantedRoles(Operations.SelectFromAllTables)
				mySupportFunction.Permissions.Grant(r, Operations.SelectFromAllTables)
			Next
		End Sub

		Public ReadOnly Property SupportFunction() As Procedure
			Get
				Return mySupportFunction
			End Get
		End Property

	End Class

End Namespace
