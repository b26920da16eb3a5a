Imports MiraRex.ApplicationCreator.FieldTypes

' The screens share DefaultObjects and the default completer, which a program sets once at its start, and
' one display: the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the screens as the program does (003 AppStart): a describer, a DB factory and an ApplicationMainForm
''' are handed to a new ApplicationCompleter, which becomes the default.
''' </summary>
Public Module Program

  Public Class Describer
    Implements IApplicationDescriber
    Private ReadOnly myDescription As ApplicationDescription
    Public Sub New(ByVal description As ApplicationDescription)
      myDescription = description
    End Sub
    Public ReadOnly Property ApplicationDescription As ApplicationDescription Implements IApplicationDescriber.ApplicationDescription
      Get
        Return myDescription
      End Get
    End Property
  End Class

  ''' <summary>A small description: customers with a field of each kind the data forms show.</summary>
  Public Function CreateDescription() As ApplicationDescription
    Dim application As New ApplicationDescription("SampleShop")
    application.Database = New DatabaseDefinition("SampleShopDb")
    Dim customer As Table = application.Database.Tables.Add("Customer")
    customer.Fields.Add(New StringField("CustomerName", False, 1, 80)).CreateIndex(True, True).SetRowDescribing()
    customer.Fields.Add(New EmailField("Email", True))
    customer.Fields.Add(New BooleanField("IsActive", True))
    customer.Fields.Add(New IntegerField("Visits", True, 0, 1000))
    customer.Fields.Add(New DecimalField("Turnover", True, 0D, 1000000D))
    customer.Fields.Add(New DateTimeField("FirstVisit", True))
    customer.AddEditView().Permissions.Grant(application.Roles.Add("Clerk"), Operations.Full)
    Dim order As Table = application.Database.Tables.Add("SalesOrder")
    order.Fields.Add(New ReferenceField(customer, False))
    order.Fields.Add(New IntegerField("OrderNumber", False, 1, 999999)).CreateIndex(True, True).SetRowDescribing()
    order.AddEditView().Permissions.Grant(application.Roles("Clerk"), Operations.Full)
    customer.AddMasterForm().DetailForms.Add(order, True)
    Return application
  End Function

  ''' <summary>The database of the screens: a SQL Server on this machine, which the tests don't need.</summary>
  Public Const ConnectionString As String = "Data Source=localhost;Initial Catalog=SampleShopDb;Integrated Security=True;Connect Timeout=2"

  ''' <summary>Starts like 003: the completer is built with the description, a DB factory and a main form.</summary>
  ''' <summary>The controls of a parent, nested ones included, of type T.</summary>
  Public Function ControlsOf(Of T)(ByVal parent As Control) As List(Of T)
    Dim result As New List(Of T)
    For Each child As Control In parent.Controls
      If TypeOf child Is T Then result.Add(DirectCast(CObj(child), T))
      result.AddRange(ControlsOf(Of T)(child))
    Next
    Return result
  End Function

  Public Function Start(ByVal description As ApplicationDescription) As ApplicationCompleter
    Return Start(description, New MiraRex.ApplicationCreator.SqlServer.SqlFactory(New ConstantConnectionStringGetter(ConnectionString)))
  End Function

  Public Function Start(ByVal description As ApplicationDescription, ByVal dbFactory As IDBFactory) As ApplicationCompleter
    DefaultObjects.Reset()
    ' The user's settings go to a folder of the test run.
    Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Configuration.ConfigurationManager.DefaultPersistenceHandler = New Configuration.FilePersistenceHandler(folder, folder)
    ApplicationCompleter.ResetDefaultApplicationCompleter()
    Return New ApplicationCompleter(New Describer(description), dbFactory, New AlwaysTrueRoleMembershipChecker, New ApplicationMainForm, False)
  End Function

End Module
