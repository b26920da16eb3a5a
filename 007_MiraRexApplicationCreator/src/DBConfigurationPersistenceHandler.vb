' Stores string settings in a "Configuration" system table, with one row per option key and user
' name. The constructor adds that table to the application description. It puts a unique index on
' key plus user, gives the edit view filters on both fields, and builds a DataAccessor over that
' view. Retrieve and Store each filter the accessor down to the matching row under a lock shared
' by all instances, then read it or insert or update it.
Imports MiraRex.Configuration

Public Class DBConfigurationPersistenceHandler
    Implements IPersistenceHandler

    ''' <summary>
    ''' Upper length for the key column; the key field is built with 1 and this value.
    ''' </summary>
    Public Const MaxKeyLength As Integer = 255
    Private Const KeyFieldName As String = "OptionKey"
    Private Const UserFieldName As String = "UserName"
    Private Const DataFieldName As String = "Data"
    Private Const MaxDataLen As Integer = 2097152
    Private myAccessor As DataAccessor
    ''' <summary>
    ''' Shared, so that every instance serializes its calls. Each call reloads the one accessor's
    ''' data and then reads or changes the row it loaded.
    ''' </summary>
    Private Shared myLockObject As Object = New Object
    ''' <summary>
    ''' Throws ArgumentNullException for both Nothing and an empty key. Application scope uses the
    ''' empty user name, and User scope uses the current user. Any other scope value keeps the name
    ''' the caller passed in. Because userName is ByRef, Store writes the same name that was used to
    ''' filter.
    ''' </summary>
    Private Sub Load(ByVal key As String, ByVal scope As OptionScope, ByRef userName As String)
        If key Is Nothing OrElse key.Length = 0 Then Throw New ArgumentNullException("key")
        Select Case scope
            Case OptionScope.Application
                userName = String.Empty
            Case OptionScope.User
                userName = FieldTypes.SystemUserNameField.GetCurrentUserName()
        End Select
        ' Passes key and user name as filter values, in the order the edit view's filter fields
        ' were added.
        Me.myAccessor.LoadData(False, key, userName)
    End Sub
    Public Sub New(ByVal description As ApplicationDescription, ByVal dbFactory As IDBFactory)
        If description Is Nothing Then Throw New ArgumentNullException("description")
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        Dim tab As Table = description.Database.Tables.Add("Configuration")
        With tab
            .SetSystemTable()
            Dim keyField As FieldTypes.StringField = New FieldTypes.StringField(KeyFieldName, False, 1, MaxKeyLength)
            .Fields.Add(keyField)
            ' Application-scope rows store an empty user name, so this field gets 0 where the key
            ' field gets 1.
            Dim userField As FieldTypes.StringField = New FieldTypes.StringField(UserFieldName, False, 0, 128)
            .Fields.Add(userField)
            .Fields.Add(New FieldTypes.StringField(DataFieldName, True, 1, MaxDataLen))
            ' The unique key-plus-user index allows at most one row per option, so Retrieve and
            ' Store only look at row 0.
            With .Indexes.Add()
                .Fields.Add(keyField)
                .Fields.Add(userField)
                .Unique = True
                .SetDefault()
                .SetRowDescribing()
            End With
            With .AddEditView()
                With .ViewParts(0).ViewTables(0).FilterFields
                    .Add(keyField, True)
                    .Add(userField, True)
                End With
            End With
            ' Every role gets select, insert and update on the edit view; no delete is granted.
            For Each r As Role In description.Roles
                .EditView.Permissions.Grant(r, Operations.SelectFromAllTables Or Operations.InsertIntoFirstTable Or Operations.UpdateFirstTable)
            Next
            Me.myAccessor = New DataAccessor(dbFactory, .EditView)
        End With
    End Sub
    Public Function Retrieve(ByVal key As String, ByVal scope As OptionScope) As String Implements IPersistenceHandler.Retrieve
        SyncLock (myLockObject)
            Dim userName As String = String.Empty
            If scope = OptionScope.User Then userName = FieldTypes.SystemUserNameField.GetCurrentUserName()
            Me.Load(key, scope, userName)
            ' Nothing means no row exists. A DBNull in the data column also becomes Nothing
            ' through TryCast.
            If Me.myAccessor.Data.Tables(0).Rows.Count = 0 Then Return Nothing
            Return TryCast(Me.myAccessor.Data.Tables(0).Rows(0).Item(DataFieldName), String)
        End SyncLock
    End Function
    Public Sub Store(ByVal key As String, ByVal scope As OptionScope, ByVal value As String) Implements IPersistenceHandler.Store
        SyncLock (myLockObject)
            Dim userName As String = String.Empty
            If scope = OptionScope.User Then userName = FieldTypes.SystemUserNameField.GetCurrentUserName()
            Me.Load(key, scope, userName)
            With Me.myAccessor.Data.Tables(0).Rows
                ' A missing row is created with key, user name and value, then saved.
                If .Count = 0 Then
                    Dim dr As DataRow = Me.myAccessor.NewRow()
                    dr.Item(KeyFieldName) = key
                    dr.Item(UserFieldName) = userName
                    dr.Item(DataFieldName) = value
                    .Add(dr)
                    Me.myAccessor.SaveData()
                ElseIf Not String.Equals(value, TryCast(.Item(0).Item(DataFieldName), String)) Then
                    .Item(0).Item(DataFieldName) = value
                    Me.myAccessor.SaveData()
                End If
            End With
        End SyncLock
    End Sub
End Class
