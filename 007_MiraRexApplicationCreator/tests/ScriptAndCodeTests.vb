Imports MiraRex.ApplicationCreator.SqlServer
Imports Xunit

Public Class ScriptAndCodeTests

  ''' <summary>The scripts in the order SqlDatabaseRealizer asks for them: roles, tables, Check, support objects.</summary>
  <Fact>
  Public Sub SqlScriptCreatorWritesTheCreateScript()
    Dim application As ApplicationDescription = SampleDescription.Create()
    Dim creator As New SqlScriptCreator
    Dim roles As String = creator.GetRolesScript(application)
    Dim tables As String = creator.GetTablesScript(application)
    application.Check()
    Dim supportObjects As String = creator.GetSupportObjectsScript(application)
    Assert.Contains("EXEC sp_addrole N'Clerk'", roles)
    Assert.Contains("FOREIGN KEY REFERENCES dbo.Customer(ID)", tables)
    Assert.Contains("GRANT EXECUTE ON dbo.CloseOldOrders TO Manager;", supportObjects)
  End Sub

  <Fact>
  Public Sub VisualBasicCodeIsWrittenForTheDataLayer()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    Dim dataGate As String = application.GetDataGateCode("SampleShop")
    Assert.Contains("Public Class [SalesOrderAccessor]", dataGate)
    Assert.Contains("Public Function [CustomerRow] As [CustomerRow]", dataGate)
    Assert.Contains("Public Function FindByRowDescribingIndex([orderNumber] As System.Int32) As [SalesOrderRow]", dataGate)
    Assert.Contains("Public Class [ProcedureCloseOldOrdersAccessor]", dataGate)
    Dim objectModel As String = New VBCoding.VBObjectModelCreator().GetObjectModelCode(application)
    Assert.Contains("Public Class Customer" & vbCrLf & "    Public ID As System.Guid", objectModel)
    Assert.Contains("    Public IsActive As Boolean = True", objectModel)
  End Sub

End Class
