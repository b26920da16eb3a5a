Imports MiraRex.Utilities

Namespace TableActions
  ''' <summary>
  ''' Base class for executing <see cref="AdHocAnalysis.QueryDefinition" />
  ''' stored in an <see cref="FieldTypes.AdHocAnalysisQueryDefinitionField" />.
  ''' </summary>
  Public MustInherit Class AdHocAnalysisQueryDefinitionActionBase
    Inherits TableActionBase

#Region "Fields"

    ''' <summary>
    ''' The field that contains the QueryDefinition as XML string.
    ''' </summary>
    Private myField As FieldTypes.AdHocAnalysisQueryDefinitionField

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>AdHocAnalysisQueryDefinitionActionBase</c>.
    ''' </summary>
    ''' <param name="field">The field ocntaining the query definition.</param>
    ''' <param name="namePrefix">The string to put in front of the
    ''' action name.</param>
    ''' <param name="willOpenForm">A value that is <c>True</c> if this
    ''' action will open a form. In this case, the current form is
    ''' not refreshed after executing the action.</param>
    Protected Sub New(field As FieldTypes.AdHocAnalysisQueryDefinitionField, namePrefix As String,
                      willOpenForm As Boolean)
      ' The action name is the prefix plus the field name, so "ExecuteQuery" and a field "Report"
      ' give "ExecuteQueryReport". Each subclass and field pair gets its own name.
      ' WillOpenForm is added only when willOpenForm is True; otherwise the zero value adds
      ' no flag.
      MyBase.New(namePrefix + field.Name, TableActionOptions.AllowedOnMasterForm Or TableActionOptions.AllowedWithoutForm _
                 Or TableActionOptions.AllowedOnAnyAvailableRow Or TableActionOptions.AllowedOnDetailForm _
                 Or LogicFunctions.IIf(willOpenForm, TableActionOptions.WillOpenForm, CType(0, TableActionOptions)))

      Me.myField = field
      ' Default caption; subclasses overwrite it after this constructor returns.
      Me.FriendlyName = field.FriendlyName + " ausführen"
    End Sub

#End Region

#Region "CanOffer"

    ''' <summary>
    ''' Returns a value that indicates whether the action can run
    ''' on the current record.
    ''' </summary>
    ''' <param name="args">The arguments to the current activation of the action.</param>
    ''' <returns>A value that is true if the action can run on the current record,
    ''' otherwise false.</returns>
    ''' <remarks>Checks that the current record contains a valid query definition.</remarks>
    Public Overrides Function CanOffer(args As TableActionArgs) As Boolean
      If MyBase.CanOffer(args) Then
        ' An empty value means no query is stored, and the action is not offered.
        Dim queryDefinitionString As String = args.InvokingRow(Me.myField.Name).ToString()
        If Not String.IsNullOrEmpty(queryDefinitionString) Then
          ' Parsing here, not only checking for text, keeps the action hidden for rows whose text
          ' does not deserialize to a query.
          Dim queryDefinition As AdHocAnalysis.QueryDefinition = AdHocAnalysis.QueryDefinition.
            FromSerialized(queryDefinitionString, True)
          If Not queryDefinition Is Nothing Then
            Return True
          End If
        End If
      End If

      Return False
    End Function

#End Region

#Region "Action"

    ''' <summary>
    ''' The action executed. Calls <see cref="Execute" />.
    ''' </summary>
    ''' <param name="args">The arguments to the action.</param>
    Public Overrides Sub Action(args As TableActionArgs)
      ' Parses the row's current value again; nothing is kept from CanOffer.
      Me.Execute(AdHocAnalysis.QueryDefinition.FromSerialized(args.InvokingRow(Me.myField.Name).ToString(), True))
    End Sub

#End Region

#Region "new abstract Methods"

    ''' <summary>
    ''' Executes the action. Must be overridden.
    ''' </summary>
    ''' <param name="query">The query to execute.</param>
    Protected MustOverride Sub Execute(query As AdHocAnalysis.QueryDefinition)

#End Region

  End Class

#Region "Derived classes"

  ''' <summary>
  ''' Executes an ad-hoc analysis query.
  ''' </summary>
  Public Class ExecuteAdHocAnalysisQueryDefinitionAction
    Inherits AdHocAnalysisQueryDefinitionActionBase

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>ExecuteAdHocAnalysisQueryDefinitionAction</c>
    ''' for <paramref name="field" />.
    ''' </summary>
    ''' <param name="field">The field ocntaining the query definition.</param>
    Public Sub New(field As FieldTypes.AdHocAnalysisQueryDefinitionField)
      ' False: showing a query result opens no form, so WillOpenForm is not set.
      MyBase.New(field, "ExecuteQuery", False)
      Me.FriendlyName = field.FriendlyName + " ausführen"
    End Sub

#End Region

#Region "Action"

    ''' <summary>
    ''' Executes <paramref name="query" />.
    ''' </summary>
    ''' <param name="query">The query to execute.</param>
    Protected Overrides Sub Execute(query As AdHocAnalysis.QueryDefinition)
      ' Shows the result of the parsed query.
      ApplicationCompleter.DefaultApplicationCompleter.ShowAdHocAnalysisQueryResult(query)
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Execute a live-linked ad-hoc analysis query.
  ''' </summary>
  Public Class LiveLinkAdHocAnalysisQueryDefinitionAction
    Inherits AdHocAnalysisQueryDefinitionActionBase

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>LiveLinkAdHocAnalysisQueryDefintionAction</c>
    ''' for <paramref name="field" />.
    ''' </summary>
    ''' <param name="field">The field containing the query definition.</param>
    Public Sub New(field As FieldTypes.AdHocAnalysisQueryDefinitionField)
      ' True: the wizard opens a form, so WillOpenForm is added to the options.
      MyBase.New(field, "LiveLink", True)
      ' Replaces the base class caption.
      Me.FriendlyName = "Live-Verknüpfung für " & field.FriendlyName
    End Sub

#End Region

#Region "Action"

    ''' <summary>
    ''' Creates the live link for <paramref name="query" />.
    ''' </summary>
    ''' <param name="query">The query for which the live link is to be created.</param>
    Protected Overrides Sub Execute(query As AdHocAnalysis.QueryDefinition)
      ' The wizard gets the parsed query.
      ApplicationCompleter.DefaultApplicationCompleter.InvokeWizard(New AdHocAnalysisLiveLinkWizard(query))
    End Sub

#End Region

  End Class

#End Region

End Namespace
