''' <summary>
''' Declares the option sets used across the application creator. The plain enumerations give every
''' member an explicit value, so the numbers stay fixed if members are reordered. The Flags
''' enumerations use single-bit members that callers combine with Or and test with And. Their
''' composite members are precomputed Or-combinations of those bits, so one value can grant several
''' options at once.
''' </summary>
Public Enum ArbitraryRestrictionDisplayStyle
  NoDisplay = 0
  ValueOnly = 1
  NameAndValue = 2
End Enum

Public Enum CsvExporterBracketStyle
  OnlyWhenNeeded = 0
  AlwaysOnStrings = 1
  Always = 2
  Never = 3
End Enum

Public Enum CsvExporterCharacterSet
  WindowsAnsi = 0
  IbmAscii = 1
  Utf7Unicode = 2
  Utf8Unicode = 3
End Enum

Public Enum DataAccessorImportStyle
  NormalInsertUpdate = 0
  ImportByPrimaryKey = 1
  ImportByImportIndex = 2
End Enum

Public Enum DataCheckResult
  OK = 0
  Warning = 1
  ErrorInData = 2
End Enum

Public Enum DataGateRowFieldValueCheckMode
  Immediately = 0
  ImmediatelyExceptDBNull = 1
  DelayedUntilSave = 2
End Enum

Public Enum FieldAlignment
  Left = 0
  Center = 1
  Right = 2
End Enum

Public Enum JoinType
  CrossJoin = 0
  InnerJoin = 1
  LeftJoin = 2
  RightJoin = 3
End Enum

''' <summary>
''' Flags lets a value carry several operations at once, for example InsertIntoFirstTable Or
''' UpdateFirstTable = 6.
''' </summary>
<Flags>
Public Enum Operations
  None = 0
  SelectFromAllTables = 1
  InsertIntoFirstTable = 2
  UpdateFirstTable = 4
  DeleteFromFirstTable = 8
  ImportIntoFirstTable = 16
  ''' <summary>
  ''' Full is the Or of all five operation bits: 1+2+4+8+16 = 31.
  ''' </summary>
  Full = 31
End Enum

Public Enum ProcedureUsage
  ActionOnly = 0
  ActionReturningData = 1
  SelectView = 2
  ServerFunction = 3
  ServerInlineTableFunction = 4
  Report = 5
End Enum

Public Enum ReportExecutionOption
  DisplayPreview = 0
  PrintToDefaultPrinter = 1
  ExportToPdf = 2
  ExportToMicrosoftExcel = 3
  ExportToImage = 4
End Enum

Public Enum ReportPageOrientation
  Portrait = 0
  Landscape = 1
End Enum

<Flags>
Public Enum RowChangeLogReasons
  None = 0
  LogInsert = 1
  LogUpdate = 2
  LogDelete = 4
  ''' <summary>
  ''' LogAll = LogInsert Or LogUpdate Or LogDelete = 1+2+4 = 7.
  ''' </summary>
  LogAll = 7
End Enum

Public Enum RowDuplicatorPermissionMode
  RespectMaxUIPermissionsAndHints = 0
  IgnoreMaxUIPermissionsButRespectHints = 1
  IgnoreMaxUIPermissionsAndIgnoreHintPermissions = 2
End Enum

Public Enum RowValidatorAction
  Warn = 0
  Abort = 1
End Enum

<Flags>
Public Enum RuntimeCalculatorInvocations
  None = 0
  OnNavigatingToRow = 1
  OnFieldValueChange = 2
  AfterSaveInTransaction = 4
  AfterSaveAfterTransaction = 8
  ''' <summary>
  ''' All covers the four invocation bits: 1+2+4+8 = 15.
  ''' </summary>
  All = 15
End Enum

<Flags>
Public Enum TableActionOptions
  None = 0
  AllowedOnUnchangedRow = 1
  AllowedOnAddedRow = 2
  AllowedOnModifiedRow = 4
  ''' <summary>
  ''' The Or of the three row states: 1+2+4 = 7. AllowedOnNoRow (8) is not part of it.
  ''' </summary>
  AllowedOnAnyAvailableRow = 7
  AllowedOnNoRow = 8
  AllowedOnMasterForm = 16
  AllowedOnDetailForm = 32
  ''' <summary>
  ''' 1072 = AllowedOnMasterForm (16) + AllowedOnDetailForm (32) + AllowedWithoutForm (1024), so it
  ''' also admits invocation without any form.
  ''' </summary>
  AllowedOnAnyForm = 1072
  ''' <summary>
  ''' 48 = 16 + 32: master or detail form only, without the AllowedWithoutForm bit that
  ''' AllowedOnAnyForm carries.
  ''' </summary>
  AllowedOnlyOnAnyForm = 48
  ''' <summary>
  ''' 1079 = AllowedOnAnyForm (1072) + AllowedOnAnyAvailableRow (7).
  ''' </summary>
  AllowedOnAnyAvailableRowOnAnyForm = 1079
  SaveBeforeInvocation = 64
  AskBeforeInvocation = 128
  WillOpenForm = 256
  RefreshFormAfterExecution = 512
  AllowedWithoutForm = 1024
  OnlyWithArbitraryRestrictionsFilled = 2048
  ''' <summary>The add/remove values step of the WinForms side leaves actions with either flag out of its action menu.</summary>
  RowInAddRemoveList = 4096
  DontShowInAddRemoveList = 8192
End Enum

Public Enum YesNoCancelValue
  Yes = 0
  No = 1
  Cancel = 2
End Enum
