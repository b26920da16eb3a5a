' Generates, for one table, a SQL Server inline table function that returns the IDs of visible
' rows in which any of several string fields starts with a search text, and wraps that function as
' a find-view supplement. The fields may sit in the table itself or be reached through chains of
' reference fields. Create builds the function text and its single parameter, registers the
' procedure with the table's database, then calls the private constructor. GetSelectStatement
' later calls the function by name with either the parameter or a literal value. Check copies
' select rights from the main table's edit view onto the function.
Imports System.Text

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities

Namespace FindViewSupplementTypes
Public Class SearchTextInSeveralTables
  Inherits RowIsInQueryBase

#Region "Construction and Initialization"

  ''' <summary>
  ''' Each path is dot-separated: every part but the last names a ReferenceField to follow, and the
  ''' last names a StringField in the table reached. For Order with paths "Customer.City.Name" and
  ''' "Customer.Name", the first path joins T1 ON T1.ID = T0.Customer and T2 ON T2.ID = T1.City and
  ''' tests T2.Name. The second path reuses T1 and tests T1.Name, and the two tests are joined by
  ''' OR.
  ''' </summary>
  Public Shared Function Create(name As String, mainTable As Table, ParamArray stringFieldPaths() As String) As SearchTextInSeveralTables
    If Not Identifier.IsValid(name) Then Throw New ArgumentException("name must be a valid Identifier.", "name")
    If mainTable Is Nothing Then Throw New ArgumentNullException("table")
    If mainTable.Parent Is Nothing Then Throw New ArgumentException("table must belong to a Database.", "table")

    Dim maxLength As Integer = 1
    ' Maps alias paths such as "Order.Customer" to table numbers. The main table is 0 and each new
    ' join takes the current count, so numbers run 1, 2, 3 without gaps and a shared path prefix
    ' is joined only once.
    Dim tableNum As New Dictionary(Of String, Integer)
    Dim sbJoins As New StringBuilder
    Dim sbWhereCondition As New StringBuilder

    sbJoins.AppendLine("SELECT   T0.ID")
    sbJoins.AppendLine( _
     String.Format("FROM     {0} AS T0", SqlScriptCreator.GetTableSource(mainTable, ISqlServerCondition.FieldSource.VisibilityView)) _
     )
    tableNum.Add(mainTable.Name, 0)

    For Each stringFieldPath As String In stringFieldPaths
      Dim currentTable As Table = mainTable
      Dim pathParts() As String = stringFieldPath.Split("."c)
      Dim previousAlias As String = mainTable.Name
      Dim anyNullable As Boolean = False
      For i As Integer = 0 To pathParts.Length - 2
        Dim pathPart As String = pathParts(i)
        Dim refField As ReferenceField = TryCast(currentTable.Fields(pathPart), ReferenceField)
        If refField Is Nothing Then Throw New ArgumentException(String.Format("There is no ReferenceField '{0}' in table '{1}'.", pathPart, currentTable.Name))
        ' Once any reference on the path is nullable, this join and all later joins on the path
        ' are LEFT. Rows without the referenced record then stay in the result for the other OR
        ' conditions instead of being dropped.
        If refField.IsNullable Then anyNullable = True

        Dim thisAlias As String = previousAlias + "." + pathPart
        If Not tableNum.ContainsKey(thisAlias) Then
          sbJoins.AppendLine(String.Format("         {0} JOIN {1} AS T{2:0} ON T{2:0}.{3} = T{4:0}.{5}", _
           LogicFunctions.IIf(anyNullable, "LEFT", "INNER"), _
           SqlScriptCreator.GetTableSource(refField.MasterTable, ISqlServerCondition.FieldSource.NativeTable), _
           tableNum.Count, "ID", tableNum(previousAlias), refField.Name _
           ))
          tableNum.Add(thisAlias, tableNum.Count)
        End If

        previousAlias = thisAlias
        currentTable = refField.MasterTable
      Next

      Dim stringFieldName As String = pathParts(pathParts.Length - 1)
      Dim strField As StringField = TryCast(currentTable.Fields(stringFieldName), StringField)
      If strField Is Nothing Then Throw New ArgumentException(String.Format("There is no StringField '{0}' in table '{1}'.", stringFieldName, currentTable.Name))

      If sbWhereCondition.Length = 0 Then
        sbWhereCondition.Append("WHERE    ")
      Else
        sbWhereCondition.Append("         OR ")
      End If
      ' The search text maps ? to _ and * to %, and the appended % makes it a prefix match:
      ' "Mü*er" becomes LIKE N'Mü%er%'.
      sbWhereCondition.AppendLine(String.Format("T{0:0}.{1} LIKE (REPLACE(REPLACE(@{2}, N'?', N'_'), N'*', N'%') + N'%')", _
       tableNum(previousAlias), stringFieldName, name _
       ))

      If strField.MaxLength > maxLength Then maxLength = strField.MaxLength
    Next

    ' The parameter is as long as the longest searched field, capped at the script creator's
    ' largest nvarchar length. With no paths it keeps length 1 and the function has no WHERE
    ' clause.
    If maxLength > SqlScriptCreator.MaxNvarcharLength Then maxLength = SqlScriptCreator.MaxNvarcharLength
    Dim parameterTemplate As New StringField(name, True, 1, maxLength)

    Dim searchFunction As New Procedure( _
     "SearchTextInSeveralTables" + mainTable.Name + name, _
     sbJoins.ToString + sbWhereCondition.ToString, _
     ProcedureUsage.ServerInlineTableFunction _
     )
    searchFunction.Parameters.Add(parameterTemplate, ParameterDirection.Input)
    mainTable.Parent.Procedures.Add(searchFunction)

    Create = New SearchTextInSeveralTables(name, mainTable, parameterTemplate, searchFunction)
  End Function


  Private Sub New(name As String, mainTable As Table, template As StringField, supportFunction As Procedure)
    MyBase.New(name, mainTable, template)
    If supportFunction Is Nothing Then Throw New ArgumentNullException("supportFunction")

    mySupportFunction = supportFunction
  End Sub

#End Region

#Region "Implementation of abstract and virtual methods"

  Protected Overrides Function GetSelectStatement(enteredValue As Object, parameterName As String, useLiteralValues As Boolean) As String
    Dim parameterExpression As String
    If useLiteralValues Then
      parameterExpression = Template.FormatValueForSqlServer(enteredValue)
    Else
      parameterExpression = parameterName
    End If
    Return String.Format("SELECT {0} FROM {1}({2})", _
     "ID", _
     SqlScriptCreator.GetStoredProcedureName(mySupportFunction), _
     parameterExpression _
     )
  End Function


  Public Overrides Sub Check()
    MyBase.Check()
    ' Each role holding SelectFromAllTables on the main table's edit view gets the same right on
    ' the function, so those roles can run the select built by GetSelectStatement.
    For Each grantedRole As Role In MainTable.EditView.Permissions.GrantedRoles(Operations.SelectFromAllTables)
      mySupportFunction.Permissions.Grant(grantedRole, Operations.SelectFromAllTables)
    Next
  End Sub

#End Region

#Region "Properties"

  Public ReadOnly Property SupportFunction As Procedure
    Get
      Return mySupportFunction
    End Get
  End Property

  Private ReadOnly mySupportFunction As Procedure

#End Region

End Class
End Namespace
