' Generates Visual Basic source text for a DataGate data-access layer from the described database,
' and adds or removes the reminder user options. GetDataGateCode is the entry point for code
' generation. It writes the header and assembly-level suppression attributes, opens Namespace
' DataGate, and then emits a row class and an accessor class for each non-system table through
' WriteTableDatagateCode. Next it emits an accessor class for each procedure that is not an inline
' table function through WriteProcedureDatagateCode, and finally the DataGateContext class. Every
' writer routine appends to the same StringWriter, so the order in which they are called is the
' order of the generated file.
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.HintTypes


Partial Public Class ApplicationDescription
  Implements ICheckable

#Region "Base properties"

#End Region

#Region "DataGate code"

  ''' <summary>
  ''' Emits two classes for one table. The row class gets members for each non-system field, each
  ''' supplement view result field, and child get/add methods for each detail reference. The
  ''' accessor class gets LoadAll members only when few rows are expected, plus finder members for
  ''' three unique indexes. Names are wrapped in brackets so table or field names that are VB
  ''' keywords still compile.
  ''' </summary>
  Private Shared Sub WriteTableDatagateCode(ByVal describerNamespace As String, ByVal table As Table, ByVal writer As System.IO.StringWriter)
    With writer
      .WriteLine()
      DataGateWriteFxCopMemberAttributes(writer)
      .WriteLine("    Public Class [{0}Row]", table.Name)
      .WriteLine("        Inherits DataGateRowBase")
      .WriteLine()
      .WriteLine("        Public Sub New")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(row As DataRow)")
      .WriteLine("            MyBase.New(row)")
      .WriteLine("        End Sub")
      For Each Field As Field In table.Fields
        If Not Field.IsSystemField Then
          ' The descriptor path is built from the table and field names; for table Customer and
          ' field Name it becomes "Fields.[Customer].[Name]". Ordinary fields pass Nothing for the
          ' supplement view.
          Field.DataGateWriteFieldCode(writer, Nothing, describerNamespace, String.Format("Fields.[{0}].[{1}]", table.Name, Field.Name), Field.Name)
        End If
      Next

      For Each supplementFieldView As SupplementFieldView In table.SupplementFieldViews
        For Each Field As Field In supplementFieldView.ResultFields
          .WriteLine()
          ' Supplement view fields pass their view, which is the only thing that tells them apart
          ' from ordinary fields in this call. The descriptor path still uses the owning table's
          ' name.
          Field.DataGateWriteFieldCode(writer, supplementFieldView, describerNamespace, String.Format("Fields.[{0}].[{1}]", table.Name, Field.Name), Field.Name)
        Next
      Next

      ' Write also code for collection properties to child rows
      For Each referenceField As ReferenceField In table.FindDetailReferences(True, True)
        .WriteLine()
        Dim [alias] As String
        ' referenceField.Parent is the child table that holds the reference. If the reference
        ' field has the same name as this table, the alias is empty. For example, table Customer
        ' referenced by field Customer in table Order yields ChildOrderRows and AddOrderRow. A
        ' field named BillingCustomer yields ChildOrderBillingCustomerRows, which keeps several
        ' references from one child table distinct.
        If referenceField.Name = table.Name Then
          [alias] = String.Empty
        Else
          [alias] = referenceField.Name
        End If
        DataGateWriteFxCopMemberAttributes(writer)
        ' A one-to-one reference produces a single-row getter, and a one-to-many reference
        ' produces a getter returning a collection. Both call the base helper with the child row
        ' and accessor types.
        Select Case referenceField.Type
          Case ReferenceField.ReferenceType.OneToOne
            .WriteLine("        Public Function [Child{0}{1}Row] As [{0}Row]", referenceField.Parent.Name, [alias])
            .WriteLine("            Return GetChild(Of [{0}Row], [{0}Accessor])(Fields.[{0}].[{1}])", referenceField.Parent.Name, referenceField.Name)
          Case ReferenceField.ReferenceType.OneToMany
            .WriteLine("        Public Function [Child{0}{1}Rows] As Collections.ObjectModel.Collection(Of [{0}Row])", referenceField.Parent.Name, [alias])
            .WriteLine("            Return GetChildren(Of [{0}Row], [{0}Accessor])(Fields.[{0}].[{1}])", referenceField.Parent.Name, referenceField.Name)
        End Select
        .WriteLine("        End Function")
        .WriteLine()
        DataGateWriteFxCopMemberAttributes(writer)
        .WriteLine("       Public Function [Add{0}{1}Row] As [{0}Row]", referenceField.Parent.Name, [alias])
        ' Only the method name uses the alias. The body addresses the reference through
        ' placeholder {2}, the field's real name, while {1} is not referenced by the format.
        .WriteLine("            Return AddChildRow(Of [{0}Row], [{0}Accessor])(Fields.[{0}].[{2}])", referenceField.Parent.Name, [alias], referenceField.Name)
        .WriteLine("        End Function")
      Next

      .WriteLine()
      .WriteLine("    End Class")
      .WriteLine()
      .WriteLine("    Public Class [{0}Accessor]", table.Name)
      .WriteLine("        Inherits DataGateAccessor(Of [{0}Row])", table.Name)
      ' Tables with ManyRowsExpected set get neither small-table interface nor the LoadAll
      ' members. The Implements lines here and the members written below depend on the same flag
      ' and must stay in step.
      If Not table.ManyRowsExpected Then
        .WriteLine("        Implements MiraRex.ApplicationCreator.IDataGateSmallTableAccessor")
        .WriteLine("        Implements MiraRex.ApplicationCreator.IDataGateSmallTableAccessor(Of [{0}Row])", table.Name)
      End If
      .WriteLine()
      .WriteLine("        Public Sub New")
      .WriteLine("            MyBase.New(Tables.[{0}])", table.Name)
      .WriteLine("        End Sub")
      If Not table.ManyRowsExpected Then
        .WriteLine()
        .WriteLine("        Public Function LoadAll() As Integer Implements MiraRex.ApplicationCreator.IDataGateSmallTableAccessor.LoadAll")
        .WriteLine("            Return LoadAllInternal()")
        .WriteLine("        End Function")
        .WriteLine()
        .WriteLine("        Public Function LoadAllRows() As DataGateRowBaseCollection(Of [{0}Row]) Implements MiraRex.ApplicationCreator.IDataGateSmallTableAccessor(Of [{0}Row]).LoadAllRows", table.Name)
        ' LoadAllRows discards the count returned by LoadAllInternal and returns the accessor's
        ' Rows after loading.
        .WriteLine("            LoadAllInternal()")
        .WriteLine("            Return Rows")
        .WriteLine("        End Function")
      End If
      ' Each call passes a name prefix together with one of the table's unique indexes, giving
      ' separate finder members for the import index, the row-describing index and the default
      ' index.
      WriteFindByUniqueIndex(describerNamespace, writer, "Import", table.ImportIndex)
      WriteFindByUniqueIndex(describerNamespace, writer, "RowDescribing", table.RowDescribingIndex)
      WriteFindByUniqueIndex(describerNamespace, writer, "Default", table.DefaultIndex)
      .WriteLine()
      .WriteLine("    End Class")
    End With
  End Sub

  ''' <summary>
  ''' Writes the comma-separated argument list for the Input and InputOutput parameters, and writes
  ''' nothing when Parameters is Nothing. Each name is bracketed and its first character is lowered,
  ''' so a parameter CustomerId becomes "[customerId] As &lt;type&gt;". Names therefore need at
  ''' least one character. addComma puts a separator before every argument except the first.
  ''' </summary>
  Private Shared Sub WriteProcedureDataGateInputParameterListCode(ByVal describerNamespace As String, ByVal procedure As Procedure, ByVal writer As System.IO.StringWriter)
    If procedure.Parameters Is Nothing Then Return
    Dim addComma As Boolean = False
    With writer
      For Each parameter As ProcedureParameter In procedure.Parameters
        If parameter.Direction = ParameterDirection.Input Or parameter.Direction = ParameterDirection.InputOutput Then
          If addComma Then
            .Write(", ")
          Else
            addComma = True
          End If
          .Write("["c)
          .Write(Char.ToLowerInvariant(parameter.Name.Chars(0)))
          .Write(parameter.Name.Substring(1))
          .Write("] As ")
          .Write(parameter.Template.DataGatePropertyTypeFullName(describerNamespace))
          ' The "?" suffix is added only when the template is nullable and also carries the style
          ' asking for nullable setter types.
          If parameter.Template.IsNullable AndAlso parameter.Template.DataGateHasStyle(Field.DataGateFieldStyles.UseNullableTypeInSetterTypeParameter) Then
            .Write("?"c)
          End If
        End If
      Next
    End With
  End Sub

  ''' <summary>
  ''' Emits one wrapper member whose signature comes from
  ''' WriteProcedureDataGateInputParameterListCode. Its body assigns each input parameter property
  ''' from the argument of the same lowered name, and then writes finishStatements verbatim. The
  ''' assignments use the same first-letter lowering as the signature, so argument names always
  ''' match. Callers pass the same Input/InputOutput filter that the signature applies.
  ''' </summary>
  Private Shared Sub WriteDataGateProcedureWrapper(ByVal elementType As String, ByVal elementName As String, ByVal describerNamespace As String, ByVal procedure As Procedure, ByVal inputParameters As IEnumerable(Of ProcedureParameter), ByVal writer As System.IO.StringWriter, ByVal returnedDataType As String, ParamArray ByVal finishStatements As String())
    With writer
      .WriteLine()
      DataGateWriteFxCopMemberAttributes(writer)
      .Write("    Public {0} {1}(", elementType, elementName)
      WriteProcedureDataGateInputParameterListCode(describerNamespace, procedure, writer)
      .WriteLine(") As {0}", returnedDataType)
      ' Parameter values are reset before the arguments are assigned, so each call starts from
      ' reset values.
      .WriteLine("        ResetParameterValues()")
      For Each parameter As ProcedureParameter In inputParameters
        .WriteLine("        Me.[{0}] = [{1}{2}]", parameter.Name, Char.ToLowerInvariant(parameter.Name.Chars(0)), parameter.Name.Substring(1))
      Next
      For Each statement In finishStatements
        .Write("        ")
        .WriteLine(statement)
      Next
      ' The closing keyword reuses elementType, so "Function" produces "End Function".
      .WriteLine("    End {0}", elementType)
    End With
  End Sub

  ''' <summary>
  ''' Emits the accessor class for one procedure. Procedures that return rows, or are used as select
  ''' views, implement the row-returning interface with load, reader and data members. All other
  ''' procedures implement the executing interface with Execute. Every parameter gets its property
  ''' code from its template before those members are written.
  ''' </summary>
  Private Shared Sub WriteProcedureDatagateCode(ByVal describerNamespace As String, ByVal procedure As Procedure, ByVal writer As System.IO.StringWriter)
    With writer
      .WriteLine()
      DataGateWriteFxCopMemberAttributes(writer)
      .WriteLine("    Public Class [Procedure{0}Accessor]", procedure.Name)
      .WriteLine("        Inherits DataGateProcedureAccessorBase")
      If procedure.ReturnsRows Or procedure.Usage = ProcedureUsage.SelectView Then
        .WriteLine("        Implements MiraRex.ApplicationCreator.IDataGateRowReturningProcedureAccessor")
      Else
        .WriteLine("        Implements MiraRex.ApplicationCreator.IDataGateExecutingProcedureAccessor")
      End If
      .WriteLine()
      .WriteLine("        Public Sub New()")
      .WriteLine("            MyBase.New({0}.DataGate.Procedures.[{1}])", describerNamespace, procedure.Name)
      .WriteLine("        End Sub")
      Dim parameterIndex As Integer
      If procedure.Parameters IsNot Nothing Then
        For Each parameter As ProcedureParameter In procedure.Parameters
          .WriteLine()
          parameter.Template.DataGateWriteProcedureAccessorParameterCode(writer, parameter, describerNamespace)
          parameterIndex += 1
        Next
      End If

      ' This condition repeats the one used for the Implements line above, so the members written
      ' here match the interface that was declared.
      If procedure.ReturnsRows Or procedure.Usage = ProcedureUsage.SelectView Then
        .WriteLine()
        .WriteLine("    Public Function LoadData() As Integer Implements MiraRex.ApplicationCreator.IDataGateRowReturningProcedureAccessor.LoadData")
        .WriteLine("        Return LoadDataInternal()")
        .WriteLine("    End Function")
        .WriteLine()
        .WriteLine("    Public Function ExecuteReader() As IDataReader Implements MiraRex.ApplicationCreator.IDataGateRowReturningProcedureAccessor.ExecuteReader")
        .WriteLine("        Return ExecuteReaderInternal()")
        .WriteLine("    End Function")
        .WriteLine()
        .WriteLine("    Public ReadOnly Property Data As DataSet Implements MiraRex.ApplicationCreator.IDataGateRowReturningProcedureAccessor.Data")
        .WriteLine("        Get")
        .WriteLine("            Return DataInternal")
        .WriteLine("        End Get")
        .WriteLine("    End Property")
        .WriteLine()
        .WriteLine("    Public ReadOnly Property FirstTable As DataTable Implements MiraRex.ApplicationCreator.IDataGateRowReturningProcedureAccessor.FirstTable")
        .WriteLine("        Get")
        .WriteLine("            Return FirstTableInternal")
        .WriteLine("        End Get")
        .WriteLine("    End Property")
        .WriteLine()
        .WriteLine("    Public ReadOnly Property FirstRow As DataRow Implements MiraRex.ApplicationCreator.IDataGateRowReturningProcedureAccessor.FirstRow")
        .WriteLine("        Get")
        .WriteLine("            Return FirstRowInternal")
        .WriteLine("        End Get")
        .WriteLine("    End Property")

        ' ReadData, ReadFirstTable and ReadFirstRow are emitted even with zero input parameters,
        ' because their names differ from the interface members. Each of them calls LoadData() and
        ' then returns the matching property.
        If procedure.Parameters IsNot Nothing Then
          Dim inputParameters = procedure.Parameters.Where(Function(para) para.Direction = ParameterDirection.Input OrElse para.Direction = ParameterDirection.InputOutput).ToList

          WriteDataGateProcedureWrapper("Function", "ReadData", describerNamespace, procedure, inputParameters, writer, "DataSet", "LoadData()", "Return Data")
          WriteDataGateProcedureWrapper("Function", "ReadFirstTable", describerNamespace, procedure, inputParameters, writer, "DataTable", "LoadData()", "Return FirstTable")
          WriteDataGateProcedureWrapper("Function", "ReadFirstRow", describerNamespace, procedure, inputParameters, writer, "DataRow", "LoadData()", "Return FirstRow")

          ' The ExecuteReader overload is written only when there are input parameters. A
          ' parameterless one would have the same signature as the ExecuteReader() interface
          ' member emitted above.
          If inputParameters.Count > 0 Then
            WriteDataGateProcedureWrapper("Function", "ExecuteReader", describerNamespace, procedure, inputParameters, writer, "IDataReader", "Return ExecuteReaderInternal()")
          End If
        End If

      Else
        .WriteLine()
        .WriteLine("    Public Function Execute() As Integer Implements MiraRex.ApplicationCreator.IDataGateExecutingProcedureAccessor.Execute")
        .WriteLine("        Return ExecuteProcedureInternal()")
        .WriteLine("    End Function")

        If procedure.Parameters IsNot Nothing Then
          ' Add wrapper functions for all call variants for the user
          Dim inputParameters = procedure.Parameters.Where(Function(para) para.Direction = ParameterDirection.Input OrElse para.Direction = ParameterDirection.InputOutput).ToList

          ' A server function must have a ReturnValue parameter, because First throws
          ' InvalidOperationException when none exists. The wrapper's return type is that
          ' parameter's property type, with "?" appended when the nullable setter style is set.
          If procedure.Usage = ProcedureUsage.ServerFunction Then
            Dim returnedType = procedure.Parameters.First(Function(para) para.Direction = ParameterDirection.ReturnValue)
            Dim returnedTypeName = returnedType.Template.DataGatePropertyTypeFullName(describerNamespace)
            If returnedType.Template.DataGateHasStyle(Field.DataGateFieldStyles.UseNullableTypeInSetterTypeParameter) Then returnedTypeName &= "?"

            ' ReadResult executes the procedure and then returns the property named after the
            ' return parameter. For a parameter named Result, the generated line is "Return
            ' Me.[Result]".
            WriteDataGateProcedureWrapper("Function", "ReadResult", describerNamespace, procedure, inputParameters, writer, returnedTypeName, "ExecuteProcedureInternal()", String.Format("Return Me.[{0}]", returnedType.Name))
          End If

          ' As with ExecuteReader, the Execute overload is skipped when there are no inputs,
          ' because it would duplicate Execute().
          If inputParameters.Count > 0 Then
            WriteDataGateProcedureWrapper("Function", "Execute", describerNamespace, procedure, inputParameters, writer, "Integer", "Return ExecuteProcedureInternal()")
          End If
        End If
      End If

      .WriteLine()
      .WriteLine("    End Class")
    End With
  End Sub

  ''' <summary>
  ''' Emits DataGateContext: constructors that forward each argument combination to
  ''' DataGateContextBase, then a lazily ensured accessor property for each non-system table in
  ''' creatable order, then one for each procedure. This is an instance method because it reads
  ''' Database.
  ''' </summary>
  Private Sub WriteDataGateContextCode(ByVal writer As System.IO.StringWriter)
    With writer
      .WriteLine("<System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Maintainability"", ""CA1506:AvoidExcessiveClassCoupling"")>")
      .WriteLine("    Public Class DataGateContext")
      .WriteLine("        Inherits DataGateContextBase")
      .WriteLine()
      .WriteLine("        Public Sub New")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(transaction As IDbTransaction)")
      .WriteLine("            MyBase.New(transaction)")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(transaction As IDbTransaction, enforceTransaction As Boolean)")
      .WriteLine("            MyBase.New(transaction, enforceTransaction)")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(useTransaction As Boolean, importStyle As DataAccessorImportStyle)")
      .WriteLine("            MyBase.New(useTransaction, importStyle)")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(transaction As IDbTransaction, importStyle As DataAccessorImportStyle)")
      .WriteLine("            MyBase.New(transaction, importStyle)")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(transaction As IDbTransaction, enforceTransaction As Boolean, importStyle As DataAccessorImportStyle)")
      .WriteLine("            MyBase.New(transaction, enforceTransaction, importStyle)")
      .WriteLine("        End Sub")
      .WriteLine()
      .WriteLine("        Public Sub New(isolationLevel As IsolationLevel, importStyle As DataAccessorImportStyle)")
      .WriteLine("            MyBase.New(isolationLevel, importStyle)")
      .WriteLine("        End Sub")


      For Each table As Table In Database.TablesInCreatableOrder
        If Not table.IsSystemTable Then
          .WriteLine()
          DataGateWriteFxCopMemberAttributes(writer)
          .WriteLine("        Public ReadOnly Property [{0}] As [{0}Accessor]", table.Name)
          .WriteLine("            Get")
          .WriteLine("                Return EnsureAccessor(Of [{0}Accessor])(Tables.[{0}])", table.Name)
          .WriteLine("            End Get")
          .WriteLine("        End Property")
        End If
      Next
      For Each procedure As Procedure In Database.Procedures
        ' Inline table functions are skipped here as in GetDataGateCode, where no accessor class
        ' is generated for them. A property here would otherwise name a class that does not exist.
        If procedure.Usage = ProcedureUsage.ServerInlineTableFunction Then Continue For

        .WriteLine()

        DataGateWriteFxCopMemberAttributes(writer)
        ' This check is case-sensitive, while the assembly-level check in GetDataGateCode
        ' upper-cases the name first. A name such as SendEmail therefore gets only the
        ' assembly-level attribute.
        If procedure.Name.Contains("EMail") Then
          .WriteLine("        <System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1702:CompoundWordsShouldBeCasedCorrectly"", MessageId:=""EMail"")>")
        End If
        .WriteLine("        Public ReadOnly Property [Procedure{0}] As [Procedure{0}Accessor]", procedure.Name)
        .WriteLine("            Get")
        .WriteLine("                Return EnsureProcedureAccessor(Of Procedure{0}Accessor)(Procedures.{0})", procedure.Name)
        .WriteLine("            End Get")
        .WriteLine("        End Property")
      Next

      .WriteLine()
      .WriteLine("    End Class")
    End With
  End Sub

  ''' <summary>
  ''' Both a null and an empty namespace raise ArgumentNullException. The namespace is substituted
  ''' into the attribute targets and into the procedure accessor constructors.
  ''' </summary>
  <CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
  Public Function GetDataGateCode(ByVal describerNamespace As String) As String
    If String.IsNullOrEmpty(describerNamespace) Then Throw New ArgumentNullException("describerNamespace")

    ' writer and mainWriter refer to the same StringWriter. The With block writes through one name
    ' and the helper calls receive the other. ToString runs before the Using block disposes the
    ' writer.
    Dim writer As System.IO.StringWriter
    Using mainWriter As New System.IO.StringWriter
      writer = mainWriter
      With writer
        .WriteLine("Option Infer On")
        .WriteLine()
        .WriteLine("Imports System.Data")
        .WriteLine("Imports System.Collections.Generic")
        .WriteLine("Imports MiraRex.ApplicationCreator")
        .WriteLine()
        ' Assembly attributes are written after the Imports lines and before the namespace
        ' declaration, which is where VB accepts assembly-level attribute blocks.
        mainWriter.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Maintainability"", ""CA1506:AvoidExcessiveClassCoupling"", Scope:=""member"", Target:=""{0}.DataGate.PropertyCacheManagement.#ResetCache()"")>", describerNamespace)
        .WriteLine()
        ' Assembly attributes iterate Database.Tables, class generation uses
        ' TablesInFriendlyNameOrder, and the context uses TablesInCreatableOrder. Each table shows
        ' up in each section unless it is a system table.
        For Each table As Table In Database.Tables
          If Not table.IsSystemTable Then table.DataGateWriteAssemblyAttributes(mainWriter, describerNamespace)
        Next
        .WriteLine()
        For Each procedure In Database.Procedures
          ' Procedures without a parameter list get no assembly attributes at all, not even the
          ' EMail suppression, although their accessor classes are still generated below.
          If procedure.Parameters Is Nothing OrElse procedure.Usage = ProcedureUsage.ServerInlineTableFunction Then Continue For

          If procedure.Name.ToUpperInvariant.Contains("EMAIL") Then
            mainWriter.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1702:CompoundWordsShouldBeCasedCorrectly"", MessageId:=""EMail"", Scope:=""type"", Target:=""{0}.DataGate.Procedure{1}Accessor"")>", describerNamespace, procedure.Name)
          End If

          For Each para In procedure.Parameters
            para.Template.DataGateWriteAssemblyAttributes(mainWriter, describerNamespace, Nothing, para)
          Next
        Next
        .WriteLine()
        .WriteLine("Namespace DataGate")

        For Each table As Table In Database.TablesInFriendlyNameOrder()
          If table.IsSystemTable Then Continue For

          WriteTableDatagateCode(describerNamespace, table, mainWriter)
        Next
        For Each procedure In Database.Procedures
          If procedure.Usage = ProcedureUsage.ServerInlineTableFunction Then Continue For

          WriteProcedureDatagateCode(describerNamespace, procedure, mainWriter)
        Next

        .WriteLine()
        WriteDataGateContextCode(mainWriter)

        .WriteLine()
        .WriteLine("End Namespace")
        Return writer.ToString
      End With
    End Using
  End Function


#End Region

#Region "Reminder Options"
  ''' <summary>
  ''' The option fields are kept so that RemoveReminders can remove exactly the instances that
  ''' EnableCheckRemindersOption added.
  ''' </summary>
  Private myReminderCheckOnStartDaysOptionField As EnumerationField
  Private myReminderCheckOnStartCreatorOptionField As EnumerationField

  ''' <summary>
  ''' Builds two user options and registers them through DefaultObjects.ApplicationDescription. The
  ''' first lets the user pick how many days of reminders to check at start, and the second picks
  ''' whose reminders are checked.
  ''' </summary>
  Private Sub EnableCheckRemindersOption()
    myReminderCheckOnStartDaysOptionField = New EnumerationField(ReminderCheckOnStartDaysOptionName, False)
    myReminderCheckOnStartDaysOptionField.FriendlyName = "Beim Start auf Wiedervorlagen prüfen für"
    With myReminderCheckOnStartDaysOptionField.Entries
      .Add(New EnumerationField.TaggedEntry(Of Integer)("No", "nein", 0))
      For Each d As Integer In New Integer() {1, 7, 14, 30, 90, 400}
        ' Invariant culture keeps the entry keys independent of the current culture. d = 7 gives
        ' key "D7" and text "7 Tage", and d = 1 takes the singular form "1 Tag".
        Dim days As String = d.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim dayName As String
        If d = 1 Then
          dayName = " Tag"
        Else
          dayName = " Tage"
        End If
        .Add(New EnumerationField.TaggedEntry(Of Integer)("D" & days, days & dayName, d))
      Next
      ' The "Full" entry carries Integer.MaxValue as its tag, so choosing any number of days
      ' compares as larger than every fixed entry; "No" carries 0.
      .Add(New EnumerationField.TaggedEntry(Of Integer)("Full", "beliebig viele Tage", Integer.MaxValue))
    End With
    myReminderCheckOnStartDaysOptionField.DefaultValue = 2
    myReminderCheckOnStartDaysOptionField.Hints.Add(New FieldGroupingHint("Wiedervorlagen"))
    DefaultObjects.ApplicationDescription.UserOptions.Add(myReminderCheckOnStartDaysOptionField)

    myReminderCheckOnStartCreatorOptionField = New EnumerationField(ReminderCheckOnStartCreatorOptionName, False)
    myReminderCheckOnStartCreatorOptionField.FriendlyName = "Beim Start Wiedervorlagen prüfen von"
    With myReminderCheckOnStartCreatorOptionField.Entries
      ' "OnlyMine" is marked as the default entry, so reminders from other users are checked only
      ' when the user chooses "All".
      .Add("OnlyMine", "nur von mir").SetDefault()
      .Add("All", "auch von anderen")
    End With
    DefaultObjects.ApplicationDescription.UserOptions.Add(myReminderCheckOnStartCreatorOptionField)
  End Sub

  Public ReadOnly Property ReminderCheckOnStartDaysOptionField As EnumerationField
    Get
      Return myReminderCheckOnStartDaysOptionField
    End Get
  End Property

  Public ReadOnly Property ReminderCheckOnStartCreatorOptionField As EnumerationField
    Get
      Return myReminderCheckOnStartCreatorOptionField
    End Get
  End Property

  ''' <summary>
  ''' The database is prepared first and the option fields are created afterwards. Each call builds
  ''' new field instances and overwrites the stored references.
  ''' </summary>
  Public Sub EnableReminders(ByVal package As UpdatePackage, ByVal readOwnRoles() As Role, ByVal readAllRoles() As Role, ByVal editOwnRoles() As Role, ByVal editAllRoles() As Role)
    Database.EnableReminders(package, readOwnRoles, readAllRoles, editOwnRoles, editAllRoles)
    EnableCheckRemindersOption()
  End Sub

  ''' <summary>
  ''' This overload forwards Nothing as the update package.
  ''' </summary>
  Public Sub EnableReminders(ByVal readOwnRoles() As Role, ByVal readAllRoles() As Role, ByVal editOwnRoles() As Role, ByVal editAllRoles() As Role)
    EnableReminders(Nothing, readOwnRoles, readAllRoles, editOwnRoles, editAllRoles)
  End Sub

  Public Sub RemoveReminders(ByVal package As UpdatePackage)
    ' Reminders must have been enabled first; a missing reminder table raises
    ' InvalidOperationException.
    If Database.ReminderTable Is Nothing Then Throw New InvalidOperationException("You cannot remove reminders if they were not enabled before.")

    ' The master form is read through Database.ReminderTable before Database.RemoveReminders is
    ' called. The option fields are removed from this instance's UserOptions.
    DefaultObjects.ApplicationDescription.MasterForms.Remove(Database.ReminderTable.MasterForm)
    UserOptions.Remove(myReminderCheckOnStartDaysOptionField)
    UserOptions.Remove(myReminderCheckOnStartCreatorOptionField)
    Database.RemoveReminders(package)
  End Sub
#End Region


End Class
