' Builds the SQL Server ADO.NET objects the application uses: connections, commands, data adapters
' for views, search criteria, procedures and ad-hoc queries, plus database realizers and a test
' for user-facing errors. For views, the nested StoredProcedureAdapter asks SqlScriptCreator for a
' stored procedure's name and parameters once per view and operation. It then hands out commands
' that carry copies of those parameters. Search and procedure adapters get their SQL text or
' procedure name from SqlScriptCreator and fill their parameters from the criteria or procedure
' definition. The connection-string getter given to the constructor is shared with every realizer
' the factory creates.
Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace SqlServer
    Public Class SqlFactory
        Implements IDBFactory

#Region "helper classes"
        ''' <summary>
        ''' Bound to one view, one operation and one connection; commands from CreateCommand all
        ''' call the same stored procedure.
        ''' </summary>
        Private Class StoredProcedureAdapter


#Region "CommandTemplate structure"
            ''' <summary>
            ''' The prototype for commands: procedure name plus parameters that are cloned into each
            ''' new command.
            ''' </summary>
            Private Structure CommandTemplate
                Friend CommandText As String
                Friend Parameters() As SqlClient.SqlParameter
            End Structure

#End Region 'CommandTemplate structure

#Region "Private Members"

            Private myView As View
            Private myStyle As Operations
            Private myTemplate As CommandTemplate
            Private myConnection As SqlClient.SqlConnection


#End Region 'Private Members

#Region "Private methods"
            ''' <summary>
            ''' The procedure name and parameter list both come from SqlScriptCreator for the same
            ''' view and operation, so the parameters line up with the generated procedure. An empty
            ''' parameter collection gives a zero-length array.
            ''' </summary>
            Private Function CreateTemplate() As CommandTemplate
                'Namen und Parameter holen
                Dim ReturnValue As New CommandTemplate
                ReturnValue.CommandText = SqlScriptCreator.GetStoredProcedureName(Me.View, Me.Style)

                Dim Parameters As _
                   StoredProcedureParameterCollection = SqlScriptCreator.GetStoredProcedureParameters(Me.View, Me.Style)
                Dim CurrentSqlParam As System.Data.SqlClient.SqlParameter
                Dim CurrentParam As StoredProcedureParameter
                ReDim ReturnValue.Parameters(Parameters.Count - 1)

                'Add parameters to Sql command
                For I As Int32 = 0 To Parameters.Count - 1
                    ' The nested class calls the enclosing class's private shared helper, which
                    ' sets the name, source column and string size.
                    CurrentSqlParam = SqlFactory.CreateSqlParameter( _
                                Parameters(I).Name, _
                                Parameters(I).Field)
                    CurrentParam = Parameters(I)
                    ' SimpleOutput becomes InputOutput rather than Output, so the current value is
                    ' sent and the procedure's value comes back into the same parameter.
                    If CurrentParam.Style = FieldParameterNameStyle.SimpleOutput Then
                        CurrentSqlParam.Direction = ParameterDirection.InputOutput
                    Else
                        CurrentSqlParam.Direction = ParameterDirection.Input
                    End If
                    ReturnValue.Parameters(I) = CurrentSqlParam
                Next I
                Return ReturnValue
            End Function
#End Region 'Private methods

#Region "Constructor"
            Public Sub New( _
                ByVal view As View, ByVal style As Operations, ByVal connection As SqlClient.SqlConnection)
                If view Is Nothing Then
                    Throw New ArgumentNullException("view")
                End If
                Me.myView = view
                Me.myStyle = style
                myConnection = connection
                ' Built last, because CreateTemplate reads View and Style, which must already be
                ' assigned.
                myTemplate = CreateTemplate()
            End Sub
#End Region 'Constructor

#Region "Public properties"
            Public ReadOnly Property View() As View
                Get
                    Return myView
                End Get
            End Property

            Public ReadOnly Property Style() As Operations
                Get
                    Return myStyle
                End Get
            End Property
#End Region 'Public properties

#Region "Public methods"
            <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")> _
            <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
            Public Function CreateCommand() As SqlClient.SqlCommand
                Dim ReturnValue As SqlClient.SqlCommand
                ReturnValue = New SqlClient.SqlCommand
                ReturnValue = New SqlClient.SqlCommand
                ReturnValue.Connection = Me.myConnection
                ReturnValue.CommandText = myTemplate.CommandText
                ReturnValue.CommandType = CommandType.StoredProcedure
                For I As Int32 = 0 To myTemplate.Parameters.Length - 1
                    ' Each parameter is cloned because a SqlParameter can belong to only one
                    ' parameter collection; adding the template object to a second command would
                    ' throw.
                    ReturnValue.Parameters.Add(CType(CType(myTemplate.Parameters(I), ICloneable).Clone(), System.Data.SqlClient.SqlParameter))
                Next I
                Return ReturnValue
            End Function

#End Region 'Public methods

        End Class
#End Region 'helper classes

#Region "Private Members"

        Private myConnectionStringGetter As IConnectionStringGetter

#End Region 'Private Members

#Region "Private methods"

        ''' <summary>
        ''' The field produces its own typed parameter; this helper only overrides name, source
        ''' column, size and direction. SourceColumn ties the parameter to the DataTable column, so
        ''' a data adapter update reads each row's value from it. Only NVarChar string parameters
        ''' get Size set to the field's MaxLength; other types keep the size the field gave them.
        ''' </summary>
        Private Shared Function CreateSqlParameter(ByVal name As String, ByVal field As Field) _
                                  As System.Data.SqlClient.SqlParameter
            Dim ReturnValue As System.Data.SqlClient.SqlParameter = field.CreateSqlServerParameter()
            ReturnValue.ParameterName = name
            ReturnValue.SourceColumn = SqlScriptCreator.GetFieldName(field, False, False)
            If TypeOf field Is FieldTypes.StringField Then
                If ReturnValue.SqlDbType = SqlDbType.NVarChar Then
                    ReturnValue.Size = CType(field, FieldTypes.StringField).MaxLength
                End If
            End If
            ' Always Input here; callers that need another direction change it afterwards.
            ReturnValue.Direction = ParameterDirection.Input
            Return ReturnValue
        End Function

        ''' <summary>
        ''' With a detail reference field the select runs on its DetailView, while insert, update,
        ''' delete and the table mappings are built from view. The CType at the next line throws
        ''' InvalidCastException for any connection that is not a SqlConnection.
        ''' </summary>
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Private Function CreateDataAdapterInternal(ByVal view As View, ByVal connection As IDbConnection, _
                                                          ByVal detailReferenceField As FieldTypes.ReferenceField, ByVal useImport As Boolean) _
                                                          As IDbDataAdapter
            Dim AdapterHelper As SqlFactory.StoredProcedureAdapter
            Dim Conn As System.Data.SqlClient.SqlConnection = CType(connection, SqlClient.SqlConnection)

            If detailReferenceField Is Nothing Then
                AdapterHelper = New SqlFactory.StoredProcedureAdapter( _
                        view, Operations.SelectFromAllTables, Conn)
            Else
                AdapterHelper = New SqlFactory.StoredProcedureAdapter( _
                        detailReferenceField.DetailView, Operations.SelectFromAllTables, Conn)
            End If
            Dim Adapter As System.Data.SqlClient.SqlDataAdapter = _
                    New System.Data.SqlClient.SqlDataAdapter(AdapterHelper.CreateCommand())
#Region "Update/Insert/Delete-Statements erstellen"
            ' Views marked SelectOnly get only a SelectCommand, so an update through the adapter
            ' has no commands to run.
            If Not view.SelectOnly Then
                Dim UpdateStyle As Operations
                Dim InsertStyle As Operations
                ' In import mode both inserted and updated rows go through the
                ' ImportIntoFirstTable procedure.
                If useImport Then
                    UpdateStyle = Operations.ImportIntoFirstTable
                    InsertStyle = Operations.ImportIntoFirstTable
                Else
                    UpdateStyle = Operations.UpdateFirstTable
                    InsertStyle = Operations.InsertIntoFirstTable
                End If
                AdapterHelper = New SqlFactory.StoredProcedureAdapter(view, InsertStyle, Conn)
                Adapter.InsertCommand = AdapterHelper.CreateCommand()
                AdapterHelper = New SqlFactory.StoredProcedureAdapter(view, UpdateStyle, Conn)
                Adapter.UpdateCommand = AdapterHelper.CreateCommand()
                AdapterHelper = New SqlFactory.StoredProcedureAdapter(view, Operations.DeleteFromFirstTable, Conn)
                Adapter.DeleteCommand = AdapterHelper.CreateCommand()
            End If
#End Region 'Update/Insert/Delete-Statements erstellen

#Region "Table mappings"
            ' A data adapter names the result sets "Table", "Table1", "Table2" and so on. For
            ' example, view parts A, B and C map Table to A, Table1 to B and Table2 to C.
            Dim TableName As String = "Table"
            Dim I As Int32 = 0
            For Each VP As ViewPart In view.ViewParts
                Adapter.TableMappings.Add(TableName, VP.Name)
                I += 1
                TableName = "Table" + I.ToString
            Next

#End Region 'Table mappings

            Return Adapter
        End Function

#End Region 'Private methods

#Region "Constructor"
        Public Sub New(ByVal connectionStringGetter As IConnectionStringGetter)
            If connectionStringGetter Is Nothing Then
                Throw New ArgumentNullException("connectionStringGetter")
            End If
            myConnectionStringGetter = connectionStringGetter
        End Sub
#End Region 'Constructor

#Region "Public methods"

#Region "IDBFactroy-Member"

        ''' <summary>
        ''' Returned unopened; the caller opens and disposes it.
        ''' </summary>
        Public Function CreateConnection() As IDbConnection Implements IDBFactory.CreateConnection
            Return New SqlClient.SqlConnection(myConnectionStringGetter.ConnectionString)
        End Function

        ''' <summary>
        ''' Has no connection or text; the caller sets both.
        ''' </summary>
        Public Function CreateCommand() As IDbCommand Implements IDBFactory.CreateCommand
            Return New SqlClient.SqlCommand()
        End Function

        Public Function CreateDataAdapter( _
                    ByVal view As View, ByVal connection As IDbConnection, ByVal useImport As Boolean) _
                    As IDbDataAdapter Implements IDBFactory.CreateDataAdapter

            Return CreateDataAdapterInternal(view, connection, Nothing, useImport)
        End Function

        Public Function CreateDataAdapter(ByVal view As View, ByVal connection As IDbConnection, ByVal detailReferenceField As FieldTypes.ReferenceField) As IDbDataAdapter Implements MiraRex.ApplicationCreator.IDBFactory.CreateDataAdapter
            Return CreateDataAdapterInternal(view, connection, detailReferenceField, False)
        End Function

        ''' <summary>
        ''' Walks the criteria tree depth-first, adding a criterion's own parameter before those of
        ''' its nested criteria. Nested criteria are visited even when the parent itself takes no
        ''' parameter. Each parameter's value is the criterion's Constant.
        ''' </summary>
        Private Sub FillParameters( _
                    ByVal criteria As IEnumerable(Of SearchCriteriaBase), _
                    ByVal parameters As SqlClient.SqlParameterCollection)

            Dim CurrentParam As SqlClient.SqlParameter
            For Each CurrentCriteria As SearchCriteriaBase In criteria
                If TypeOf CurrentCriteria Is MiraRex.ApplicationCreator.SearchCriteriaTypes.ParameterizedSearchCriteriaBase Then
                    With CType(CurrentCriteria,  _
                                MiraRex.ApplicationCreator.SearchCriteriaTypes. _
                                ParameterizedSearchCriteriaBase)
                        CurrentParam = .CreateSqlParameter
                        CurrentParam.Value = .Constant
                        parameters.Add(CurrentParam)
                    End With
                End If
                FillParameters(CurrentCriteria.GetNestedCriteria, parameters)
            Next
        End Sub


        ''' <summary>
        ''' fills an Sql-Data-Adapter with the information necessary to perform a search
        ''' operation for Views.
        ''' </summary>
        ''' <param name="criteria">The criteria-structure expressing the search operation.</param>
        ''' <param name="connection">The <b>IDbDatabase</b> to use for the search</param>
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")> _
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Public Function CreateDataAdapter( _
                ByVal criteria As SearchCriteriaCollection, _
                ByVal connection As IDbConnection, _
                ByVal fieldsToReturn As ViewField()) As IDbDataAdapter Implements MiraRex.ApplicationCreator.IDBFactory.CreateDataAdapter

            Dim Comm As New SqlClient.SqlCommand
            Dim InnerComm As SqlClient.SqlCommand

            'ggf. Verbindung einfügnen
            InnerComm = Comm
            ' A Nothing connection leaves the command unbound, and the caller must assign one
            ' before filling.
            If Not connection Is Nothing Then
                InnerComm.Connection = CType(connection, SqlClient.SqlConnection)
            End If
            InnerComm.CommandType = System.Data.CommandType.Text
            Dim Fac As New SqlScriptCreator
            InnerComm.CommandText = Fac.GetSearchScript(criteria, fieldsToReturn)

            'Parameter abarbeiten
            With InnerComm.Parameters
                ' The criteria are numbered before any parameter is created from them.
                criteria.FillParameterNumbers()
                FillParameters(criteria, Comm.Parameters)
            End With
            Return New SqlClient.SqlDataAdapter(Comm)
        End Function

        Public Function CreateDataAdapter( _
                ByVal criteria As SearchCriteriaCollection, _
                ByVal connection As IDbConnection) As IDbDataAdapter Implements MiraRex.ApplicationCreator.IDBFactory.CreateDataAdapter
            Return CreateDataAdapter(criteria, connection, Nothing)
        End Function

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")> _
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Public Function CreateDataAdapter( _
            ByVal procedure As Procedure, ByVal connection As IDbConnection) As System.Data.IDbDataAdapter Implements MiraRex.ApplicationCreator.IDBFactory.CreateDataAdapter

            Dim Comm As New SqlClient.SqlCommand
            Dim InnerComm As SqlClient.SqlCommand
            Dim CurrentParam As SqlClient.SqlParameter

            'ggf. Verbindung einfügnen
            InnerComm = Comm
            If Not connection Is Nothing Then
                InnerComm.Connection = CType(connection, SqlClient.SqlConnection)
            End If
            ' Procedures used as views are queried with SELECT * as text and take no parameters;
            ' all others run as stored procedures.
            If procedure.Usage = ProcedureUsage.SelectView Then
                'Ist eine View
                InnerComm.CommandType = System.Data.CommandType.Text
                InnerComm.CommandText = "SELECT * FROM " + SqlScriptCreator.GetStoredProcedureName(procedure)
            Else
                'Ist eine Stored Procedure 
                InnerComm.CommandType = System.Data.CommandType.StoredProcedure
                InnerComm.CommandText = SqlScriptCreator.GetStoredProcedureName(procedure)

                'Parameter abarbeiten
                For Each CurrentProcParam As ProcedureParameter In procedure.Parameters
                    ' Parameter names get an "@" prefix in front of the procedure parameter's
                    ' Name.
                    CurrentParam = InnerComm.Parameters.Add(SqlFactory.CreateSqlParameter( _
                            "@" + CurrentProcParam.Name, CurrentProcParam.Template))
                    ' Each of the four ParameterDirection values is copied one to one onto the SQL
                    ' parameter.
                    Select Case CurrentProcParam.Direction
                        Case ParameterDirection.Input : CurrentParam.Direction = ParameterDirection.Input
                        Case ParameterDirection.InputOutput : CurrentParam.Direction = ParameterDirection.InputOutput
                        Case ParameterDirection.Output : CurrentParam.Direction = ParameterDirection.Output
                        Case ParameterDirection.ReturnValue : CurrentParam.Direction = ParameterDirection.ReturnValue
                    End Select
                Next
            End If
            Return New SqlClient.SqlDataAdapter(Comm)
        End Function

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Public Function CreateDataAdapter(ByVal query As QueryDefinition, ByVal allowCustomPrecedingOrderByExpression As Boolean) As System.Data.IDbDataAdapter Implements MiraRex.ApplicationCreator.IDBFactory.CreateDataAdapter

            If query Is Nothing Then
                Throw New ArgumentNullException("query")
            End If

            Dim Command As New SqlClient.SqlCommand()
            ' The query definition writes the text and parameters into the command itself; this
            ' method only checks for Nothing and wraps the result.
            query.FillCommand(Command, allowCustomPrecedingOrderByExpression)

            Return New SqlClient.SqlDataAdapter(Command)
        End Function

        ''' <summary>
        ''' Each call returns a new realizer sharing this factory's connection-string getter.
        ''' </summary>
        Public Function CreateDatabaseRealizer() As IDatabaseRealizer Implements IDBFactory.CreateDatabaseRealizer
            Return New SqlDatabaseRealizer(myConnectionStringGetter)
        End Function

        Public Function IsUserException( _
                ByVal ex As System.Exception, ByRef userFriendlyMessage As String) As Boolean _
                Implements MiraRex.ApplicationCreator.IDBFactory.IsUserException
            If TypeOf ex Is System.Data.SqlClient.SqlException Then
                ' SQL Server severities up to 16 are errors the user can fix, such as a RAISERROR
                ' at 16, and their message is passed on. Severity 17 and above, and any non-SQL
                ' exception, return False and leave userFriendlyMessage unchanged.
                If CType(ex, SqlClient.SqlException).Class <= 16 Then
                    userFriendlyMessage = ex.Message
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' liefert den Namen eines ad-hoc Abfrageparameters, der dieser ArbitraryRestriction entspricht.
        ''' </summary>
        ''' <param name="restriction">die Einschränkung für die der Name geliefert werden soll.</param>
        ''' <returns>der Name des Parameters.</returns>
        Public Function GetParameterName(ByVal restriction As ArbitraryRestriction) As String Implements IDBFactory.GetParameterName
            ' Matches the Name that StoredProcedureParameter builds for a restriction: "@" plus
            ' its name, with no prefix or suffix.
            Return "@" + restriction.Name
        End Function

#End Region 'IDBFactroy-Member

#End Region 'Public methods

    End Class

End Namespace
