' Defines the per-column detail table of the row change log: each row records one changed column
' of one logged row change, with its position, internal name, display label, readable old and new
' text, and the old and new values. The constructor builds the fields, two unique indexes and the
' value validators. RegisterVersioningScopes later adds an update package that creates GUID
' columns, fills them from the existing serialized values and indexes them. The GUID field
' properties return Nothing until that method has created them.
Option Strict On
Option Explicit On
Imports MiraRex.ApplicationCreator.FieldTypes
Namespace TableTypes
Public Class RowChangeLogFieldValueTable
    Inherits Table

    ''' <summary>Standardname der Tabelle.</summary>
    Public Const DefaultName As String = "RowChangeLogFieldValue"

    ''' <summary>
    ''' The master table is required because every detail row references one RowChangeLog entry. The
    ''' package is kept only so RegisterVersioningScopes can date its follow-up package after it.
    ''' </summary>
    Friend Sub New(ByVal package As UpdatePackage, ByVal masterTable As RowChangeLogTable)
        MyBase.New(DefaultName)
        If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")

        FriendlyName = "Datensatzänderungs-Feldinhalt"
        ManyRowsExpected = True
        myPackage = package

        ' Many detail rows point to one log entry, one per changed column.
        myRowChangeLogField = New ReferenceField(masterTable, False, ReferenceField.ReferenceType.OneToMany, True)
        Fields.Add(myRowChangeLogField)
        ' Position of the column within its log entry; negative values are outside the allowed
        ' range of 0 to Integer.MaxValue.
        myFieldIndexField = New IntegerField("FieldIndex", False, 0, Integer.MaxValue)
        myFieldIndexField.UserInterface = Field.UserInterfaceOption.Hidden
        Fields.Add(myFieldIndexField)
        myFieldNameField = New FieldNameField("FieldName", False)
        myFieldNameField.UserInterface = Field.UserInterfaceOption.Hidden
        Fields.Add(myFieldNameField)
        myFieldFriendlyNameField = New StringField("FieldFriendlyName", False, 1, 256)
        myFieldFriendlyNameField.FriendlyName = "Feldbezeichnung"
        Fields.Add(myFieldFriendlyNameField)
        ' Both text fields may be null and otherwise hold 1 to 1000 characters, so they carry a
        ' readable summary rather than the stored value itself.
        myOldValueTextField = New StringField("OldValueText", True, 1, 1000)
        myOldValueTextField.FriendlyName = "Vorheriger Feldinhalt"
        Fields.Add(myOldValueTextField)
        myNewValueTextField = New StringField("NewValueText", True, 1, 1000)
        myNewValueTextField.FriendlyName = "Neuer Feldinhalt"
        Fields.Add(myNewValueTextField)

        ' The value is kept either in this serialized field or in the blob field below. Both
        ' default to DBNull.
        myOldValueField = New SerializableValueField(Of Object)("OldValue", True, DBNull.Value)
        myOldValueField.UserInterface = Field.UserInterfaceOption.Hidden
        Fields.Add(myOldValueField)
        myNewValueField = New SerializableValueField(Of Object)("NewValue", True, DBNull.Value)
        myNewValueField.UserInterface = Field.UserInterfaceOption.Hidden
        Fields.Add(myNewValueField)
        myOldBlobValueField = New BlobField("OldBlobValue", True)
        myOldBlobValueField.UserInterface = Field.UserInterfaceOption.Hidden
        Fields.Add(myOldBlobValueField)
        myNewBlobValueField = New BlobField("NewBlobValue", True)
        myNewBlobValueField.UserInterface = Field.UserInterfaceOption.Hidden
        Fields.Add(myNewBlobValueField)
        ' Unique on (log entry, FieldIndex): an entry may have indexes 0, 1 and 2, but never two
        ' rows with index 1.
        With Indexes.Add
            .Unique = True
            With .Fields
                .Add(myRowChangeLogField)
                .Add(myFieldIndexField)
            End With
            DefaultIndex = Indexes(Indexes.Count - 1)
        End With
        ' A second unique key on (log entry, FieldName) keeps one row per column name for each
        ' entry. It also describes rows and matches rows on import.
        With Indexes.Add
            .Unique = True
            With .Fields
                .Add(myRowChangeLogField)
                .Add(myFieldNameField)
            End With
            RowDescribingIndex = Indexes(Indexes.Count - 1)
            ImportIndex = RowDescribingIndex
        End With

        ' Each validator pairs a serializable value field with its blob counterpart and aborts the
        ' row by the ZeroOrOneNotNull rule. Old and new values are checked separately, so the old
        ' value can use the blob field while the new one uses the serialized field.
        RowValidators.Add(New RowValidatorTypes.FieldsNotNullRowValidator(RowValidatorAction.Abort, RowValidatorTypes.FieldsNotNullRowValidator.CheckType.ZeroOrOneNotNull, New Field() {myOldValueField, myOldBlobValueField}))
        RowValidators.Add(New RowValidatorTypes.FieldsNotNullRowValidator(RowValidatorAction.Abort, RowValidatorTypes.FieldsNotNullRowValidator.CheckType.ZeroOrOneNotNull, New Field() {myNewValueField, myNewBlobValueField}))
        MaxUIOperations = Operations.SelectFromAllTables
    End Sub

#Region " Feldreferenzen "

    Private ReadOnly myRowChangeLogField As ReferenceField
    Private ReadOnly myFieldIndexField As IntegerField
    Private ReadOnly myFieldNameField As FieldNameField
    Private ReadOnly myFieldFriendlyNameField As StringField
    Private ReadOnly myOldValueTextField As StringField
    Private ReadOnly myNewValueTextField As StringField
    Private ReadOnly myOldValueField As SerializableValueField(Of Object)
    Private ReadOnly myOldBlobValueField As BlobField
    Private ReadOnly myNewValueField As SerializableValueField(Of Object)
    Private ReadOnly myNewBlobValueField As BlobField

    ''' <summary>Feld, das auf den zugehörigen RowChangeLog-Eintrag verweist.</summary>
    Public ReadOnly Property RowChangeLogField() As ReferenceField
        Get
            Return myRowChangeLogField
        End Get
    End Property
    ''' <summary>Feld, das die Reihenfolge der geänderten Felder in Bezug auf den RowChangeLog-Eintrag beschreibt.</summary>
    Public ReadOnly Property FieldIndexField() As IntegerField
        Get
            Return myFieldIndexField
        End Get
    End Property
    ''' <summary>Feld, das den internen Feldnamen derjenigen Spalte beschreibt, deren Wert geändert wurde.</summary>
    Public ReadOnly Property FieldNameField() As FieldNameField
        Get
            Return myFieldNameField
        End Get
    End Property
    ''' <summary>Feld, das die ursprüngliche Feldbeschriftung der Spalte enthält, deren Wert geändert wurde.</summary>
    Public ReadOnly Property FieldFriendlyNameField() As StringField
        Get
            Return myFieldFriendlyNameField
        End Get
    End Property
    ''' <summary>Feld, das einen Text über den Feldinhalt vor der Änderung enthält.</summary>
    Public ReadOnly Property OldValueTextField() As StringField
        Get
            Return myOldValueTextField
        End Get
    End Property
    ''' <summary>Feld, das einen Text über den Feldinhalt nach der Änderung enthält.</summary>
    Public ReadOnly Property NewValueTextField() As StringField
        Get
            Return myNewValueTextField
        End Get
    End Property
    ''' <summary>Feld, das den Feldinhalt vor der Änderung speichert, falls es sich <strong>nicht</strong> um einen BLOB handelt.</summary>
    Public ReadOnly Property OldValueField() As SerializableValueField(Of Object)
        Get
            Return myOldValueField
        End Get
    End Property
    ''' <summary>Feld, das den Feldinhalt nach der Änderung speichert, falls es sich <strong>nicht</strong> um einen BLOB handelt.</summary>
    Public ReadOnly Property NewValueField() As SerializableValueField(Of Object)
        Get
            Return myNewValueField
        End Get
    End Property
    ''' <summary>Feld, das den Feldinhalt vor der Änderung speichert, falls es sich um einen BLOB handelt.</summary>
    Public ReadOnly Property OldBlobValueField() As BlobField
        Get
            Return myOldBlobValueField
        End Get
    End Property
    ''' <summary>Feld, das den Feldinhalt nach der Änderung speichert, falls es sich um einen BLOB handelt.</summary>
    Public ReadOnly Property NewBlobValueField() As BlobField
        Get
            Return myNewBlobValueField
        End Get
    End Property

    ''' <summary>
    ''' May be Nothing; RegisterVersioningScopes then falls back to GuidValueFieldsIntroductionTime.
    ''' </summary>
    Private ReadOnly myPackage As UpdatePackage

    ''' <summary>
    ''' Not ReadOnly and not set in the constructor: these stay Nothing unless
    ''' RegisterVersioningScopes creates them.
    ''' </summary>
    Private myOldGuidValueField As GuidField
    Private myNewGuidValueField As GuidField

    ''' <summary>Feld, das den Feldinhalt vor der Änderung speichert, falls es sich um einen GUID-Wert handelt.</summary>
    Public ReadOnly Property OldGuidValueField() As GuidField
        Get
            Return myOldGuidValueField
        End Get
    End Property
    ''' <summary>Feld, das den Feldinhalt nach der Änderung speichert, falls es sich um einen GUID-Wert handelt.</summary>
    Public ReadOnly Property NewGuidValueField() As GuidField
        Get
            Return myNewGuidValueField
        End Get
    End Property

#End Region

    ''' <summary><c>true</c>.</summary>
    Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Registers the GUID column upgrade once per application. If the scope ID is already present,
    ''' nothing is added and this instance's GUID fields stay Nothing.
    ''' </summary>
    Public Overrides Sub RegisterVersioningScopes(ByVal application As ApplicationDescription)
        MyBase.RegisterVersioningScopes(application)
        If application Is Nothing Then Throw New ArgumentNullException("application")

        Const includesScopeVersioningGuidValueFields As String = "{5FE648A2-1658-44D7-9C9B-BAA4EF11B346}"
        Dim scopeId As New Guid(includesScopeVersioningGuidValueFields)
        If Not application.VersioningScopes.Contains(scopeId) Then
            Dim versioningScope As New VersioningScope(scopeId, GetType(RowChangeLogFieldValueTable).Name)
            application.VersioningScopes.Add(versioningScope)

            Dim definitionDate As Date
            ' The package must come after the package this table was defined in. Example: if that
            ' package is dated ten minutes after GuidValueFieldsIntroductionTime, the new package
            ' is dated eleven minutes after it. An earlier, equal or missing package date uses the
            ' constant itself.
            If myPackage IsNot Nothing AndAlso myPackage.DefinitionDate > GuidValueFieldsIntroductionTime Then
                definitionDate = myPackage.DefinitionDate.AddMinutes(1)
            Else
                definitionDate = GuidValueFieldsIntroductionTime
            End If
            Dim updatePackage As UpdatePackage = versioningScope.UpdatePackages.Add(New UpdatePackage(definitionDate))

            ' The fields are created here rather than in the constructor, so they exist only
            ' through this update package.
            myOldGuidValueField = New GuidField("OldGuidValue", True)
            myOldGuidValueField.UserInterface = Field.UserInterfaceOption.Hidden
            myNewGuidValueField = New GuidField("NewGuidValue", True)
            myNewGuidValueField.UserInterface = Field.UserInterfaceOption.Hidden
            ' The columns must be added before the SQL updates below, which write into them.
            updatePackage.UpdateActions.Add(New UpdateActions.AddField(Me, myOldGuidValueField))
            updatePackage.UpdateActions.Add(New UpdateActions.AddField(Me, myNewGuidValueField))

            ' Uses the native SQL Server table name, because the statements below are raw SQL.
            Dim tableName As String = SqlServer.SqlScriptCreator.GetNativeTableName(Me)
            ' Copies old values that are stored as serialized XML and tagged as a guid type into
            ' OldGuidValue. The LIKE pattern requires an 8-4-4-4-12 run of single-character
            ' wildcards. Rows with other value types keep a null GUID column. The timeout is 2 ×
            ' 60 = 120 seconds.
            updatePackage.UpdateActions.Add( _
             New UpdateActions.DirectSql(application, "UPDATE " & tableName & " SET OldGuidValue = OldValue.value('/*[1]', 'UNIQUEIDENTIFIER') WHERE CONVERT(NVARCHAR(MAX), OldValue) LIKE N'<anytype %d1p1:type=""q1:guid"">________-____-____-____-____________</anytype>'")). _
             CommandTimeoutSeconds = 2 * 60
            updatePackage.UpdateActions.Add( _
             New UpdateActions.DirectSql(application, "UPDATE " & tableName & " SET NewGuidValue = NewValue.value('/*[1]', 'UNIQUEIDENTIFIER') WHERE CONVERT(NVARCHAR(MAX), NewValue) LIKE N'<anytype %d1p1:type=""q1:guid"">________-____-____-____-____________</anytype>'")). _
             CommandTimeoutSeconds = 2 * 60

            ' The indexes are added after the back-fill, so they are built over already populated
            ' columns. Unique is not set on them, unlike the constructor's indexes.
            Dim index As New Index(Me)
            index.Fields.Add(myOldGuidValueField)
            updatePackage.UpdateActions.Add(New UpdateActions.AddIndex(index))
            index = New Index(Me)
            index.Fields.Add(myNewGuidValueField)
            updatePackage.UpdateActions.Add(New UpdateActions.AddIndex(index))
        End If
    End Sub
    ''' <summary>
    ''' Lower bound for the date of the GUID update package.
    ''' </summary>
    Private Const GuidValueFieldsIntroductionTime As Date = #3/16/2017 1:25:00 PM#

End Class
End Namespace
