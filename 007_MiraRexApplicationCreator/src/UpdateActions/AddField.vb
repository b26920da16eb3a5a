' Records the addition of a column to a table, both in the in-memory model and as SQL. Each
' constructor passes the application (the table's grandparent) to the base class. It then calls
' AddLocalOrUpdateField, which inserts the field at the requested place, patches the table's views
' and stores the native table name and the column script as strings.
' GetSqlServerVersioningUpdateStatements only formats those two stored strings, so it reflects the
' field as it was when the action was built.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
  Public Class AddField

    Inherits UpdateActionBase

#Region "Fields"

    Private myNativeTableName As String
    Private myFieldScript As String

#End Region 'Fields

#Region "Constructors"

    ''' <summary>
    ''' With no existing field passed, the field is appended to the end of the table, and the
    ''' AfterExistingField argument has no effect in that branch.
    ''' </summary>
    Public Sub New( _
     ByVal table As Table, _
     ByVal field As Field)

      MyBase.New(table.Parent.Parent)

      AddLocalOrUpdateField(table, field, Nothing, AddLocation.AfterExistingField)

    End Sub

    ''' <summary>
    ''' Inserts field immediately before beforeExistingField, in the table that owns that field.
    ''' </summary>
    Public Sub New( _
      ByVal beforeExistingField As Field, _
      ByVal field As Field)

      MyBase.New(beforeExistingField.Parent.Parent.Parent)

      AddLocalOrUpdateField(beforeExistingField.Parent, field, _
        beforeExistingField, AddLocation.BeforeExistingField)

    End Sub

    Public Sub New(ByVal existingField As Field, ByVal field As Field, _
                   ByVal location As AddLocation)

      MyBase.New(existingField.Parent.Parent.Parent)

      AddLocalOrUpdateField(existingField.Parent, field, existingField, location)

    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Throws ArgumentNullException for a missing table or field, then flags the field as added by
    ''' this action. BeforeExistingField inserts at the existing field's index, which pushes that
    ''' field one place right. AfterExistingField targets index + 1 and uses Add when that equals
    ''' Count. Example: with 4 fields and the existing field at index 3, pos = 4 = Count, so the new
    ''' field is appended.
    ''' </summary>
    Private Sub AddLocalOrUpdateField( _
     ByVal table As Table, _
     ByVal field As Field, _
     ByVal existingField As Field, _
     ByVal location As AddLocation)

      If table Is Nothing Then
        Throw New ArgumentNullException("table")
      End If

      If field Is Nothing Then
        Throw New ArgumentNullException("field")
      End If

      field.AddedByAddFieldUpdateAction = True

      If existingField Is Nothing Then

        table.Fields.Add(field)
      Else

        Select Case location

          Case AddLocation.BeforeExistingField
            table.Fields.Insert(table.Fields.IndexOf(existingField), field)
          Case AddLocation.AfterExistingField
            Dim pos As Integer = table.Fields.IndexOf(existingField) + 1
            If pos = table.Fields.Count Then
              table.Fields.Add(field)
            Else
              table.Fields.Insert(pos, field)
            End If
        End Select

      End If

      AdjustViews(table, field)

      myNativeTableName = SqlServer.SqlScriptCreator.GetNativeTableName(table)
      myFieldScript = field.GetSqlServerFieldScript(0)

    End Sub

    ''' <summary>
    ''' Adds the new field to the display fields of the first view table of the first view part, for
    ''' both the edit view and the get-by-import-key view when each exists. It then resets the
    ''' table's views and rebuilds every reference field's detail view. This assumes each such view
    ''' has at least one part and one view table.
    ''' </summary>
    Private Sub AdjustViews(ByVal table As Table, ByVal field As Field)
      ' add field to first view part's first table:

      If table.EditView IsNot Nothing Then
        table.EditView.ViewParts(0).ViewTables(0).DisplayFields.Add(field)
      End If

      If table.GetByImportKeyView IsNot Nothing Then
        table.GetByImportKeyView.ViewParts(0).ViewTables(0).DisplayFields.Add(field)
      End If

      table.ResetViews()

      For Each item As Field In table.Fields
        Dim reference As ReferenceField = TryCast(item, ReferenceField)
        If reference IsNot Nothing Then
          If reference.DetailView IsNot Nothing Then
            ' The old view is kept before removal so its permissions can be copied onto the
            ' freshly added detail view; without this the rebuilt view would lose them.
            Dim detailView As View = reference.DetailView
            reference.RemoveDetailView()
            reference.AddDetailView()
            detailView.Permissions.CopyPermissionsTo(reference.DetailView.Permissions, True)
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Produces one ALTER TABLE ... ADD statement, then CRLF, GO and CRLF, so the statement ends
    ''' its own batch.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

      Return String.Format( _
        "ALTER TABLE {0} ADD {1};{2}GO{2}", _
        myNativeTableName, myFieldScript, vbCrLf)
    End Function

#End Region 'Methods

#Region "Enums"

    Public Enum AddLocation
      BeforeExistingField = 0
      AfterExistingField = 1
    End Enum

#End Region 'Enums

  End Class
End Namespace
