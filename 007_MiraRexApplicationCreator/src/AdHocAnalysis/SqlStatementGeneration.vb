Option Strict On
Option Explicit On

Imports System.Text
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities.Enums

Namespace AdHocAnalysis

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' These flags define different options for building the SQL Server query.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  <Flags>
  Public Enum SqlStatementStyles
    ''' <summary>
    ''' Each flag is a distinct power of two, so styles combine with Or and are tested with And.
    ''' None means that no option is set.
    ''' </summary>
    None = 0
    ''' <summary>If this flag is set, the Where condition builder creates parameters using the actual values (literals) instead of using parameter names.</summary>
    UseLiteralValuesForParameters = 1
    ''' <summary>If this flag is set, for fields of tables that reference other tables to show their human readable value the SQL Statement is supplemented using the human readable representation of the referenced row. Otherwise the row's foreign key is returned.</summary>
    SupplementFieldsWithHumanReadableRepresentation = 2
    ''' <summary>If this flag is set, output columns (referenced fields and fields marked as being output fields) are given aliases containing an ASCII human readable text suitable for headings.</summary>
    UseAsciiHumanReadableAliasNameSuffix = 4
    ''' <summary>If this flag is set, the UniqueIdentifier fields are returned as Text not as UniqueIdentifier fields. UniqueIdentifiers tend to be unhandy when sorting or aggregating on them.</summary>
    ReturnGuidsAsText = 8
    ''' <summary>This flag notes that fields that have no ASCII human readable equivalent shall be suppressed, i.e. not included in the Query.</summary>
    SuppressNotHumanReadableFields = 16
    ''' <summary>Signals that the target database accepts an ORDER BY clause preceding the query in the given format.</summary>
    AllowCustomPrecedingOrderByExpression = 32
    ''' <summary>Asked for by the Word live link, which cannot take large numbers; the statement builder does not read it.</summary>
    NoLargeNumbers = 64
    ''' <summary>Asked for by the Excel live link, whose statements must fit 255 characters; the wizard checks the length itself.</summary>
    MaximumLength255 = 128
  End Enum


  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Defines the different options for determining which records are to be returned in the
  ''' result set (and how many).
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum TopClauseStyle
    ''' <summary>
    ''' The values are implicit, 0 to 2. AllRows is 0, so it is what a TopClauseStyle variable holds
    ''' until it is assigned.
    ''' </summary>
    AllRows
    TopNRows
    TopNPercent
  End Enum

End Namespace
