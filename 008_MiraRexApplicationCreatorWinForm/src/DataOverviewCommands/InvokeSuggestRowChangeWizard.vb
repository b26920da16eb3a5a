Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms.DataChangeRequests

Namespace DataOverviewCommands
''' <summary>
''' Invokes a <see cref="DataChangeRequestWizard">DataChangeRequestWizard</see> with
''' the primary key field of the selected row.
''' </summary>
Public Class InvokeSuggestRowChangeWizard
    Inherits InvokeWizardOnSelectedRow

    ''' <summary>
    ''' Creates a new <see cref="InvokeSuggestRowChangeWizard">InvokeSuggestRowChangeWizard</see>
    ''' that will invoke a DataChangeRequestWizard with the primary key of the selected row.
    ''' </summary>
    ''' <param name="viewName">The name of this menu item if it is invoked by the user.</param>
    ''' <param name="pk">The primary key field of the table to handle the DataChangeRequest for
    ''' and to determine that row's primary key.</param>
    Public Sub New(ByVal viewName As String, ByVal pk As PrimaryKeyField)
        ' MyBase.New must come first, so pk is checked afterwards. Each time the factory runs, it
        ' reads the selected row's key from pk and builds the wizard for pk.Parent.
        MyBase.New(viewName, Function(args) New DataChangeRequests.DataChangeRequestWizard(pk.Parent, args.GuidValue(pk)), False)
        ' A field with no parent table is rejected, because the wizard's table comes from the
        ' field's parent.
        If pk.Parent Is Nothing Then Throw New ArgumentNullException("Das Field pk ist keiner Tabelle zugeordnet.")
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="InvokeSuggestRowChangeWizard">InvokeSuggestRowChangeWizard</see>
    ''' that will invoke a DataChangeRequestWizard with the primary key the specified
    ''' reference field points to.
    ''' </summary>
    ''' <param name="viewName">The name of this menu item if it is invoked by the user.</param>
    ''' <param name="rf">The reference field used for determining the table to handle the DataChangeRequest
    ''' for and that row's primary key.</param>
    Public Sub New(ByVal viewName As String, ByVal rf As ReferenceField)
        ' The wizard targets the referenced master table and uses the key that rf holds in the
        ' selected row.
        MyBase.New(viewName, Function(args) New DataChangeRequests.DataChangeRequestWizard(rf.MasterTable, args.GuidValue(rf)), False)
    End Sub

End Class
End Namespace
