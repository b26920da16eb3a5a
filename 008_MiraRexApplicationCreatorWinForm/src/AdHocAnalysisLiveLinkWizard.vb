' Builds an Office document that reads the current ad-hoc query straight from the database, so its
' data can be refreshed without this program. The wizard runs through IntroStep (document kind),
' DocumentSelectionStep (new document or current selection), an optional RuntimeParameterStep, one
' document-specific step, an optional SummableFieldsStep for pivot tables and FinishStep, and each
' step finds earlier steps through GetFirstStep. FinishStep compares the generated SQL length with
' the document step's limit and may switch to short field aliases. DoWork then derives an OLE DB
' connection string from the application's connection, regenerates the SQL and hands both, with
' the query, to the chosen document step, which drives Excel or Word through late-bound COM.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator
Imports System.IO
Imports System.Globalization
Imports MiraRex.WinForms.StandardForms.Extensions
Imports MiraRex.ApplicationCreator.Reporting

''' <summary>
''' Every step works on the query kept in myQuery. GetSqlStatement rewrites that object's alias
''' names on each call, so the latest call decides which names the document steps later match
''' against Excel headers and pivot fields.
''' </summary>
Public Class AdHocAnalysisLiveLinkWizard
    Inherits WizardBase

#Region "Construction and properties & checks"
    ''' <summary>
    ''' Nothing is rejected before any state is kept. IntroStep is passed to the base constructor as
    ''' the first step, and the result of query.Clone is stored, so later bitmap hiding and alias
    ''' renaming go through myQuery only.
    ''' </summary>
    Public Sub New(ByVal query As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition)
        MyBase.New(New IntroStep())
        If query Is Nothing Then Throw New ArgumentNullException("Query")
        Me.myQuery = query.Clone
    End Sub

    ''' <summary>
    ''' Reached by all steps through the Query property and changed by each GetSqlStatement call.
    ''' </summary>
    Private myQuery As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition

    Public ReadOnly Property Query() As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition
        Get
            Return Me.myQuery
        End Get
    End Property
#End Region

#Region "Overrides of WizardBase"
    ''' <summary>
    ''' Prepares the stored query and renders its SQL. Bitmap fields are hidden first, then the
    ''' output aliases are set to either the minimal or the friendly style, and the statement is
    ''' built with the ASCII human-readable suffix ORed with the styles the first document step
    ''' forces. The alias changes stay on the query after the call, so a later call with the other
    ''' flag changes the names that FormatExcelCells and AddAndFormatSummableFields see.
    ''' </summary>
    Public Function GetSqlStatement(ByVal useMinimalisticFieldNames As Boolean) As String
        Me.myQuery.HideBitmapFields()

        If useMinimalisticFieldNames Then Me.myQuery.SetMinimalAliasNamesForOutputFields() _
        Else Me.myQuery.SetFriendlyAliasNamesForOutputFields()

        Return Me.myQuery.GetSqlStatement(SqlStatementStyles.UseAsciiHumanReadableAliasNameSuffix Or _
                    Me.GetFirstStep(Of DocumentStepBase).ForcedSqlStatementStyles)
    End Function

    ''' <summary>
    ''' Takes the alias style from FinishStep.UseMinimalisticFieldNames, which is set only when the
    ''' friendly-name statement is too long but the minimal one fits. DoWork uses this overload, so
    ''' the document receives the statement whose length FinishStep checked.
    ''' </summary>
    Public Function GetSqlStatement() As String
        Return Me.GetSqlStatement(useMinimalisticFieldNames:=Me.GetFirstStep(Of FinishStep).UseMinimalisticFieldNames)
    End Function

    ''' <summary>
    ''' A connection is created only to read its ConnectionString; the code never opens it, and it
    ''' is disposed at the end of the Using block. The resulting OLE DB string and the current SQL
    ''' then go to the first DocumentStepBase of the wizard, which does the Office work.
    ''' </summary>
    Protected Overrides Sub DoWork()
        Dim dataSource As String = String.Empty
        Dim catalog As String = String.Empty
        Dim connectionString As String

        Using conn As IDbConnection = DefaultObjects.DBFactory.CreateConnection
            ' Example: "Server=db1; Database=Sales;Uid=u" yields dataSource "db1" and catalog
            ' "Sales", while the Uid entry matches no case and is dropped. An entry without "="
            ' gives a single part, and entryParts(1) is read only after a key has matched.
            For Each entry As String In conn.ConnectionString.Split(";"c)
                Dim entryParts() As String = entry.Split("="c)
                ' Keys are compared ignoring case and surrounding spaces. If none match, both values
                ' stay empty, and the resulting string is still non-empty.
                Select Case entryParts(0).Trim().ToUpperInvariant()
                    ' Only the text between the key and the next "=" is kept, so a value that
                    ' itself contains "=" is cut there. When a key appears twice, the later entry
                    ' wins because each match overwrites the variable.
                    Case "DATA SOURCE", "SERVER"
                        dataSource = entryParts(1).Trim()
                    Case "INITIAL CATALOG", "DATABASE"
                        catalog = entryParts(1).Trim()
                End Select
            Next entry

            ' Only the server and the database carry over. The provider is fixed to SQLOLEDB.1
            ' with integrated Windows authentication, so user names, passwords and other options
            ' of the application's string are not passed on. For the example above the result is
            ' "Provider=SQLOLEDB.1;Integrated Security=SSPI;Data Source=db1;Initial
            ' Catalog=Sales".
            connectionString = String.Format(CultureInfo.InvariantCulture, "Provider=SQLOLEDB.1;Integrated Security=SSPI;Data Source={0};Initial Catalog={1}", dataSource, catalog)
        End Using

        ' GetSqlStatement() is evaluated here, right before CreateDocument. The alias names it
        ' leaves on the query are therefore the ones the SQL uses, and the Excel steps later match
        ' header cells and pivot fields against them.
        Me.GetFirstStep(Of DocumentStepBase)().CreateDocument(New DocumentCreationArguments(Me.myQuery, Me.GetSqlStatement(), connectionString))
    End Sub

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Live-Verknüpfung"
        End Get
    End Property
#End Region

#Region "Nested types"
    ''' <summary>
    ''' Immutable bundle that DoWork passes to CreateDocument. The constructor throws
    ''' ArgumentNullException for a missing query and also for an empty SQL statement or connection
    ''' string.
    ''' </summary>
    Private Class DocumentCreationArguments
        Public Sub New(ByVal query As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition, ByVal sqlStatement As String, ByVal connectionStringWithoutOledbPrefix As String)
            If query Is Nothing Then Throw New ArgumentNullException("query")
            If String.IsNullOrEmpty(sqlStatement) Then Throw New ArgumentNullException("sqlStatement")
            If String.IsNullOrEmpty(connectionStringWithoutOledbPrefix) Then Throw New ArgumentNullException("connectionStringWithoutOledbPrefix")

            Me.Query = query
            Me.SqlStatement = sqlStatement
            Me.ConnectionStringWithoutOledbPrefix = connectionStringWithoutOledbPrefix
        End Sub

        Public ReadOnly Property Query() As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition
        Public ReadOnly Property SqlStatement() As String
        Public ReadOnly Property ConnectionStringWithoutOledbPrefix() As String
        ''' <summary>
        ''' Excel query tables and workbook connections take connection strings that begin with
        ''' "OLEDB;", so the Excel steps use this form and the Word steps use the plain one. For
        ''' example, "Provider=SQLOLEDB.1;..." becomes "OLEDB;Provider=SQLOLEDB.1;...".
        ''' </summary>
        Public ReadOnly Property ConnectionStringWithOledbPrefix() As String
            Get
                Return "OLEDB;" & Me.ConnectionStringWithoutOledbPrefix
            End Get
        End Property
    End Class

    ''' <summary>
    ''' First page, where the user picks the document kind. The choice is only stored in the field
    ''' here. GetDocumentStep turns it into a step later, after the document selection and any
    ''' runtime parameters.
    ''' </summary>
    Private Class IntroStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Intro")
            Me.FriendlyName = "Willkommen"
            Me.Description = "Dieser Assistent erstellt ein Dokument, welches die Daten unabhängig von diesem Programm direkt aus der Datenbank aktualisieren kann. Bitte wählen Sie, welche Art von Dokument Sie erzeugen möchten:"
            Me.CanGoForward = True
        End Sub

        Private myDocumentType As EnumerationField

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.myDocumentType = New EnumerationField("DocumentType", False)
            Me.myDocumentType.FriendlyName = "Dokumentart"

            With Me.myDocumentType.Entries
                ' Entries get the indices 0 to 3 in the order they are added, and GetDocumentStep
                ' switches on these indices, so any reordering or insertion here must be mirrored
                ' there. The Excel table is the default.
                .Add("Excel", "Microsoft Excel-Tabelle").SetDefault()
                .Add("ExcelPivotTable", "Microsoft Excel-Pivot-Tabelle/Diagramm")
                .Add("WordMailMerge", "Microsoft Word-Seriendokument")
                .Add("WordTable", "Microsoft Word-Tabelle")
            End With

            Me.myDocumentType.Hints.Add(New MiraRex.ApplicationCreator.WinForms.Hints.EnumerationFieldLayoutHint(MiraRex.ApplicationCreator.WinForms.Hints.EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical))

            Me.Data.Add(Me.myDocumentType)
        End Sub


        ''' <summary>
        ''' Maps the selected index to a new step instance on every call: 0 Excel table, 1 Excel
        ''' pivot, 2 Word mail merge, 3 Word table. Any other value throws
        ''' InvalidOperationException. DocumentSelectionStep or RuntimeParameterStep calls it,
        ''' whichever of the two runs last.
        ''' </summary>
        Public Function GetDocumentStep() As WizardStepBase
            Select Case CInt(Me.FieldValue(Me.myDocumentType))
                Case 0 : Return New ExcelTableDocumentStep
                Case 1 : Return New ExcelPivotTableStep
                Case 2 : Return New WordMailMergeDocumentStep
                Case 3 : Return New WordTableDocumentStep
                Case Else : Throw New InvalidOperationException
            End Select
        End Function

        ''' <summary>
        ''' The next page is always DocumentSelectionStep, whatever the document kind.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return New DocumentSelectionStep
        End Function
    End Class

    ''' <summary>
    ''' Asks whether to create a new document or to use the current selection in a document that is
    ''' already open. DocumentStepBase and LaunchApplication read the answer through
    ''' CreateNewDocument.
    ''' </summary>
    Private Class DocumentSelectionStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("DocumentSelection")
            Me.FriendlyName = "Dokumentauswahl"
            Me.Description = "Möchten Sie ein neues Dokument erzeugen, oder haben Sie das Zieldokument bereits geöffnet und die gewünschte Stelle markiert?"
            Me.CanGoForward = True
        End Sub

        Private myDocumentSelection As EnumerationField

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.myDocumentSelection = New EnumerationField("DocumentSelection", False)
            Me.myDocumentSelection.FriendlyName = "Dokumentauswahl"

            ' "New" is added first and is the default, so it has index 0, which is what
            ' CreateNewDocument tests for.
            Me.myDocumentSelection.Entries.Add("New", "Neues Dokument erzeugen").SetDefault()
            Me.myDocumentSelection.Entries.Add("Existing", "Aktuelle Markierung im bereits geöffneten Dokument verwenden")

            Me.myDocumentSelection.Hints.Add(New MiraRex.ApplicationCreator.WinForms.Hints.EnumerationFieldLayoutHint(MiraRex.ApplicationCreator.WinForms.Hints.EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical))

            Me.Data.Add(Me.myDocumentSelection)
        End Sub

        ''' <summary>
        ''' True only when the field value equals the boxed integer 0, the first entry "New". Any
        ''' other selection means the already opened document is used.
        ''' </summary>
        Public ReadOnly Property CreateNewDocument() As Boolean
            Get
                Return 0.Equals(Me.FieldValue(Me.myDocumentSelection))
            End Get
        End Property

        ''' <summary>
        ''' RuntimeParameterStep is inserted only when the query fills actual parameters and has at
        ''' least one parameter value; otherwise the wizard goes straight to the document step
        ''' chosen on IntroStep. The query is the wizard's stored one, reached by casting Parent.
        ''' </summary>
        Public Overrides Function GetNextStep() As Wizards.WizardStepBase
            Dim query As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition = CType(Me.Parent, AdHocAnalysisLiveLinkWizard).Query

            If query.FillActualParameters AndAlso (query.QueryParameterValues.Count > 0) Then
                Return New RuntimeParameterStep(query.QueryParameterValues)
            Else
                Return Me.Parent.GetFirstStep(Of IntroStep).GetDocumentStep
            End If
        End Function
    End Class

    ''' <summary>
    ''' Collects the runtime parameter values through its base class and then continues with the
    ''' document step from IntroStep. Forward navigation is enabled from the start.
    ''' </summary>
    Private Class RuntimeParameterStep
        Inherits AdHocAnalysisRuntimeParameterQueryStepBase

        Public Sub New(ByVal runtimeValues As RuntimeParameterValueCollection)
            MyBase.New(runtimeValues)
            Me.CanGoForward = True
        End Sub

        Public Overrides Function GetNextStep() As WizardStepBase
            Return Me.Parent.GetFirstStep(Of IntroStep).GetDocumentStep
        End Function
    End Class

    ''' <summary>
    ''' Common base of the four document steps. It supplies the optional template field, the
    ''' GUID-as-text option, helpers that start and release COM objects, and the per-application
    ''' limits MaxSqlStatementLength and ForcedSqlStatementStyles, which GetSqlStatement and
    ''' FinishStep read. Subclasses implement CreateDocument, ApplicationName and InfoText, and
    ''' FinishStep follows unless a subclass overrides that.
    ''' </summary>
    Private MustInherit Class DocumentStepBase
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Parameters")
            Me.CanGoForward = True
        End Sub

        Private myTemplateField As FileNameField

        Private myReturnGuidsAsTextField As BooleanField
        ''' <summary>
        ''' The GUID option is added here in the base class, in CompleteInitialization and not in
        ''' InitializeStep, so every document step has it without adding it itself.
        ''' </summary>
        Public Overrides Sub CompleteInitialization()
            Me.myReturnGuidsAsTextField = New BooleanField("ReturnGuidsAsText", False)
            Me.myReturnGuidsAsTextField.FriendlyName = "GUID-Schlüsselfelder als Text ausgeben"
            Me.myReturnGuidsAsTextField.Description = "Dieses Feld wird nur für spezielle Export-Szenarien benötigt, um Primär- und Fremdschlüsselfelder der Datenbank so nach Microsoft Excel auszugeben, dass ihre GUID als Zeichenfolge dargestellt wird."
            Me.Data.Add(Me.myReturnGuidsAsTextField)
        End Sub

        ''' <summary>
        ''' Falls back to False when the field holds no typed value. The Excel and Word steps turn
        ''' True into SqlStatementStyles.ReturnGuidsAsText.
        ''' </summary>
        Public ReadOnly Property ReturnGuidsAsText() As Boolean
            Get
                Return Me.FieldValueTyped(Of Boolean)(Me.myReturnGuidsAsTextField, False)
            End Get
        End Property

        ''' <summary>
        ''' The template picker is added only for a new document. With an existing document
        ''' myTemplateField stays Nothing, so Template may only be read on paths already guarded by
        ''' CreateNewDocument, as InfoText, LaunchExcel and the Word CreateDocument methods do.
        ''' </summary>
        Protected Sub AddTemplateField(ByVal fileType As String, ByVal friendlyFileType As String, ByVal friendlyName As String)
            If Me.CreateNewDocument Then
                Me.myTemplateField = New FileNameField("Template", True, fileType, friendlyFileType, True)
                Me.myTemplateField.FriendlyName = friendlyName
                Me.Data.Add(Me.myTemplateField)
            End If
        End Sub

        ''' <summary>
        ''' An empty string means no template. Callers then use a blank workbook or Word's Normal
        ''' template.
        ''' </summary>
        Protected ReadOnly Property Template() As String
            Get
                Return Me.FieldValue(myTemplateField).ToString
            End Get
        End Property

        ''' <summary>
        ''' Read from DocumentSelectionStep on each access; the value is not cached in this step.
        ''' </summary>
        Protected ReadOnly Property CreateNewDocument() As Boolean
            Get
                Return Me.Parent.GetFirstStep(Of DocumentSelectionStep).CreateNewDocument
            End Get
        End Property

        ''' <summary>
        ''' First tries to attach to a running instance of progId. If that fails, a new instance is
        ''' started only when a new document is wanted. For an existing document the application
        ''' must already be running, so a WizardException carrying the original error is thrown
        ''' instead.
        ''' </summary>
        Protected Function LaunchApplication(ByVal progId As String) As Object
            Dim application As Object = Nothing
            Try
                application = GetObject(, progId)
            Catch ex As Exception
                If Me.CreateNewDocument Then
                    Try
                        application = CreateObject(progId)
                    Catch ex2 As Exception
                        ' A failed start is also wrapped in a WizardException, whose message
                        ' includes ApplicationName and the COM error text.
                        Throw New WizardException(String.Format(CultureInfo.CurrentCulture, "{0} konnte nicht gestartet werden.{1}{1}Bitte stellen Sie sicher, dass {0} installiert ist. Sie können auch versuchen, {0} selbst zu starten, und die Live-Verknüpfung erneut fertig zu stellen.{1}{1}Die genaue Fehlermeldung lautet: {2}", Me.ApplicationName, Environment.NewLine, ex2.Message), ex2)
                    End Try
                Else
                    Throw New WizardException(String.Format(CultureInfo.CurrentCulture, "{0} konnte nicht angesprochen werden.{1}{1}Bitte stellen Sie sicher, dass {0} gestartet und ein Dokument darin geöffnet ist.{1}{1}Die genaue Fehlermeldung lautet: {2}", Me.ApplicationName, Environment.NewLine, ex.Message), ex)
                End If
            End Try

            ' The late-bound Visible assignment needs an automation object. A Nothing result is
            ' returned unchanged.
            If Not (application Is Nothing) Then
                application.Visible = True
            End If

            Return application
        End Function

        ''' <summary>
        ''' Releases the runtime callable wrapper only for real COM objects. Nothing and ordinary
        ''' .NET objects are skipped, so callers can pass variables that were never assigned.
        ''' </summary>
        Protected Sub ReleaseComObject(ByVal comObject As Object)
            If Not (comObject Is Nothing) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(comObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(comObject)
        End Sub

        ''' <summary>
        ''' Default successor. ExcelPivotTableStep overrides it to insert SummableFieldsStep.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return New FinishStep
        End Function

        Public MustOverride Sub CreateDocument(ByVal args As DocumentCreationArguments)

        Public MustOverride ReadOnly Property ApplicationName() As String

        Public MustOverride ReadOnly Property InfoText() As String

        ''' <summary>
        ''' Integer.MaxValue means FinishStep's length check always passes. The Word steps lower
        ''' this limit.
        ''' </summary>
        Public Overridable ReadOnly Property MaxSqlStatementLength As Integer
            Get
                Return Integer.MaxValue
            End Get
        End Property

        ''' <summary>
        ''' No forced styles by default. GetSqlStatement ORs this value with the ASCII suffix style.
        ''' </summary>
        Public Overridable ReadOnly Property ForcedSqlStatementStyles As SqlStatementStyles
            Get
                Return 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the Excel settings shared by the table and pivot steps: template, refresh interval,
    ''' background refresh and refresh on open. Also holds the code that starts Excel and picks the
    ''' target cell.
    ''' </summary>
    Private MustInherit Class ExcelDocumentStepBase
        Inherits DocumentStepBase
        Private myBackgroundQueryField As BooleanField
        Private myRefreshOnFileOpenField As BooleanField
        Private myRefreshPeriodField As IntegerField

        Public Overrides ReadOnly Property ApplicationName() As String
            Get
                Return "Microsoft Excel"
            End Get
        End Property

        Protected Sub New()
            Me.FriendlyName = "Excel-Einstellungen"
            Me.Description = "Bitte wählen Sie, wie die Live-Verknüpfung erstellt werden soll:"
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            ' Adds the Excel template picker; nothing is added when the existing document is used.
            Me.AddTemplateField("*.xlt*", "Vorlagen", "Vorlage (leer = leere Standarddatei)")

            ' Accepts 1 to 9999 minutes. An empty field disables periodic refresh, as
            ' RefreshPeriod shows.
            Me.myRefreshPeriodField = New IntegerField("RefreshPeriod", True, 1, 9999)
            Me.myRefreshPeriodField.FriendlyName = "Alle x Minuten aktualisieren (leer = nicht)"
            Me.Data.Add(Me.myRefreshPeriodField)

            Me.myBackgroundQueryField = New BooleanField("BackgroundQuery", True)
            Me.myBackgroundQueryField.FriendlyName = "Aktualisieren im Hintergrund"
            Me.Data.Add(Me.myBackgroundQueryField)

            Me.myRefreshOnFileOpenField = New BooleanField("RefreshOnFileOpen", True)
            Me.myRefreshOnFileOpenField.FriendlyName = "Bei jedem Öffnen automatisch aktualisieren"
            Me.Data.Add(Me.myRefreshOnFileOpenField)
        End Sub

        Public ReadOnly Property RefreshOnFileOpenField() As BooleanField
            Get
                Return Me.myRefreshOnFileOpenField
            End Get
        End Property

        Public ReadOnly Property BackgroundQuery() As Boolean
            Get
                Return Me.FieldValue(Me.myBackgroundQueryField)
            End Get
        End Property

        Public ReadOnly Property RefreshOnFileOpen() As Boolean
            Get
                Return Me.FieldValue(Me.myRefreshOnFileOpenField)
            End Get
        End Property

        Public ReadOnly Property RefreshPeriod() As Integer
            Get
                Dim periodValue As Object = Me.FieldValue(Me.myRefreshPeriodField)
                ' Nothing or DBNull, i.e. an empty field, becomes 0. CreateDocument sets
                ' RefreshPeriod on Excel only when the value is above 0, so for 0 that property is
                ' left untouched.
                If (periodValue Is Nothing) OrElse Convert.IsDBNull(periodValue) Then Return 0 Else Return CInt(periodValue)
            End Get
        End Property

        ''' <summary>
        ''' Summary for FinishStep, built from the same properties CreateDocument uses. It says
        ''' where the data goes (a new file, optionally from a template, or the active cell) and
        ''' whether it refreshes on open.
        ''' </summary>
        Public Overrides ReadOnly Property InfoText() As String
            Get
                Dim infoTextBuilder As New System.Text.StringBuilder

                If Me.CreateNewDocument Then
                    infoTextBuilder.Append("Es wird eine neue Microsoft-Excel-Datei erzeugt. ")
                    If Me.Template.Length = 0 Then infoTextBuilder.Append("Die Datei basiert auf einer normalen leeren Tabelle. ") _
                    Else infoTextBuilder.Append("Die Datei basiert auf der Vorlage '").Append(Me.Template).Append("'. ")
                Else
                    infoTextBuilder.Append("Die Abfrage wird an der aktuelle Zelle der bereits geöffneten Datei erstellt. ")
                End If

                If Me.RefreshOnFileOpen Then
                    infoTextBuilder.Append("Beim erneuten Öffnen der Datei werden die Daten automatisch frisch abgefragt und aktualisiert.")
                Else
                    infoTextBuilder.Append("Die Daten werden nur einmalig gelesen und nicht automatisch aktualisiert.")
                End If

                Return infoTextBuilder.ToString
            End Get
        End Property

        ''' <summary>
        ''' The ByRef parameters are assigned one after another. If a later Excel call fails, the
        ''' caller's Finally block can still release the objects already obtained.
        ''' </summary>
        Protected Sub LaunchExcel(ByRef excel As Object, ByRef workbook As Object, ByRef sheet As Object, ByRef cell As Object)
            excel = Me.LaunchApplication("Excel.Application")

            If Me.CreateNewDocument Then
                ' A new workbook is created from the template, or blank when Template is empty.
                ' Its first sheet is renamed "Daten", and the data starts at cell A1.
                If Me.Template.Length = 0 Then workbook = excel.Workbooks.Add() _
                Else workbook = excel.Workbooks.Add(Me.Template)

                sheet = workbook.Sheets(1)
                sheet.Name = "Daten"
                cell = sheet.cells(1, 1)
            Else
                ' With an existing document the active workbook, sheet and cell are used, so the
                ' query lands at whatever cell the user selected.
                workbook = excel.ActiveWorkbook
                sheet = excel.ActiveSheet
                cell = excel.ActiveCell
            End If
        End Sub

        ''' <summary>
        ''' A new GUID is appended to the application name, so repeated live links in one workbook
        ''' get distinct query table, pivot table and connection names.
        ''' </summary>
        Protected Function GetUniqueDataRegionName() As String
            Dim appName As String = MiraRex.ApplicationCreator.DefaultObjects.ApplicationDescription.Name

            Return appName & " Ad-hoc-Abfrage " & Guid.NewGuid.ToString
        End Function

        ''' <summary>
        ''' Excel adds a style only when GUIDs as text are requested. The Word base, by contrast,
        ''' always forces one of two styles.
        ''' </summary>
        Public Overrides ReadOnly Property ForcedSqlStatementStyles() As SqlStatementStyles
            Get
                If Me.ReturnGuidsAsText Then Return SqlStatementStyles.ReturnGuidsAsText _
                Else Return 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Puts the query result into a refreshable Excel query table. It can also format columns from
    ''' the field definitions and hide raw value columns.
    ''' </summary>
    Private Class ExcelTableDocumentStep
        Inherits ExcelDocumentStepBase
        Private myClearDataOnSave As BooleanField

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.myClearDataOnSave = New BooleanField("ClearDataOnSave", False)
            Me.myClearDataOnSave.FriendlyName = "Daten beim Speichern entfernen (Datenschutz)"
            Me.Data.Add(Me.myClearDataOnSave)

            Me.myFormatCellsField = New BooleanField("FormatCells", True)
            Me.myFormatCellsField.FriendlyName = "Zahlenformate festlegen"
            Me.Data.Add(Me.myFormatCellsField)
        End Sub

        Public ReadOnly Property ClearDataOnSave() As Boolean
            Get
                Return Me.FieldValue(Me.myClearDataOnSave)
            End Get
        End Property

        Private myFormatCellsField As BooleanField

        Public ReadOnly Property FormatCells() As Boolean
            Get
                Return Me.FieldValue(Me.myFormatCellsField)
            End Get
        End Property

        ''' <summary>
        ''' Adds a cross-field rule after the base checks pass: data removal on save is allowed only
        ''' together with refresh on open. CreateDocument turns SaveData off for that option, so
        ''' without refresh on open the saved file would reopen without data and never fetch any.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then

                ' Both operands are always evaluated. On a conflict the error is shown and the
                ' method falls through to return False, so the wizard stays on this step.
                If Me.ClearDataOnSave And Not Me.RefreshOnFileOpen Then
                    Me.DisplayErrorMessage(String.Format(CultureInfo.CurrentCulture, "Die Option '{0}' kann nur gewählt werden, wenn auch '{1}' gewählt wurde.", Me.myClearDataOnSave.FriendlyName, Me.RefreshOnFileOpenField.FriendlyName))
                Else
                    Return True
                End If

            End If

            Return False
        End Function

        ''' <summary>
        ''' Walks the header row from the first data column to the right and compares each header
        ''' text with every output field. Example: for output fields "Kunde" (readable) and "Status"
        ''' (not readable) and headers "Kunde", "Status", "Status₂", the "Kunde" and "Status₂"
        ''' columns get number format and alignment, while "Status" is hidden.
        ''' </summary>
        Private Sub FormatExcelCells(ByVal query As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition, ByVal sheet As Object, ByVal columnOffset As Integer, ByVal headerRow As Integer)
            Dim outputFields As OutputFieldCollection = query.GetOutputFields

            ' columnOffset is the zero-based offset of the query table's first column and
            ' headerRow is the target cell's row, so the scan starts at the target cell.
            Dim column As Integer = 1 + columnOffset
            While True
                Dim cell As Object = sheet.Cells(headerRow, column)
                Dim value As Object = cell.Value

                ' Either stop condition ends the whole method, so a blank or non-text header cell
                ' ends the scan even if more columns follow.
                If value Is Nothing Then Exit Sub

                Dim valueAsText = TryCast(value, String)

                If String.IsNullOrEmpty(valueAsText) Then Exit Sub

                For Each outputField As MiraRex.ApplicationCreator.AdHocAnalysis.FieldInfo In outputFields
                    Dim displayAliasName As String = outputField.AliasName
                    Dim computedFieldDefinition As Field = outputField.GetComputedFieldDefinition

                    ' A field whose stored value is not human readable has two columns. The raw
                    ' one under its plain alias is hidden, unless GUIDs are requested as text and
                    ' the field is a GuidField. The readable companion's header carries the "₂"
                    ' suffix.
                    If Not computedFieldDefinition.IsValueHumanReadable Then
                        If outputField.AliasName = valueAsText AndAlso (Not Me.ReturnGuidsAsText OrElse Not TypeOf computedFieldDefinition Is GuidField) Then
                            sheet.Columns(column).Hidden = True
                        End If

                        displayAliasName &= "₂"
                    End If

                    ' Only the matching column, either the plain alias or the suffixed companion,
                    ' gets the field's Office number format and alignment. A field marked
                    ' invisible is hidden as well.
                    If displayAliasName = valueAsText Then
                        Dim c As Object = sheet.Columns(column)
                        Try
                            ' Excel may reject the format string. The COMException is logged, the
                            ' column keeps its previous format, and alignment is still applied.
                            c.NumberFormat = computedFieldDefinition.MicrosoftOfficeFormatString
                        Catch exCom As System.Runtime.InteropServices.COMException
                            MiraRex.Utilities.Logging.Log(exCom)
                        End Try

                        Select Case computedFieldDefinition.Alignment
                            Case FieldAlignment.Left : c.HorizontalAlignment = -4131 'xlLeft
                            Case FieldAlignment.Center : c.HorizontalAlignment = -4108 'xlCenter
                            Case FieldAlignment.Right : c.HorizontalAlignment = -4152 'xlRight
                        End Select

                        If Not outputField.Visible Then c.Hidden = True
                    End If
                Next

                column += 1
            End While
        End Sub

        ''' <summary>
        ''' Creates a query table at the target cell, refreshes it once, optionally formats the
        ''' columns and freezes the header row. Finally releases the COM references in reverse order
        ''' of acquisition, also after a failure.
        ''' </summary>
        Public Overrides Sub CreateDocument(ByVal args As DocumentCreationArguments)
            Dim excel As Object = Nothing
            Dim workbook As Object = Nothing
            Dim sheet As Object = Nothing
            Dim cell As Object = Nothing

            Try
                Me.LaunchExcel(excel, workbook, sheet, cell)
                ' QueryTables.Add receives the OLEDB-prefixed connection, the destination cell and
                ' the SQL. The With block holds the returned query table for all the settings
                ' below.
                With sheet.QueryTables.Add(args.ConnectionStringWithOledbPrefix, cell, args.SqlStatement)
                    ' Background refresh is suppressed when formatting is wanted, so Refresh
                    ' finishes before FormatExcelCells reads the header row.
                    .BackgroundQuery = Me.BackgroundQuery And Not Me.FormatCells
                    .FillAdjacentFormulas = True
                    .RefreshOnFileOpen = Me.RefreshOnFileOpen
                    ' SaveData is the inverse of ClearDataOnSave, and CommitStep allows that
                    ' option only together with refresh on open.
                    .SaveData = Not Me.ClearDataOnSave

                    If Me.RefreshPeriod > 0 Then .RefreshPeriod = Me.RefreshPeriod

                    .Name = Me.GetUniqueDataRegionName()

                    ' Fetches the data now, which also writes the header row that formatting and
                    ' the pane freeze depend on.
                    .Refresh()

                    ' The offset is cell.Column - 1 and the header row is cell.Row. A target at
                    ' C5, for example, gives offset 2 and header row 5. After formatting, the
                    ' user's background setting is applied to the query table.
                    If Me.FormatCells Then
                        Me.FormatExcelCells(args.Query, sheet, cell.Column - 1, cell.Row)
                        If Me.BackgroundQuery Then .BackgroundQuery = Me.BackgroundQuery
                    End If

                    ' Selects the cell just below the first header cell and freezes panes there,
                    ' so the header row stays visible while scrolling. A window that is already
                    ' frozen is left alone.
                    If Not (excel.ActiveWindow.FreezePanes) Then
                        sheet.Cells(cell.row + 1, cell.column).Select()
                        excel.ActiveWindow.FreezePanes = True
                    End If
                End With
            Finally
                Me.ReleaseComObject(cell)
                Me.ReleaseComObject(sheet)
                Me.ReleaseComObject(workbook)
                Me.ReleaseComObject(excel)

                cell = Nothing
                sheet = Nothing
                workbook = Nothing
                excel = Nothing
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Creates an Excel pivot table backed by an external OLE DB source with the query's SQL,
    ''' optionally with a pivot chart. Numeric or counted fields can be chosen on SummableFieldsStep
    ''' to become formatted sum data fields.
    ''' </summary>
    Private Class ExcelPivotTableStep
        Inherits ExcelDocumentStepBase
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.myCreateChartField = New BooleanField("CreateChart")
            Me.myCreateChartField.FriendlyName = "Pivot-Diagramm hinzufügen"
            Me.Data.Add(Me.myCreateChartField)

            ' Collects the output fields that support statistical computations or use a Count
            ' group calculation. They become the choices on SummableFieldsStep, and an empty
            ' collection skips that step.
            For Each outputField As MiraRex.ApplicationCreator.AdHocAnalysis.FieldInfo In CType(Me.Parent, AdHocAnalysisLiveLinkWizard).Query.GetOutputFields
                If outputField.SupportsStatisticalComputations OrElse outputField.GroupCalculation = AdHocAnalysis.FieldInfo.GroupCalculationType.Count Then
                    Me.myFormattableOutputFields.Add(outputField)
                End If
            Next
        End Sub

        Private myCreateChartField As BooleanField

        Public ReadOnly Property CreateChart() As Boolean
            Get
                Return Me.FieldValue(Me.myCreateChartField)
            End Get
        End Property

        ''' <summary>
        ''' Adds one sum data field per checked entry of SummableFieldsStep. It uses each field's
        ''' alias at document-creation time, so the name matches the column names of the SQL
        ''' produced in DoWork.
        ''' </summary>
        Private Sub AddAndFormatSummableFields(ByVal pivotTable As Object, ByVal pivotChart As Object)
            Dim colChooser As SummableFieldsStep = Me.Parent.GetFirstStep(Of SummableFieldsStep)()

            ' The step is absent when no formattable fields exist, and then no data fields are
            ' added.
            If colChooser Is Nothing Then Exit Sub

            For Each pair As TextBooleanPair In colChooser.Data
                Dim summableField As SummableField = DirectCast(pair, SummableField)
                If summableField.Checked Then
                    Dim aliasName As String = summableField.FieldInfo.AliasName
                    Dim computedFieldDefinition As Field = summableField.FieldInfo.GetComputedFieldDefinition

                    ' A non-readable field is addressed through its suffixed companion column, the
                    ' same naming that FormatExcelCells matches.
                    If Not computedFieldDefinition.IsValueHumanReadable Then aliasName &= "₂"

                    Try
                        ' AddDataField receives the pivot field, the caption "Summe von <alias>"
                        ' and a function constant. The number format is then set on the data field
                        ' it returns.
                        pivotTable.AddDataField(pivotTable.PivotFields(aliasName), ("Summe von " & aliasName), -4157).NumberFormat = computedFieldDefinition.MicrosoftOfficeFormatString

                    Catch ex As System.Runtime.InteropServices.COMException
                        ' Keine passende Formatierung gefunden
                        MiraRex.Utilities.Logging.Log(ex)
                    End Try
                End If
            Next

            ' Selecting the chart last leaves it as the active object when a chart was requested.
            If Not (pivotChart Is Nothing) Then pivotChart.Select()
        End Sub

        ''' <summary>
        ''' Builds the pivot cache and table through one of two Excel object models and applies the
        ''' refresh settings to the object that holds them. Then adds the sum fields and releases
        ''' the COM variables in Finally.
        ''' </summary>
        Public Overrides Sub CreateDocument(ByVal args As DocumentCreationArguments)
            Dim excel As Object = Nothing
            Dim workbook As Object = Nothing
            Dim sheet As Object = Nothing
            Dim cell As Object = Nothing
            Dim connection As Object = Nothing
            Dim pivotTable As Object = Nothing
            Dim chart As Object = Nothing
            Dim oledbConnection As Object = Nothing

            Try
                Me.LaunchExcel(excel, workbook, sheet, cell)

                ' excel.Version is a dotted string, parsed into a Version so that only the major
                ' number is compared.
                Dim excelVersion As New Version(excel.Version)

                ' Major versions below 12 configure a pivot cache directly with the connection,
                ' command type and SQL, then create the table from it. In this branch the cache
                ' itself holds the refresh settings.
                If excelVersion.Major < 12 Then
                    Dim pivotCache As Object = workbook.PivotCaches.Add(SourceType:=2) 'xlExternal
                    With pivotCache
                        .Connection = args.ConnectionStringWithOledbPrefix
                        .CommandType = 2
                        .CommandText = args.SqlStatement
                        pivotTable = .CreatePivotTable(TableDestination:=cell, TableName:=Me.GetUniqueDataRegionName(), DefaultVersion:=-1) 'xlPivotTableVersionCurrent
                    End With
                    oledbConnection = pivotCache
                Else
                    ' Newer versions create a named workbook connection that carries the SQL and
                    ' build the pivot cache from it. The refresh settings then sit on that
                    ' connection's OLEDBConnection object.
                    connection = workbook.Connections.Add(Me.GetUniqueDataRegionName(), "", args.ConnectionStringWithOledbPrefix, args.SqlStatement, 2) 'xlCmdSql

                    pivotTable = workbook.PivotCaches.Create(SourceType:=2, SourceData:=connection).CreatePivotTable(TableDestination:=cell) 'xlExternal
                    oledbConnection = connection.OledbConnection
                End If

                ' Runs after the pivot table exists. When no chart is requested, chart stays
                ' Nothing, which AddAndFormatSummableFields checks.
                If Me.CreateChart Then chart = workbook.Charts.Add()

                ' The refresh settings go to whichever object the version branch stored in
                ' oledbConnection. As in the table step, a period of 0 leaves RefreshPeriod
                ' untouched.
                With oledbConnection
                    .BackgroundQuery = Me.BackgroundQuery
                    .RefreshOnFileOpen = Me.RefreshOnFileOpen

                    If Me.RefreshPeriod > 0 Then .RefreshPeriod = Me.RefreshPeriod

                    Me.AddAndFormatSummableFields(pivotTable, chart)
                End With


            Finally
                ' ReleaseComObject skips the variables left Nothing by the branch not taken or by
                ' an early failure.
                Me.ReleaseComObject(oledbConnection)
                Me.ReleaseComObject(chart)
                Me.ReleaseComObject(pivotTable)
                Me.ReleaseComObject(connection)
                Me.ReleaseComObject(cell)
                Me.ReleaseComObject(sheet)
                Me.ReleaseComObject(workbook)
                Me.ReleaseComObject(excel)

                oledbConnection = Nothing
                chart = Nothing
                pivotTable = Nothing
                connection = Nothing
                cell = Nothing
                sheet = Nothing
                workbook = Nothing
                excel = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Filled in InitializeStep and read by GetNextStep and SummableFieldsStep.
        ''' </summary>
        Private myFormattableOutputFields As New OutputFieldCollection

        Public ReadOnly Property FormattableOutputFields() As OutputFieldCollection
            Get
                Return Me.myFormattableOutputFields
            End Get
        End Property

        ''' <summary>
        ''' SummableFieldsStep is inserted only when at least one formattable field exists;
        ''' otherwise the base returns FinishStep.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            If Me.FormattableOutputFields.Count > 0 Then Return New SummableFieldsStep _
            Else Return MyBase.GetNextStep()
        End Function
    End Class

    ''' <summary>
    ''' Checkbox entry for SummableFieldsStep that keeps the FieldInfo it was built from. Its text
    ''' is the alias the field had when the entry was created.
    ''' </summary>
    Private Class SummableField
        Inherits TextBooleanPair

        Private myFieldInfo As AdHocAnalysis.FieldInfo

        Public Sub New(ByVal fieldInfo As MiraRex.ApplicationCreator.AdHocAnalysis.FieldInfo)
            MyBase.New(fieldInfo.AliasName)
            Me.myFieldInfo = fieldInfo
        End Sub

        Public ReadOnly Property FieldInfo() As AdHocAnalysis.FieldInfo
            Get
                Return Me.myFieldInfo
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Lists the formattable output fields of ExcelPivotTableStep as checkboxes.
    ''' AddAndFormatSummableFields later reads which ones are checked.
    ''' </summary>
    Private Class SummableFieldsStep
        Inherits CheckableStringCollectionWizardStep

        Public Sub New()
            MyBase.New("ChooseFormattableFields")
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            Me.FriendlyName = "Summierbare Felder"
            Me.Description = "Bitte wählen Sie die Felder, deren Summen fertig formatiert in den Datenbereich der Pivottabelle übernommen werden sollen:"
            ' Friendly aliases are set first so that the checkbox texts show readable names. The
            ' names used for the pivot fields are read again from FieldInfo when the document is
            ' created.
            CType(Me.Parent, AdHocAnalysisLiveLinkWizard).Query.SetFriendlyAliasNamesForOutputFields()

            Dim isFirstEntry As Boolean = True

            For Each outputField As MiraRex.ApplicationCreator.AdHocAnalysis.FieldInfo In Me.Parent.GetFirstStep(Of ExcelPivotTableStep)().FormattableOutputFields
                ' Only the first field starts checked; with three fields, for example, the entries
                ' start as checked, unchecked, unchecked.
                Me.Data.Add(New SummableField(outputField) With {.Checked = isFirstEntry})

                isFirstEntry = False
            Next

            Me.CanGoForward = True
        End Sub

        ''' <summary>
        ''' Always continues to FinishStep.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return New FinishStep
        End Function
    End Class

    ''' <summary>
    ''' Holds the Word state shared by both Word steps: the document template, the SQL split into
    ''' two parts, a temporary .odc file path and the Word application object that CreateDocument
    ''' must release.
    ''' </summary>
    Private MustInherit Class WordDocumentStepBase
        Inherits DocumentStepBase
        Protected Sub New()
        End Sub

        Public Overrides ReadOnly Property ApplicationName() As String
            Get
                Return "Microsoft Word"
            End Get
        End Property

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.AddTemplateField("*.dot*", "Dokumentvorlage", "Dokumentvorlage (leer = 'Normal')")
        End Sub

        Private mySqlPart1 As String = String.Empty
        Private mySqlPart2 As String = String.Empty
        Private myTempOdcFileName As String = String.Empty

        ''' <summary>
        ''' Must run at the start of CreateDocument. It fills SqlPart1, SqlPart2 and TempOdcFileName
        ''' and starts or attaches to Word, so the Word property is set only after this call.
        ''' </summary>
        Protected Sub PrepareDocumentCreation(ByVal args As DocumentCreationArguments)
            If args Is Nothing Then Throw New ArgumentNullException("args")

            ' Example: a 600-character statement gives part 1 with the first 255 characters and
            ' part 2 with the remaining 345. A statement of 255 characters or fewer leaves part 2
            ' empty.
            If args.SqlStatement.Length > 255 Then
                Me.mySqlPart1 = args.SqlStatement.Substring(0, 255)
                Me.mySqlPart2 = args.SqlStatement.Substring(255)
            Else
                Me.mySqlPart1 = args.SqlStatement
                Me.mySqlPart2 = String.Empty
            End If

            ' GetTempFileName creates an empty .tmp file and returns its path. Appending ".odc"
            ' gives a different path, and the StreamWriter below creates an empty file there.
            Me.myTempOdcFileName = Path.GetTempFileName & ".odc"

            Using writer As New StreamWriter(Me.myTempOdcFileName)
            End Using

            ' Word is started last, after the SQL parts and the .odc file are prepared.
            Me.myWord = Me.LaunchApplication("Word.Application")
        End Sub

        Private myWord As Object

        Protected Property Word() As Object
            Get
                Return Me.myWord
            End Get
            Set(ByVal value As Object)
                Me.myWord = value
            End Set
        End Property

        Protected ReadOnly Property SqlPart1() As String
            Get
                Return Me.mySqlPart1
            End Get
        End Property

        Protected ReadOnly Property SqlPart2() As String
            Get
                Return Me.mySqlPart2
            End Get
        End Property

        Protected ReadOnly Property TempOdcFileName() As String
            Get
                Return Me.myTempOdcFileName
            End Get
        End Property

        ''' <summary>
        ''' Word always gets exactly one forced style: GUIDs as text when requested, otherwise
        ''' NoLargeNumbers. The two are alternatives and are never combined here.
        ''' </summary>
        Public Overrides ReadOnly Property ForcedSqlStatementStyles() As SqlStatementStyles
            Get
                If Me.ReturnGuidsAsText Then Return SqlStatementStyles.ReturnGuidsAsText _
                Else Return SqlStatementStyles.NoLargeNumbers
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Attaches the query as the mail merge data source of a new or the active Word document, using
    ''' the main document type chosen on this page.
    ''' </summary>
    Private Class WordMailMergeDocumentStep
        Inherits WordDocumentStepBase

        Public Sub New()
            Me.FriendlyName = "Word-Einstellungen"
            Me.Description = "Bitte wählen Sie, was für ein Dokument erzeugt werden soll:"
        End Sub

        ''' <summary>
        ''' FinishStep compares the SQL length against this value.
        ''' </summary>
        Public Overrides ReadOnly Property MaxSqlStatementLength() As Integer
            Get
                Return 255
            End Get
        End Property

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.myDocumentType = New EnumerationField("DocumentType", False)
            Me.myDocumentType.FriendlyName = "Art des Dokuments"

            With Me.myDocumentType.Entries
                .Add("WdFormLetters", "Serienbrief").SetDefault()
                .Add("WdMailingLabels", "Adressetiketten")
                .Add("WdEnvelopes", "Umschläge")
                .Add("WdCatalog", "Katalog/Verzeichnis/Liste")
                .Add("WdEMail", "Serien-E-Mail (falls von Ihrem System unterstützt)")
                .Add("WdFax", "Serienfax (falls von Ihrem System unterstützt)")
            End With

            Me.Data.Add(Me.myDocumentType)
        End Sub

        Private myDocumentType As EnumerationField

        ''' <summary>
        ''' The selected entry's index is passed straight to MailMerge.MainDocumentType, so the
        ''' order of the entries above decides the value Word receives.
        ''' </summary>
        Public ReadOnly Property DocumentTypeValue() As Integer
            Get
                Return CInt(Me.FieldValue(Me.myDocumentType))
            End Get
        End Property

        Public Overrides ReadOnly Property InfoText() As String
            Get
                Dim result As New System.Text.StringBuilder

                If Me.CreateNewDocument Then
                    result.Append("Es wird ein neues Microsoft-Word-Dokument angelegt (")
                    ' The same index picks the entry whose friendly name appears in the summary.
                    result.Append(Me.myDocumentType.Entries(Me.DocumentTypeValue).FriendlyName)
                    result.Append(") auf Basis der Dokumentvorlage '")
                    If Me.Template.Length = 0 Then result.Append("Normal") _
                    Else result.Append(Me.Template)
                    result.Append("' erstellt.")
                Else
                    result.Append("Die Abfrage wird im aktuell geöffneten Word-Dokument erstellt.")
                End If

                Return result.ToString
            End Get
        End Property

        ''' <summary>
        ''' Prepares the SQL parts, the .odc file and Word, opens or creates the document, sets the
        ''' main document type and opens the data source. Finally releases the document and Word and
        ''' resets the Word property to Nothing.
        ''' </summary>
        Public Overrides Sub CreateDocument(ByVal args As DocumentCreationArguments)
            Dim document As Object = Nothing
            Try
                Me.PrepareDocumentCreation(args)

                If Me.CreateNewDocument Then
                    If Me.Template.Length = 0 Then document = Me.Word.Documents.Add() _
                    Else document = Me.Word.Documents.Add(Me.Template)
                Else
                    document = Me.Word.ActiveDocument
                End If

                document.MailMerge.MainDocumentType = Me.DocumentTypeValue
                ' The temporary .odc file serves as the data source name, while the plain
                ' connection string (without "OLEDB;") and both SQL parts are passed explicitly.
                ' LinkToSource is True so the document stays tied to the database query.
                document.MailMerge.OpenDataSource(Name:=Me.TempOdcFileName, ConfirmConversions:=False, ReadOnly:=False, LinkToSource:=True, AddToRecentFiles:=False, PasswordDocument:="", PasswordTemplate:="", WritePasswordDocument:="", WritePasswordTemplate:="", Revert:=False, Format:=0, Connection:=args.ConnectionStringWithoutOledbPrefix, SQLStatement:=Me.SqlPart1, SQLStatement1:=Me.SqlPart2, SubType:=0)
            Finally
                Me.ReleaseComObject(document)
                Me.ReleaseComObject(Me.Word)
                document = Nothing
                Me.Word = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Adds MaximumLength255 on top of the Word base style, in line with the 255 returned by
        ''' MaxSqlStatementLength.
        ''' </summary>
        Public Overrides ReadOnly Property ForcedSqlStatementStyles() As SqlStatementStyles
            Get
                Return MyBase.ForcedSqlStatementStyles Or SqlStatementStyles.MaximumLength255
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Inserts a Word field that renders the query result as a table, at the start of a new
    ''' document or at the current selection. Header row, table format and format options come from
    ''' this step.
    ''' </summary>
    Private Class WordTableDocumentStep
        Inherits WordDocumentStepBase

        Public Sub New()
            Me.FriendlyName = "Word-Tabelle"
            Me.Description = "Bitte wählen Sie, wie die tabellarische Aufstellung angelegt werden soll:"
        End Sub

        ''' <summary>
        ''' The length limit FinishStep checks for this step.
        ''' </summary>
        Public Overrides ReadOnly Property MaxSqlStatementLength() As Integer
            Get
                Return 510
            End Get
        End Property

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.myAutoRefreshField = New BooleanField("AutoRefresh", True)
            Me.myAutoRefreshField.FriendlyName = "Automatisch aktualisieren"
            Me.Data.Add(Me.myAutoRefreshField)

            Me.myIncludeFieldsField = New BooleanField("IncludeFields", True)
            Me.myIncludeFieldsField.FriendlyName = "Feldnamen-Überschriftszeile"
            Me.Data.Add(Me.myIncludeFieldsField)

            Me.myFormatField = New EnumerationField("Format", False)

            With Me.myFormatField.Entries
                .Add("WdTableFormatNone", "Keine Formatierung").SetDefault()
                .Add("WdTableFormatSimple1", "Einfach 1")
                .Add("WdTableFormatSimple2", "Einfach 2")
                .Add("WdTableFormatSimple3", "Einfach 3")
                .Add("WdTableFormatClassic1", "Klassisch 1")
                .Add("WdTableFormatClassic2", "Klassisch 2")
                .Add("WdTableFormatClassic3", "Klassisch 3")
                .Add("WdTableFormatClassic4", "Klassisch 4")
                .Add("WdTableFormatColorful1", "Farbig 1")
                .Add("WdTableFormatColorful2", "Farbig 2")
                .Add("WdTableFormatColorful3", "Farbig 3")
                .Add("WdTableFormatColumns1", "Spalten 1")
                .Add("WdTableFormatColumns2", "Spalten 2")
                .Add("WdTableFormatColumns3", "Spalten 3")
                .Add("WdTableFormatColumns4", "Spalten 4")
                .Add("WdTableFormatColumns5", "Spalten 5")
                .Add("WdTableFormatGrid1", "Gitternetz 1")
                .Add("WdTableFormatGrid2", "Gitternetz 2")
                .Add("WdTableFormatGrid3", "Gitternetz 3")
                .Add("WdTableFormatGrid4", "Gitternetz 4")
                .Add("WdTableFormatGrid5", "Gitternetz 5")
                .Add("WdTableFormatGrid6", "Gitternetz 6")
                .Add("WdTableFormatGrid7", "Gitternetz 7")
                .Add("WdTableFormatGrid8", "Gitternetz 8")
                .Add("WdTableFormatList1", "Liste 1")
                .Add("WdTableFormatList2", "Liste 2")
                .Add("WdTableFormatList3", "Liste 3")
                .Add("WdTableFormatList4", "Liste 4")
                .Add("WdTableFormatList5", "Liste 5")
                .Add("WdTableFormatList6", "Liste 6")
                .Add("WdTableFormatList7", "Liste 7")
                .Add("WdTableFormatList8", "Liste 8")
                .Add("WdTableFormat3DEffects1", "3D-Effekt 1")
                .Add("WdTableFormat3DEffects2", "3D-Effekt 2")
                .Add("WdTableFormat3DEffects3", "3D-Effekt 3")
                .Add("WdTableFormatContemporary", "Aktuell")
                .Add("WdTableFormatElegant", "Elegant")
                .Add("WdTableFormatProfessional", "Professionell")
                .Add("WdTableFormatSubtle1", "Spezial 1")
                .Add("WdTableFormatSubtle2", "Spezial 2")
                .Add("WdTableFormatWeb1", "Web 1")
                .Add("WdTableFormatWeb2", "Web 2")
                .Add("WdTableFormatWeb3", "Web 3")
            End With

            Me.Data.Add(Me.myFormatField)

            ' Nine options in a fixed order, named "BooleanField0" to "BooleanField8". Each
            ' option's position in myBooleanFields is its bit in Style.
            For Each boolText As String In New String() {"Rahmen", "Schattierung", "Schriftart", "Farbe", "Automatisch anpassen", "Überschriftszeilen", "Letzte Zeile", "Erste Spalte", "Letzte Spalte"}
                Dim field As New BooleanField("BooleanField" & Me.myBooleanFields.Count.ToString(CultureInfo.InvariantCulture), True)
                field.FriendlyName = boolText
                ' Options whose text contains " Zeile" or " Spalte" default to off: "Letzte
                ' Zeile", "Erste Spalte" and "Letzte Spalte". "Überschriftszeilen" has no space
                ' before "zeilen" and therefore defaults to on.
                field.DefaultValue = Not (boolText.Contains(" Zeile") OrElse boolText.Contains(" Spalte"))
                Me.myBooleanFields.Add(field)
                Me.Data.Add(field)
            Next
        End Sub

        Public ReadOnly Property AutoRefresh() As Boolean
            Get
                Return Me.FieldValue(Me.myAutoRefreshField)
            End Get
        End Property

        Public ReadOnly Property IncludeFields() As Boolean
            Get
                Return Me.FieldValue(Me.myIncludeFieldsField)
            End Get
        End Property

        ''' <summary>
        ''' Index of the selected table format. The entry order above decides the number written
        ''' into the \l switch, and index 0 means no format.
        ''' </summary>
        Public ReadOnly Property Format() As Integer
            Get
                Return Me.FieldValue(Me.myFormatField)
            End Get
        End Property

        Private ReadOnly Property FormatOption(ByVal field As BooleanField) As Boolean
            Get
                Return Me.FieldValue(field)
            End Get
        End Property

        ''' <summary>
        ''' Adds 2^i for each checked option at position i. With the defaults (first six on, last
        ''' three off) the value is 1+2+4+8+16+32 = 63; checking "Letzte Spalte" as well adds 256,
        ''' giving 319.
        ''' </summary>
        Public ReadOnly Property Style() As Integer
            Get
                Dim styleValue As Integer = 0
                Dim add As Integer = 1
                For Each item As BooleanField In Me.myBooleanFields
                    If Me.FormatOption(item) Then styleValue += add
                    add *= 2
                Next
                Return styleValue
            End Get
        End Property

        ''' <summary>
        ''' Summary for FinishStep: target, refresh behaviour, header row, table format and the
        ''' checked options separated by commas. Template is read only for a new document.
        ''' </summary>
        Public Overrides ReadOnly Property InfoText() As String
            Get
                Dim result As New Text.StringBuilder
                If Me.CreateNewDocument Then
                    result.Append("Es wird eine neue Microsoft Word-Tabelle auf Basis der Dokumentvorlage '")
                    If Me.Template.Length = 0 Then result.Append("Normal") _
                    Else result.Append(Me.Template)
                    result.Append("' angelegt.")
                Else
                    result.Append("Die Tabelle wird an der aktuell markierten Stelle des bereits geöffneten Word-Dokuments erstellt.")
                End If

                If Me.AutoRefresh Then result.Append(" Die Daten können automatisch aktualisiert werden.") _
                Else result.Append(" Die Daten werden nur einmalig gelesen.")

                If Me.IncludeFields Then result.Append(" Die Feldnamen werden als Überschriftszeile eingefügt.") _
                Else result.Append(" Es wird keine Überschriftszeile aus den Feldnamen gebildet.")

                result.Append(" Die Tabelle erhält folgendes Word-Format: ")
                result.Append(Me.myFormatField.Entries(Me.Format).FriendlyName)

                result.Append(". Die folgenden Formatierungen werden davon übernommen: ")

                Dim isFirstEntry As Boolean = True

                ' isFirstEntry suppresses the separator before the first checked option. With no
                ' option checked, the sentence ends with the period right after the colon and
                ' space.
                For Each boolField As BooleanField In Me.myBooleanFields
                    If Me.FormatOption(boolField) Then
                        If isFirstEntry Then isFirstEntry = False Else result.Append(", ")

                        result.Append(boolField.FriendlyName)
                    End If
                Next

                result.Append("."c)

                Return result.ToString
            End Get
        End Property

        ''' <summary>
        ''' Builds the field code switches: \c connection string, \d data file, \s SQL, optional \h
        ''' for the header row, and for any format other than none \l with the format index and \b
        ''' with the style bits. Example with a header, format 3 and style 63: \c "..." \d "..." \s
        ''' "..." \h \l 3 \b 63.
        ''' </summary>
        Private Function GetFieldText(ByVal args As DocumentCreationArguments, ByVal odcFilePath As String) As String
            Dim result As New System.Text.StringBuilder
            ' http://support.microsoft.com/kb/306022/en-us
            result.Append("\c """)
            ' Backslashes are doubled because Word field code text treats a single backslash as an
            ' escape.
            result.Append(args.ConnectionStringWithoutOledbPrefix.Replace("\", "\\"))
            result.Append(""" \d """)
            result.Append(odcFilePath)
            result.Append(""" \s """)
            ' Quotes in the SQL are doubled so they stay inside the quoted \s argument; SELECT
            ' "a", for example, becomes SELECT ""a"".
            result.Append(args.SqlStatement.Replace("""", """"""))
            result.Append(""""c)

            If Me.IncludeFields Then result.Append(" \h")

            ' With format 0 neither \l nor \b is written, so the nine options then have no effect
            ' on the field.
            If Me.Format <> 0 Then
                result.Append(" \l ")
                result.Append(Me.Format.ToString(CultureInfo.InvariantCulture))
                result.Append(" \b ")
                result.Append(Me.Style.ToString(CultureInfo.InvariantCulture))
            End If

            Return result.ToString
        End Function

        ''' <summary>
        ''' Does the same preparation as the mail merge step, then inserts the field at an insertion
        ''' point at the document start for a new document, or at the current selection range for an
        ''' existing one.
        ''' </summary>
        Public Overrides Sub CreateDocument(ByVal args As DocumentCreationArguments)
            Dim document As Object = Nothing
            Dim range As Object = Nothing

            Try
                Me.PrepareDocumentCreation(args)

                If Me.CreateNewDocument Then
                    If Me.Template.Length = 0 Then document = Me.Word.Documents.Add() _
                    Else document = Me.Word.Documents.Add(Me.Template)

                    ' The whole-document range is collapsed to a single insertion point before the
                    ' field is added.
                    range = document.Range()
                    range.Collapse() ' wdCollapseStart = 1 / wdCollapseEnd = 0
                Else
                    document = Me.Word.ActiveDocument
                    range = Me.Word.Selection.Range
                End If

                ' Fields.Add receives the target range and the field text from GetFieldText.
                Dim tableField As Object = range.Fields.Add(range, 78, GetFieldText(args, Me.TempOdcFileName), True) '78=wdFieldTable
                ' Without automatic refresh the field is turned into plain text, so the data is read once.
                If Not Me.AutoRefresh Then tableField.Unlink()
                ' Released right away, since the field object is not used after the optional
                ' unlinking.
                Me.ReleaseComObject(tableField)

            Finally
                Me.ReleaseComObject(range)
                Me.ReleaseComObject(document)
                Me.ReleaseComObject(Me.Word)
                range = Nothing
                document = Nothing
                Me.Word = Nothing
            End Try
        End Sub

        Private myAutoRefreshField As BooleanField
        Private myIncludeFieldsField As BooleanField
        Private myFormatField As EnumerationField
        Private myBooleanFields As New List(Of BooleanField)
    End Class

    ''' <summary>
    ''' Last page. It checks whether the SQL fits the document step's limit, may switch to short
    ''' aliases, and explains what will happen before finishing is allowed.
    ''' </summary>
    Private Class FinishStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Finish")
            Me.FriendlyName = "Fertigstellen"
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Dim helper As AdHocAnalysisLiveLinkWizard = CType(Me.Parent, AdHocAnalysisLiveLinkWizard)
            ' The length is measured through the parameterless overload, i.e. with the alias style
            ' that UseMinimalisticFieldNames currently selects.
            Dim len As Integer = helper.GetSqlStatement.Length
            Dim docStep As DocumentStepBase = Me.Parent.GetFirstStep(Of DocumentStepBase)()

            ' Three outcomes. For Word mail merge (limit 255): friendly SQL of 240 characters
            ' finishes normally; 300 with friendly names but 250 with minimal names finishes with
            ' short aliases; 300 and 280 cannot finish. For Excel the limit is Integer.MaxValue,
            ' so this first branch is always taken.
            If len <= docStep.MaxSqlStatementLength Then
                Me.FriendlyName = "Fertigstellen"
                Me.Description = "Der Assistent hat nun alle benötigten Informationen für Ihre Live-Verknüpfung." & Environment.NewLine & Environment.NewLine & Me.Parent.GetFirstStep(Of DocumentStepBase).InfoText
                Me.CanFinish = True

            ElseIf helper.GetSqlStatement(True).Length <= docStep.MaxSqlStatementLength Then
                ' Reached only when the minimal statement fits. That length check already left
                ' minimal aliases on the query, and the flag set below makes DoWork produce the
                ' same statement.
                Me.FriendlyName = "Abfrage wird gekürzt"
                Me.Description = String.Format(System.Globalization.CultureInfo.CurrentCulture, "Damit die Abfrage von {1} verarbeitet werden kann, werden nur kurze Feldnamen (F1, F2, ...) verwendet.{0}{0}{1} kann nur Abfragen mit höchstens {2:N0} Zeichen verarbeiten, mit den normalen Feldnamen wäre sie aber {3:N0} Zeichen lang.", Environment.NewLine, docStep.ApplicationName, docStep.MaxSqlStatementLength, len)
                Me.myUseMinimalisticFieldNames = True
                Me.CanFinish = True

            Else
                ' CanFinish is not set to True in this branch, and the notes below are added only
                ' when it is. The message gives the current length and the limit.
                Me.FriendlyName = "Die Abfrage ist zu komplex"
                Me.Description = String.Format(System.Globalization.CultureInfo.CurrentCulture, "Diese Datenbankabfrage ist zu komplex für {4}.{0}{0}Versuchen Sie, weniger Dateien, Felder, Bedingungen und Sortierungen zu verwenden, und Felder wie {1} oder Verweise auf andere Datensätze durch einzelne Felder zu ersetzen.{0}{0}Die Datenbankabfrage ist mit den gewählten Optionen {2:N0} Zeichen lang, {4} kann aber nur höchstens {3:N0} Zeichen verarbeiten.", Environment.NewLine, "ID", len, docStep.MaxSqlStatementLength, docStep.ApplicationName)
            End If

            If Me.CanFinish Then
                Dim hidOutputColumns As Integer

                ' Counts the output fields whose stored value is not human readable; the message
                ' below tells the user that each of them gets an extra readable field.
                For Each outputField As MiraRex.ApplicationCreator.AdHocAnalysis.FieldInfo In CType(Me.Parent, AdHocAnalysisLiveLinkWizard).Query.GetOutputFields
                    If Not outputField.GetComputedFieldDefinition.IsValueHumanReadable Then
                        hidOutputColumns += 1
                    End If
                Next

                If hidOutputColumns > 0 Then
                    Dim additionalString As New System.Text.StringBuilder
                    additionalString.Append(Environment.NewLine)
                    additionalString.Append(Environment.NewLine)
                    additionalString.Append("Für ")
                    additionalString.Append(hidOutputColumns.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
                    ' Chooses singular or plural wording: 1 gives "Für 1 Feld wird ...", 3 gives
                    ' "Für 3 Felder wird je ...".
                    If hidOutputColumns = 1 Then additionalString.Append(" Feld wird") _
                    Else additionalString.Append(" Felder wird je")
                    additionalString.Append(" ein weiteres Feld hinzugefügt, welches den in der Datenbank gespeicherten Wert besser lesbar darstellt. Sie erkennen das am Zusatz """)
                    ' Shows the suffix the command builder uses for the styles the document step
                    ' forces, trimmed of surrounding spaces.
                    additionalString.Append(MiraRex.ApplicationCreator.AdHocAnalysis.CommandBuilderContext.GetHumanReadableAliasNameSuffix(Me.Parent.GetFirstStep(Of DocumentStepBase).ForcedSqlStatementStyles).Trim)
                    additionalString.Append(""" des Feldnamens.")

                    Me.Description &= additionalString.ToString
                End If

                Dim q As AdHocAnalysis.QueryDefinition = CType(Me.Parent, AdHocAnalysisLiveLinkWizard).Query

                ' Both operands are evaluated. Any actual or query parameter value triggers the
                ' note that parameters are passed as constants.
                If (q.ActualParameterValues.Count > 0) Or (q.QueryParameterValues.Count > 0) Then
                    Me.Description &= Environment.NewLine & Environment.NewLine & "Laufzeitparameter werden konstant an die Live-Verknüpfung übergeben und beim Aktualisieren nicht erneut berechnet oder abgefragt."
                End If

                Me.Description &= Environment.NewLine & Environment.NewLine & "Wählen Sie 'Fertigstellen', um das Dokument zu erstellen."
            End If
        End Sub

        ''' <summary>
        ''' Set only in the shortened-names branch and read through the parameterless
        ''' GetSqlStatement when DoWork builds the document.
        ''' </summary>
        Private myUseMinimalisticFieldNames As Boolean

        Public ReadOnly Property UseMinimalisticFieldNames() As Boolean
            Get
                Return myUseMinimalisticFieldNames
            End Get
        End Property
    End Class
#End Region

End Class
