Imports MiraRex.Utilities.Collections

''' <summary>
''' Represents a set of Permissions on a single Resource or Object for one
''' particular Role.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1711:IdentifiersShouldNotHaveIncorrectSuffix")> _
Public Class RolePermission
    Implements ICheckable
    Implements IUniqueProperty(Of Role)

    Private myRole As Role
    Private myPermissionSet As New PermissionSet
    ' After SELECT and INSERT INTO ... SELECT, the newly
    ' inserted records have to be selected again because
    ' of ID request handling over SELECT SCOPE_IDENTITY. 
    ' Hence, the row retrieving is restricted to the
    ' visible rows only. This restriction could lead to a
    ' permission problem, if, e.g., the user deos not have the
    ' permission to see all rows, but the ones just inserted do
    ' not match the VisibleRows restriction beeing inserted.
    ' Because it is mainly created for the view procedures 
    ' and for them it does not make any sense to insert
    ' a record, which is not visible as well, this restriction
    ' should only be set when the INSERT and the SELECT
    ' are done from the same procedure. This is the default
    ' and the main use case - package external inserts are mainly
    ' for applications which act as supply chain interfaces etc.
    ' In the future, if an access restriction for a record modification
    ' is needed, an OnBeforeModify handler could be provided for
    ' the views. But for this main use case, the restriction of INSERT
    ' is suiteable to have the correct permissions
    Private myInsertSelectableRowsOnly As Boolean = True
    Private mySelectRestriction As IRowRestrictionExpression
    Private myAdditionalInsertRestriction As IRowRestrictionExpression
    Private myAdditionalUpdateRestriction As IRowRestrictionExpression
    Private myAdditionalDeleteRestriction As IRowRestrictionExpression

    Public Sub New(ByVal role As Role)
        MyBase.New()
        ' A RolePermission always has a role, since the role is its key within
        ' RolePermissionCollection.
        If role Is Nothing Then Throw New ArgumentNullException("role")
        myRole = role
    End Sub

    Public ReadOnly Property Role() As Role
        Get
            Return myRole
        End Get
    End Property

    Public ReadOnly Property PermissionSet() As PermissionSet
        Get
            Return myPermissionSet
        End Get
    End Property

    Public Property SelectRestriction() As IRowRestrictionExpression
        Get
            Return mySelectRestriction
        End Get
        Set(ByVal value As IRowRestrictionExpression)
            mySelectRestriction = value
        End Set
    End Property

    Public Property InsertVisibleRowsOnly() As Boolean
        Get
            Return myInsertSelectableRowsOnly
        End Get
        Set(ByVal value As Boolean)
            myInsertSelectableRowsOnly = value
        End Set
    End Property

    Public Property AdditionalInsertRestriction() As IRowRestrictionExpression
        Get
            Return myAdditionalInsertRestriction
        End Get
        Set(ByVal value As IRowRestrictionExpression)
            myAdditionalInsertRestriction = value
        End Set
    End Property


    Public Property AdditionalUpdateRestriction() As IRowRestrictionExpression
        Get
            Return myAdditionalUpdateRestriction
        End Get
        Set(ByVal value As IRowRestrictionExpression)
            myAdditionalUpdateRestriction = value
        End Set
    End Property

    Public Property AdditionalDeleteRestriction() As IRowRestrictionExpression
        Get
            Return myAdditionalDeleteRestriction
        End Get
        Set(ByVal value As IRowRestrictionExpression)
            myAdditionalDeleteRestriction = value
        End Set
    End Property

    ''' <summary>
    ''' Applies one expression to insert, update and delete; the select restriction is left
    ''' unchanged.
    ''' </summary>
    Public Sub SetAdditionalModifyRestrictions(ByVal restriction As IRowRestrictionExpression)
        myAdditionalDeleteRestriction = restriction
        myAdditionalInsertRestriction = restriction
        myAdditionalUpdateRestriction = restriction
    End Sub

    Default Public Property Restriction(ByVal operation As Operations) As IRowRestrictionExpression
        Get
            ' Only these four single operation values have a restriction. Combined flags or
            ' any other value throw, and so do HasRestriction and HasRowRestrictions for them.
            Select Case operation
                Case Operations.SelectFromAllTables
                    Return mySelectRestriction
                Case Operations.InsertIntoFirstTable
                    Return myAdditionalInsertRestriction
                Case Operations.UpdateFirstTable
                    Return myAdditionalUpdateRestriction
                Case Operations.DeleteFromFirstTable
                    Return myAdditionalDeleteRestriction
                Case Else
                    Throw New ArgumentException("Für diese Operation existiert keine Restriction.", "operation")
            End Select
        End Get
        Set(ByVal value As IRowRestrictionExpression)
            Select Case operation
                Case Operations.SelectFromAllTables
                    mySelectRestriction = value
                Case Operations.InsertIntoFirstTable
                    myAdditionalInsertRestriction = value
                Case Operations.UpdateFirstTable
                    myAdditionalUpdateRestriction = value
                Case Operations.DeleteFromFirstTable
                    myAdditionalDeleteRestriction = value
                Case Else
                    Throw New ArgumentException("Für diese Operation existiert keine eigene Restriction.", "operation")
            End Select
        End Set
    End Property

    Public Function HasRestriction(ByVal operation As Operations) As Boolean
        Return Me(operation) IsNot Nothing
    End Function

    Public Sub Check() Implements ICheckable.Check
        ' Only restrictions that are set are checked; an unset one means no restriction for
        ' that operation.
        If Me.mySelectRestriction IsNot Nothing Then Me.mySelectRestriction.Check()
        If Me.myAdditionalInsertRestriction IsNot Nothing Then Me.myAdditionalInsertRestriction.Check()
        If Me.myAdditionalUpdateRestriction IsNot Nothing Then Me.myAdditionalUpdateRestriction.Check()
        If Me.myAdditionalDeleteRestriction IsNot Nothing Then Me.myAdditionalDeleteRestriction.Check()
    End Sub

    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of Role).OnUniquePropertyChanged
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub

    ' Notwendige Deklaration, um die ueber Interface IUniqueProperty(Of Role)
    ' angeforderten Events in dieser Klasse zu implementieren
    Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of Role).UniquePropertyChanged

    Public ReadOnly Property UniquePropertyValue() As Role Implements IUniqueProperty(Of Role).UniquePropertyValue
        Get
            ' The role is assigned only in the constructor, so this unique value never changes
            ' for an instance.
            Return myRole
        End Get
    End Property

    Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of Role)) Implements IUniqueProperty(Of Role).OnUniquePropertyChanging
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    ' Notwendige Deklaration, um die ueber Interface IUniqueProperty(Of Role)
    ' angeforderten Events in dieser Klasse zu implementieren
    Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of Role)) Implements IUniqueProperty(Of Role).UniquePropertyChanging

End Class

''' <summary>
''' Represents a collection of RolePermission objects. This collection can
''' express all permissions for a single Resource or Object, no matter whether
''' independant or dependand of a Procedure or Property.
''' </summary>
Public Class RolePermissionCollection
    Inherits UniquePropertyItemsCollection(Of Role, RolePermission)
    Implements IDocumentAsProperty

    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub

    Public Function FindOrAdd(ByVal role As Role) As RolePermission
        If role Is Nothing Then Throw New ArgumentNullException("role")
        For Each permission As RolePermission In Me
            ' Roles are matched by reference, so a different Role object with the same name
            ' gets its own entry.
            If permission.Role Is role Then Return permission
        Next
        Dim result As New RolePermission(role)
        MyBase.Add(result)
        Return result
    End Function

    Public Function GrantedRoles(ByVal operation As Operations) As SimpleRolesCollection
        ' return a simple collection containing exactly all Roles granted the
        ' given Operation
        Dim result As New SimpleRolesCollection
        ' fill the collection
        For Each permission As RolePermission In Me
            If permission.PermissionSet.IsGranted(operation) Then
                ' Each granted role appears only once in the result.
                If Not result.Contains(permission.Role) Then
                    result.Add(permission.Role)
                End If
            End If
        Next
        Return result
    End Function

    Public Function Grant(ByVal role As Role, ByVal operations As Operations) As RolePermission
        Dim result As RolePermission = FindOrAdd(role)
        result.PermissionSet.Grant(operations)
        Return result
    End Function

    Public Function Grant(ByVal role As Role, ByVal permissions As PermissionSet) As RolePermission
        Dim result As RolePermission = FindOrAdd(role)
        ' Replaces the role's operations instead of merging them, unlike the Operations
        ' overload, which only adds bits.
        result.PermissionSet.Operations = permissions.Operations
        Return result
    End Function

    ''' <summary>
    ''' Revoking for a role without an entry still adds one, with no operations granted.
    ''' </summary>
    Public Function Revoke(ByVal role As Role, ByVal operation As Operations) As RolePermission
        Dim result As RolePermission = FindOrAdd(role)
        result.PermissionSet.Revoke(operation)
        Return result
    End Function

    Public Function GetCurrentUserPermissions( _
    ByVal roles As RoleCollection, _
    ByVal roleMembershipChecker As RoleMembershipCheckerBase) As PermissionSet
        Dim result As New PermissionSet()
        For Each currentRole As Role In roles
            ' FindOrAdd adds an empty RolePermission for every member role not yet present, so
            ' this query can grow the collection.
            If roleMembershipChecker(currentRole) Then result.Grant(FindOrAdd(currentRole).PermissionSet.Operations)
        Next
        Return result
    End Function

    Public Function GetCurrentUserPermissions() As PermissionSet
        Return GetCurrentUserPermissions(DefaultObjects.ApplicationDescription.Roles, DefaultObjects.RoleMembershipChecker)
    End Function

    Friend Sub CopyPermissionsTo( _
        ByVal target As RolePermissionCollection, _
        ByVal copyRowRestrictions As Boolean)
        For Each permission As RolePermission In Me
            ' this will retrieve the rolePermission for this role
            ' in the other collection and transfer the PermissionSet.
            ' If there is an expression on the source, it will be
            ' identical to the result of this method
            Dim otherRolePermission As RolePermission = target.Grant(permission.Role, permission.PermissionSet)
            ' Without copyRowRestrictions the target keeps whatever restrictions it already
            ' had.
            If copyRowRestrictions Then
                otherRolePermission.AdditionalDeleteRestriction = permission.AdditionalDeleteRestriction
                otherRolePermission.AdditionalInsertRestriction = permission.AdditionalInsertRestriction
                otherRolePermission.AdditionalUpdateRestriction = permission.AdditionalUpdateRestriction
                otherRolePermission.InsertVisibleRowsOnly = permission.InsertVisibleRowsOnly
                otherRolePermission.SelectRestriction = permission.SelectRestriction
            End If
            otherRolePermission = Nothing
        Next
    End Sub

    Public Function HasRowRestrictions(ByVal operation As Operations) As Boolean
        For Each permission As RolePermission In Me
            ' True as soon as any single role has a restriction for the operation.
            If permission.HasRestriction(operation) Then Return True
        Next
        Return False
    End Function

    Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty

        ' documentation is done from Classes, not from their collections
        ' This is the place for collections which don't have any documentation themselves.
    End Sub

End Class
