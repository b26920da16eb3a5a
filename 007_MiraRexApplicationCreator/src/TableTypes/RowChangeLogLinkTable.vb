' Defines the link table between change log entries and the rows of one change-logged table. It
' holds two read-only reference fields, one to the log entry and one to the changed row. Each log
' entry may be linked once, and rows are listed per changed row. A runtime calculator displays the
' changed field values.
Option Strict On
Option Explicit On
Namespace TableTypes
''' <summary>
''' Verknüpft ChangeLog-Einträge mit den zugehörigen, geänderten Datensätzen
''' </summary>
''' <remarks>
''' Die Tabelle hat den Namen <strong>ProtokollierteTabelleProtokoll</strong>! Das heißt,
''' wenn die ursprüngliche Tabelle <em>Mitarbeiter</em> hieß, wird die entstandene LinkTable
''' <em>MitarbeiterProtokoll</em> genannt.
''' </remarks>
Public Class RowChangeLogLinkTable
    Inherits Table

    ''' <summary>
    ''' Both arguments must be non-null because they are dereferenced at once to build the name. For
    ''' example, tables with the friendly names "Employee" and "Change log" give the friendly name
    ''' "Employee - Change log".
    ''' </summary>
    Friend Sub New(ByVal rowChangeLogTable As RowChangeLogTable, ByVal changeLoggedTable As Table)
        MyBase.New(changeLoggedTable.Name & rowChangeLogTable.Name)

        FriendlyName = changeLoggedTable.FriendlyName & " - " & rowChangeLogTable.FriendlyName
        ManyRowsExpected = True

        ' OneToOne: each log entry belongs to exactly one link row, while one changed row
        ' (OneToMany) may gather many entries.
        myRowChangeLogField = New FieldTypes.ReferenceField(rowChangeLogTable, False, FieldTypes.ReferenceField.ReferenceType.OneToOne, True)
        myRowChangeLogField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        Fields.Add(myRowChangeLogField)
        myChangeLoggedRowField = New FieldTypes.ReferenceField(changeLoggedTable, False, FieldTypes.ReferenceField.ReferenceType.OneToMany, True)
        myChangeLoggedRowField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        Fields.Add(myChangeLoggedRowField)

        ' The unique default index enforces the one-to-one link: a log entry cannot be linked to
        ' two rows.
        With Indexes.Add
            .Unique = True
            .Fields.Add(myRowChangeLogField)
            DefaultIndex = Indexes(Indexes.Count - 1)
        End With
        ' The changed row comes first, so all log entries of one row are found by the index
        ' prefix. Including the log entry keeps the key unique.
        With Indexes.Add
            .Unique = True
            With .Fields
                .Add(myChangeLoggedRowField)
                .Add(myRowChangeLogField)
            End With
            RowDescribingIndex = Indexes(Indexes.Count - 1)
        End With

        MaxUIOperations = Operations.SelectFromAllTables
        ' Receives this table so the calculator can reach both reference fields.
        RuntimeCalculators.Add(New RuntimeCalculatorTypes.ChangedFieldValueDisplay(Me))
    End Sub

    Private ReadOnly myRowChangeLogField As FieldTypes.ReferenceField
    Private ReadOnly myChangeLoggedRowField As FieldTypes.ReferenceField

    ''' <summary>Referenzfeld auf den betroffenen RowChangeLog-Eintrag.</summary>
    Public ReadOnly Property RowChangeLogField() As FieldTypes.ReferenceField
        Get
            Return myRowChangeLogField
        End Get
    End Property
    ''' <summary>Referenzfeld auf die geänderte Tabellenzeile.</summary>
    Public ReadOnly Property ChangeLoggedRowField() As FieldTypes.ReferenceField
        Get
            Return myChangeLoggedRowField
        End Get
    End Property
    ''' <summary>Die Tabelle, in der die geloggten Einträge gespeichert sind.</summary>
    Public ReadOnly Property RowChangeLogTable() As RowChangeLogTable
        Get
            ' The cast holds because the constructor always creates this field with a
            ' RowChangeLogTable as its master.
            Return CType(RowChangeLogField.MasterTable, RowChangeLogTable)
        End Get
    End Property

    ''' <summary><c>true</c>.</summary>
    Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace
