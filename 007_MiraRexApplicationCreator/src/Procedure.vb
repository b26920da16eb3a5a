Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Documentation
Imports System.Data

''' <summary>
''' A command in the database.
''' </summary>
''' <remarks>There can be different kinds of commands: <list type="bullet">
'''     <item>ActionWithoutData</item>
'''     <item>ActionReturningData</item>
'''     <item>Report</item>
'''     <item>ServerFunction</item>
'''     <item>SelectView</item>
'''     <item>ServerInlineTableFunction</item>
''' </list></remarks>
Public Class Procedure
    Inherits ParentedNamedObject(Of DatabaseDefinition)
    Implements IHintable, ICheckable, IEquatable(Of Procedure), IDocumentAsProperty

    Private myPermissions As New RolePermissionCollection(True)
    Private myUsage As ProcedureUsage
    Private myParameters As ProcedureParameterCollection
    Private myText As String
    Private myAutoOffer As Boolean
    Private myAutoOfferSubmenue As String = String.Empty
    Private myInteractiveWarning As String = String.Empty
    Private myKeepDialogOpen As Boolean
    Private myHints As New HintBaseCollection(Me)
    Private myReportName As String
    Private mySpecialAction As ISpecialProcedureAction
    Private myCommandTimeoutSeconds As Integer
    Private myRealizationOrder As Integer
    Private myPageOrientation As ReportPageOrientation = ReportPageOrientation.Portrait
    ''' <summary>
    ''' Creates a new instance of the Procedure with the specified properties.
    ''' </summary>
    ''' <param name="name">The name of the Procedure.</param>
    ''' <param name="usage">The ProcedureUsage that distinguishes the kind of procedure that will be defined.</param>
    Public Sub New(ByVal name As String, ByVal usage As ProcedureUsage)
        MyBase.New(name)
        Me.myUsage = usage
        ' Only Reports start auto-offered and with the dialog kept open. The constructor writes
        ' the field directly, bypassing the AutoOffer setter check.
        Me.myAutoOffer = Me.myUsage = ProcedureUsage.Report
        Me.myKeepDialogOpen = Me.myAutoOffer
        ' A SelectView gets no parameter collection, so Parameters returns Nothing for it and
        ' callers must allow for that.
        If Me.myUsage <> ProcedureUsage.SelectView Then
            Me.myParameters = New ProcedureParameterCollection(True, Me)
        End If
    End Sub
    ''' <summary>
    ''' Creates a new instance of the Procedure with the specified properties.
    ''' </summary>
    ''' <param name="name">The name of the procedure.</param>
    ''' <param name="text">The text of the procedure.</param>
    ''' <param name="usage">The ProcedureUsage that distinguishes the kind of procedure that will be defined.</param>
    Public Sub New(ByVal name As String, ByVal text As String, ByVal usage As ProcedureUsage)
        MyBase.New(name)
        Me.myUsage = usage
        Me.myText = text
        Me.myAutoOffer = Me.myUsage = ProcedureUsage.Report
        Me.myKeepDialogOpen = Me.myAutoOffer
        If Me.myUsage <> ProcedureUsage.SelectView Then
            Me.myParameters = New ProcedureParameterCollection(True, Me)
        End If
    End Sub
    ''' <summary>
    ''' Gets the RolePermissions for this Procedure.
    ''' </summary>
    ''' <value>A RolePermissionCollection containing the permissions of this procedure.</value>
    Public ReadOnly Property Permissions() As RolePermissionCollection
        Get
            Return Me.myPermissions
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the text for this procedure.
    ''' </summary>
    ''' <value>The text of this procedure.</value>
    Public Property Text() As String
        Get
            ' Never returns Nothing, so callers can use Length without a null check.
            If Me.myText Is Nothing Then Return String.Empty
            Return Me.myText
        End Get
        Set(ByVal Value As String)
            Me.myText = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets the usage of this procedure.
    ''' </summary>
    ''' <value>The ProcedureUsage for this type.</value>
    Public ReadOnly Property Usage() As ProcedureUsage
        Get
            Return Me.myUsage
        End Get
    End Property
    ''' <summary>
    ''' Gets a value indicating wether the procedure returns rows.
    ''' </summary>
    Public ReadOnly Property ReturnsRows() As Boolean
        Get
            ' ActionReturningData, Report and SelectView return rows, as does any usage not listed
            ' here.
            Return Me.Usage <> ProcedureUsage.ActionOnly _
                And Me.Usage <> ProcedureUsage.ServerFunction _
                And Me.Usage <> ProcedureUsage.ServerInlineTableFunction
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets a ISpecialProcedureAction which will be executed before this Procedure is executed.
    ''' </summary>
    Public Property SpecialAction() As ISpecialProcedureAction
        Get
            Return Me.mySpecialAction
        End Get
        Set(value As ISpecialProcedureAction)
            Me.mySpecialAction = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the parameters of this Procedure.
    ''' </summary>
    Public ReadOnly Property Parameters() As ProcedureParameterCollection
        Get
            Return Me.myParameters
        End Get
    End Property
    ''' <summary>
    ''' Gets a value determining wether the user may start a report.
    ''' </summary>
    ''' <value>True to allow the user to start the report.</value>
    Public Property AutoOffer() As Boolean
        Get
            Return Me.myAutoOffer
        End Get
        Set(ByVal Value As Boolean)
            ' Server functions cannot be offered to the user. False is always accepted.
            If Value And (Me.myUsage = ProcedureUsage.ServerFunction _
            Or Me.myUsage = ProcedureUsage.ServerInlineTableFunction) Then
                Throw New ArgumentException("AutoOffer kann für ServerFunctions nicht auf True gesetzt werden.")
            End If
            Me.myAutoOffer = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a Submenu path for the AutoOffer.
    ''' </summary>
    ''' <remarks>If the submenu path is non-empty, the AutoOffer menu item is not put in the Extas menu but in a submenu.</remarks>
    Public Property AutoOfferSubmenu() As String
        Get
            Return Me.myAutoOfferSubmenue
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as empty, which puts the menu item back in the Extras menu instead
            ' of a submenu.
            If Value Is Nothing Then
                Me.myAutoOfferSubmenue = String.Empty
            Else
                Me.myAutoOfferSubmenue = Value
            End If
        End Set
    End Property
    Public Property CommandTimeoutSeconds As Integer
        Get
            Return Me.myCommandTimeoutSeconds
        End Get
        Set(value As Integer)
            ' Zero is accepted, and only negative values throw.
            If value < 0 Then Throw New ArgumentOutOfRangeException("CommandTimeoutSeconds", "CommandTimeoutSeconds können nicht negativ sein.")
            Me.myCommandTimeoutSeconds = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a warning that will be displayed before the procedure runs.
    ''' </summary>
    Public Property InteractiveWarning As String
        Get
            Return Me.myInteractiveWarning
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as empty, so the getter never returns Nothing.
            If value Is Nothing Then
                Me.myInteractiveWarning = String.Empty
            Else
                Me.myInteractiveWarning = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicatiog wether the List or Report windows in which the report runs is kept open after running the Report.
    ''' </summary>
    Public Property KeepDialogOpen As Boolean
        Get
            Return Me.myKeepDialogOpen
        End Get
        Set(ByVal Value As Boolean)
            Me.myKeepDialogOpen = Value
        End Set
    End Property
    ''' <summary>
    ''' Contains the <see cref="Hint">Hints</see> for the Procedure.
    ''' </summary>
    Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
        Get
            Return Me.myHints
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the name of the Report.
    ''' </summary>
    ''' <value>The Name of the Report.</value>
    ''' <remarks>The ReportName can only be set for Reports. If it is not set, it is derived from the Name of the Procedure.</remarks>
    Public Property ReportName() As String
        Get
            ' With no stored name, a leading "Report" is cut off (case-sensitive): "ReportSales"
            ' gives "Sales", "Sales" stays "Sales", and a name of just "Report" gives an empty
            ' string.
            If Me.myReportName Is Nothing OrElse Me.myReportName.Length = 0 Then
                If Me.Name.StartsWith("Report") Then
                    Return Me.Name.Substring("Report".Length)
                Else
                    Return Me.Name
                End If
            Else
                Return Me.myReportName
            End If
        End Get
        Set(ByVal value As String)
            ' Nothing and empty both throw, so once set, the name can never fall back to the
            ' derived one.
            If value Is Nothing OrElse value.Length = 0 Then Throw New ArgumentNullException("ReportName")
            If Me.myUsage = ProcedureUsage.Report Then
                Me.myReportName = value
            Else
                Throw New InvalidOperationException("ReportName kann nur für Procedures mit Usage Report gesetzt werden.")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sets Arbitrary restrictions to their values.
    ''' </summary>
    ''' <param name="tolerant">An indication wether to prompt the user for a parameter.</param>
    ''' <returns>True, if it was possible to get all parameters.</returns>
    Public Function DemandArbitraryRestrictionValues(ByVal tolerant As Boolean) As Boolean

        ' For each reference parameter, restrictions on its master table are demanded first, then
        ' those of the master table's reference view. The first failure returns False and skips
        ' all later parameters.
        If Me.myParameters Is Nothing Then Return True
        For Each param As ProcedureParameter In Me.myParameters
            If TypeOf param.Template Is ReferenceField Then
                Dim r As ReferenceField = CType(param.Template, ReferenceField)
                For Each restriction As ArbitraryRestriction In Me.Parent.ArbitraryRestrictions
                    ' Tables are matched by reference, not by name.
                    If restriction.Table Is r.MasterTable Then
                        If Not restriction.Demand(tolerant) Then Return False
                    End If
                Next
                If Not r.MasterTable.ReferenceView.DemandArbitraryRestrictionValues(tolerant) Then Return False
                r = Nothing
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Validates each parameter and the return-parameter rule. Failures throw
    ''' CheckFailureException.
    ''' </summary>
    Public Sub Check() Implements ICheckable.Check
        If Me.Usage = ProcedureUsage.Report Then
            ' A Report needs the reporting services options of the grandparent, and this is
            ' ensured before any parameter is checked.
            Me.Parent.Parent.EnsureReportingServicesOptions()
        End If
        ' A SelectView has no parameters, so no return-parameter rule applies to it.
        If Not Me.myParameters Is Nothing Then
            Dim hasReturnParameter As Boolean
            For Each p As ProcedureParameter In Me.myParameters
                p.Check()
                If p.Direction = ParameterDirection.ReturnValue Then
                    If hasReturnParameter Then
                        Throw New CheckFailureException(String.Format("ServerFunction {0} hat mehr als einen Return-Parameter.", Me.Name))
                    Else
                        hasReturnParameter = True
                    End If
                End If
            Next
            ' A ServerFunction needs exactly one return parameter, and every other usage,
            ' ServerInlineTableFunction included, must have none. The loop above already rejects a
            ' second one.
            If Me.myUsage = ProcedureUsage.ServerFunction And Not hasReturnParameter Then
                Throw New CheckFailureException(String.Format("ServerFunction {0} hat keinen Return-Parameter.", Me.Name))
            ElseIf Me.myUsage <> ProcedureUsage.ServerFunction And hasReturnParameter Then
                Throw New CheckFailureException(String.Format("Procedure {0} ist keine ServerFunction und darf deshalb keinen Return-Parameter haben.", Me.Name))
            End If
        End If
    End Sub
    Public Property RealizationOrder() As Integer
        Get
            Return Me.myRealizationOrder
        End Get
        Set(ByVal value As Integer)
            Me.myRealizationOrder = value
        End Set
    End Property

    Public Overridable ReadOnly Property IsAutomatableFromOtherUser As Boolean
        Get
            ' Only ActionReturningData and Reports can be automated from another user. Derived
            ' classes may widen this.
            Return (Me.myUsage = ProcedureUsage.ActionReturningData) Or (Me.myUsage = ProcedureUsage.Report)
        End Get
    End Property
    Public Property PageOrientation As ReportPageOrientation
        Get
            Return Me.myPageOrientation
        End Get
        Set(value As ReportPageOrientation)
            Me.myPageOrientation = value
        End Set
    End Property
    Public Function GetParameterArray() As Object()
        ' The array has one slot per parameter, in parameter order. With no parameters it is
        ' empty.
        Dim ret(Me.Parameters.Count - 1) As Object
        For pindex As Integer = 0 To Me.Parameters.Count - 1
            ' performance change: preset with dbnull instead of if ... end if
            ret(pindex) = DBNull.Value
            Dim param As ProcedureParameter = Me.Parameters(pindex)
            If param.Direction = ParameterDirection.Input OrElse param.Direction = ParameterDirection.InputOutput Then
                ' A restriction value takes precedence over the template default. Without either,
                ' the slot keeps the DBNull preset.
                Dim restriction As ArbitraryRestriction = param.GetArbitraryRestriction
                If Not restriction Is Nothing AndAlso restriction.HasValue Then
                    ret(pindex) = restriction.Value
                Else
                    Dim defaultableTemplate As DefaultableField = TryCast(param.Template, DefaultableField)
                    If Not defaultableTemplate Is Nothing AndAlso defaultableTemplate.HasDefault Then
                        ret(pindex) = defaultableTemplate.UntypedDefaultValue
                    End If
                End If
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Lists visible input parameters that are not suppressed as "Name: value" lines joined by
    ''' NewLine, with no trailing newline, e.g. "Region: North" and "Count: 5". parameterValues is
    ''' indexed by parameter position.
    ''' </summary>
    Public Function GetParameterDescription(ByVal parameterValues As Object()) As String
        Dim str As New System.Text.StringBuilder
        For pindex As Integer = 0 To Me.Parameters.Count - 1
            Dim param As ProcedureParameter = Me.Parameters(pindex)
            If param.Template.UserInterface <> Field.UserInterfaceOption.Hidden _
            AndAlso (param.Direction = ParameterDirection.Input OrElse param.Direction = ParameterDirection.InputOutput) AndAlso Not param.SuppressInReportParameterDescription Then
                Dim val As String = param.Template.FormatValue(parameterValues(pindex))
                ' Parameters whose formatted value is empty are left out entirely, not listed with
                ' a blank value.
                If val.Length > 0 Then
                    If str.Length > 0 Then str.Append(System.Environment.NewLine)
                    str.Append(param.FriendlyName)
                    str.Append(": ")
                    str.Append(val)
                End If
            End If
        Next
        Return str.ToString
    End Function

    ''' <summary>
    ''' Tries to find a <c>ReportParameterDescriptionField</c> in Parameters and
    ''' sets the value from <see cref="GetParameterDescription"/>.
    ''' </summary>
    ''' <param name="parameterValues">Array of parameter values
    '''   where a <c>DBNull.Value</c> should be set if the Field <c>ReportParameterDescriptionField</c> is found.</param>
    Public Sub FillReportParameterDescription(ByVal parameterValues As Object())
        If parameterValues Is Nothing Then Throw New ArgumentNullException("parameterValues")
        ' The description is read by index, so a length mismatch would pair values with the wrong
        ' parameters.
        If parameterValues.Length <> Me.Parameters.Count Then Throw New ArgumentException("parameterValues must have exactly as many elements as the procedure has parameters.", "parameterValues")
        Dim paramIndex As Integer = -1
        Dim descrField As ReportParameterDescriptionField = Nothing
        ' find by order, there should be only one
        For pindex As Integer = 0 To Me.Parameters.Count - 1
            ' Only the first ReportParameterDescriptionField is filled. Any later one keeps its
            ' value.
            descrField = TryCast(Me.Parameters(pindex).Template, ReportParameterDescriptionField)
            If descrField IsNot Nothing Then
                paramIndex = pindex
                Exit For
            End If
        Next
        ' ascribe description to parameterValues
        If paramIndex >= 0 Then
            ' The description is built before this slot is written, so the slot's current content
            ' is what GetParameterDescription sees for it.
            Dim description As String = Me.GetParameterDescription(parameterValues)
            If description.Length = 0 Then
                ' An empty description is stored as DBNull, not as an empty string.
                parameterValues(paramIndex) = DBNull.Value
            Else
                ' The description is cut to the field's maximum length.
                parameterValues(paramIndex) = descrField.TrimToMaxLength(description)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Determines wether the procedure is equal to another.
    ''' </summary>
    ''' <param name="other">The other procedure to compare.</param>
    Public Overloads Function Equals(ByVal other As Procedure) As Boolean Implements System.IEquatable(Of Procedure).Equals
        ' Equality is by reference, so two procedures with the same name and content are not
        ' equal.
        Return other Is Me
    End Function
    Public Overloads Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
        doc.ListEntryBegin()
        doc.Text(propertyName)
        doc.Text(" = ")
        ' The bookmark "Procedure_" plus Name must match the anchor written where the procedure
        ' itself is documented.
        doc.BookmarkLink("Procedure_" & Me.Name, Me.Name)
        doc.ListEntryEnd()
    End Sub

    Public Overrides Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
        ' Text is excluded from documentation in addition to what the base class excludes.
        Return MyBase.ExcludePropertyFromDocumentation(propertyName) OrElse (propertyName = "Text")
    End Function
End Class
