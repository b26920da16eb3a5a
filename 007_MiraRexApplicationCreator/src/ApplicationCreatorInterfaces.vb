Imports System.IO

Public Interface IAdHocAnalysisQueryDefinitionCompleter
  Sub CompleteQuery(ByVal query As AdHocAnalysis.QueryDefinition)
End Interface

Public Interface IApplicationDescriber
  ReadOnly Property ApplicationDescription As ApplicationDescription
End Interface

Public Interface IAutoProcess
  Sub AutoProcess()
End Interface

Public Interface ICheckable
  Sub Check()
End Interface

Public Interface ICheckableFromParentTable
  Sub CheckFromParentTable(ByVal parentTable As Table)
End Interface

Public Interface IConnectionStringGetter
  ReadOnly Property ConnectionString As String
End Interface

Public Interface IConstantGetter
  Function GetValue() As Object
End Interface

''' <summary>
''' Creates the database specific objects.
''' </summary>
Public Interface IDBFactory
  ''' <summary>
  ''' These return provider-neutral interfaces, so callers stay independent of the concrete
  ''' database classes.
  ''' </summary>
  Function CreateConnection() As IDbConnection
  Function CreateCommand() As IDbCommand
  Function CreateDataAdapter(ByVal view As View, ByVal connection As IDbConnection, ByVal useImport As Boolean) As IDbDataAdapter
  Function CreateDataAdapter(ByVal criteria As SearchCriteriaCollection, ByVal connection As IDbConnection) As IDbDataAdapter
  Function CreateDataAdapter(ByVal criteria As SearchCriteriaCollection, ByVal connection As IDbConnection, ByVal fieldsToReturn As ViewField()) As IDbDataAdapter
  Function CreateDataAdapter(ByVal procedure As Procedure, ByVal connection As IDbConnection) As IDbDataAdapter
  ''' <summary>
  ''' allowCustomPrecedingOrderByExpression has the same meaning as the SqlStatementStyles flag of
  ''' the same name.
  ''' </summary>
  Function CreateDataAdapter(ByVal query As AdHocAnalysis.QueryDefinition, ByVal allowCustomPrecedingOrderByExpression As Boolean) As IDbDataAdapter
  Function CreateDatabaseRealizer() As IDatabaseRealizer
  ''' <summary>
  ''' Returns True if ex is meant for the end user. userFriendlyMessage is ByRef and receives the
  ''' text.
  ''' </summary>
  Function IsUserException(ByVal ex As Exception, ByRef userFriendlyMessage As String) As Boolean
  Function GetParameterName(ByVal restriction As ArbitraryRestriction) As String
End Interface

Public Interface IDataExporter
  ''' <summary>
  ''' Both overloads return an Integer. The second takes any number of extra values as an Object
  ''' array.
  ''' </summary>
  Function ExportData(ByVal accessor As DataAccessor) As Integer
  Function ExportData(ByVal accessor As DataAccessor, ByVal ParamArray parameters As Object()) As Integer
End Interface

Public Interface IDataGateExecutingProcedureAccessor
  Function Execute() As Integer
End Interface

''' <summary>
''' Converts between a poor (stored) and a rich (full fledged) type.
''' </summary>
Public Interface IDataGateRichTyped(Of TPoor, TRich)
  ''' <summary>
  ''' The two functions convert in opposite directions between the stored form TPoor and the
  ''' working form TRich.
  ''' </summary>
  Function ConvertToRich(ByVal value As TPoor) As TRich
  Function ConvertToPoor(ByVal value As TRich) As TPoor
End Interface

Public Interface IDataGateRowReturningProcedureAccessor
  Function LoadData() As Integer
  Function ExecuteReader() As IDataReader
  ReadOnly Property Data As DataSet
  ReadOnly Property FirstTable As DataTable
  ReadOnly Property FirstRow As DataRow
End Interface

Public Interface IDataGateSmallTableAccessor
  Function LoadAll() As Integer
End Interface

''' <summary>
''' The New constraint lets implementations create TRow instances themselves.
''' </summary>
Public Interface IDataGateSmallTableAccessor(Of TRow As {DataGateRowBase, New})
  Function LoadAllRows() As DataGateRowBaseCollection(Of TRow)
End Interface

''' <summary>
''' A database realizer is also a version update actor, so it reports progress and sees
''' AbortRequested.
''' </summary>
Public Interface IDatabaseRealizer
  Inherits IVersionUpdateActor
  Property Describer As IApplicationDescriber
  Property VersionAccessor As DatabaseVersionAccessor
  Property ForceRecreateSupportObjects As Boolean
End Interface

Public Interface IDocumentAsProperty
  Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter)
End Interface

Public Interface IExcludePropertyFromDocumentation
  Function ExcludeFullTypeNameFromDocumentation() As Boolean
  Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
End Interface

Public Interface IFileDataExporter
  Inherits IDataExporter
  Property FileName As String
End Interface

Public Interface IObjectModelCreator
  Function GetObjectModelCode(ByVal description As ApplicationDescription) As String
End Interface

Public Interface IRowChangeLogFilter
  ''' <summary>
  ''' Returns RowChangeLogReasons flags, so one result can combine insert, update and delete.
  ''' </summary>
  Function ShallLog(ByVal ruleArgs As RowBasedBusinessRuleBase.InterceptionArgs, ByVal row As DataRow) As RowChangeLogReasons
End Interface

Public Interface IRowDescriptionFormatter
  Function FormatDescription(ByVal data As RowDescriptionData) As String
End Interface

Public Interface IRowRestrictionExpressionBuilder
  ''' <summary>
  ''' Returns True when an expression was found and hands it back through the ByRef parameter.
  ''' </summary>
  Function ExpressionFound(ByVal builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean
End Interface

''' <summary>
''' Works as a pair around serialization: prepare before it, recover after it.
''' </summary>
Public Interface ISerializationPreparation
  Sub PrepareForSerialization()
  Sub RecoverFromSerialization()
End Interface

Public Interface ISpecialProcedureAction
  Sub Execute(ByVal args As SpecialProcedureActionArguments)
End Interface

Public Interface IStringEncrypter
  ''' <summary>
  ''' Gives the encrypted length for a given unencrypted length, so storage can be sized before
  ''' encrypting.
  ''' </summary>
  Function MaxEncryptedLength(ByVal maxUnencryptedLength As Integer) As Integer
  Function Encrypt(ByVal unencrypted As String) As String
  Function Decrypt(ByVal encrypted As String) As String
End Interface

Public Interface IStringSimilarityChecker
  Function AreSimilar(ByVal text1 As String, ByVal text2 As String) As Boolean
  Property MinimumDifferences As Integer
End Interface

Public Interface ITableDependentRowRestrictionExpressionBuilder
  Function ExpressionFound(ByVal builder As RowRestrictionBuilder, ByVal table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
End Interface

Public Interface ITextDocumenter
  Sub Document(ByVal transaction As IDbTransaction, ByVal writer As TextWriter)
End Interface

Public Interface IUnitTestTransacted
  Property UnitTestTransaction As IDbTransaction
End Interface

''' <summary>
''' Lets business logic interact with the user interface.
''' </summary>
Public Interface IUserInterfaceConnector
  Sub EnableControl(ByVal field As Field, ByVal enabled As Boolean)
  Sub SetFocus(ByVal field As Field)
  ''' <summary>
  ''' style picks OK/Cancel or Yes/No wording, and the Boolean is the user's answer.
  ''' </summary>
  Function QueryConfirmation(ByVal message As String, ByVal style As ConfirmationStyle) As Boolean
  Sub DisplayMessage(ByVal message As String, ByVal isErrorMessage As Boolean)
  Function QueryYesNoCancel(ByVal message As String) As YesNoCancelValue
  ReadOnly Property RuntimeCalculatedValues As FieldValuePairCollection

  ''' <summary>
  ''' The values are explicit, so OKCancel is 0 and therefore the default.
  ''' </summary>
  Enum ConfirmationStyle
    OKCancel = 0
    YesNo = 1
  End Enum
End Interface

Public Interface IVersionable
  Sub RegisterVersioningScopes(ByVal application As ApplicationDescription)
End Interface
