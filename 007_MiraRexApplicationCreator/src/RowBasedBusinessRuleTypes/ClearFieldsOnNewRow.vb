' Sets chosen columns to DBNull on every newly added row just before it is saved. Each constructor
' checks its input and keeps only column names. InterceptBeforeSave then reads and writes each
' added DataRow by those names, so the columns must exist in the rows passed in at save time.
Imports System.Collections.Generic
Imports System.Data
Imports MiraRex.ApplicationCreator.DataAccessorTypes

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Implements a rule that clears selected fields when a new row is created.
  ''' </summary>
  Public Class ClearFieldsOnNewRow : Inherits RowBasedBusinessRuleBase
#Region " Constructors "
#Region " public Sub New(ParamArray fields As Field()) "
    ''' <summary>
    ''' Creates a new ClearFieldsOnNewRow instance that clears the given fields on all detail rows when new detail rows are added.
    ''' </summary>
    Public Sub New(ByVal ParamArray fields As Field())
      MyBase.New()

      ' A null array and an empty array both raise ArgumentNullException, so at least one field is
      ' required.
      If fields Is Nothing OrElse fields.Length = 0 Then
        Throw New ArgumentNullException("fields")
      End If
      If fields.Any(Function(f As Field) f Is Nothing) Then
        Throw New ArgumentException("fields must not contain empty elements.", "fields")
      End If
      ' Each field's parent table is compared by reference with the first field's parent, so
      ' fields taken from two tables fail here.
      If fields.FirstOrDefault(Function(f As Field) Not (f.Parent Is fields(0).Parent)) IsNot Nothing Then
        Throw New ArgumentException("fields must all belong to the same table.", "fields")
      End If

      ' Only the names are kept, because the rule later reaches the columns by name in each
      ' DataRow.
      myFieldNames = fields.Select(Function(f As Field) f.Name)
    End Sub
#End Region
#Region " Public Sub New(table As Table, ParamArray fieldNames As String) "
    Public Sub New(ByVal table As Table, ByVal ParamArray fieldNames As String())
      MyBase.New()
      If table Is Nothing Then Throw New ArgumentNullException("table")
      If fieldNames Is Nothing OrElse fieldNames.Length = 0 Then Throw New ArgumentNullException("fieldNames")
      ' Null and empty names are both rejected.
      If fieldNames.FirstOrDefault(Function(n As String) String.IsNullOrEmpty(n)) IsNot Nothing Then
        Throw New ArgumentException("fieldNames must not contain empty elements.", "fieldNames")
      End If
      ' Each name must be found in table.Fields; the check runs once here and not again at save
      ' time.
      If fieldNames.FirstOrDefault(Function(n As String) Not table.Fields.Contains(n)) IsNot Nothing Then
        Throw New ArgumentException("fieldNames must all belong to table.", "fieldNames")
      End If

      myFieldNames = fieldNames
    End Sub
#End Region
#End Region

#Region " Private properties "
    Private myFieldNames As IEnumerable(Of String)
#End Region

#Region " public Overrides Sub InterceptBeforeSave(args As DataLayer.InterceptionArgs) "
    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")
      For Each changedRow As DataRow In args.ChangedRows
        ' Only rows in the Added state are cleared; modified rows keep their values.
        If changedRow.RowState = DataRowState.Added Then
          For Each columnName As String In myFieldNames
            ' Columns that are already null are skipped, so no needless assignment is made.
            If Not Convert.IsDBNull(changedRow(columnName)) Then
              changedRow(columnName) = DBNull.Value
            End If
          Next
        End If
      Next
    End Sub
#End Region

  End Class
End Namespace
