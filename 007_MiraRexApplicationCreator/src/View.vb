' Models a named view of a database definition. The view is made of ordered parts, and each part
' holds view tables with display and filter fields. Most lookups walk the parts in order and
' return the first hit, so earlier parts take precedence. The SelectOnly and FindOnly setters keep
' FindOnly views select-only. Check validates permissions before parts, and permission lookups
' read roles from the parent definition's own parent.
Imports System.Web.UI

Imports MiraRex.Configuration


Public Class View
    Inherits ParentedNamedObject(Of DatabaseDefinition)
    Implements ICheckable


    Public Sub New(ByVal name As String, ByVal selectOnly As Boolean)
        MyBase.New(name)
        ' The flag is stored directly, bypassing the setter. This is consistent because FindOnly
        ' starts False.
        mySelectOnly = selectOnly
    End Sub

    Public Sub New(ByVal name As String, ByVal friendlyName As String, ByVal selectOnly As Boolean)
        MyBase.New(name)
        Me.FriendlyName = friendlyName
        mySelectOnly = selectOnly
    End Sub

    ''' <summary>
    ''' Field initializers run right after MyBase.New, so the part collection exists before the
    ''' constructor bodies run.
    ''' </summary>
    Private myViewParts As New ViewPartCollection(True, Me)

    Public ReadOnly Property ViewParts() As ViewPartCollection
        Get
            Return myViewParts
        End Get
    End Property

    ''' <summary>
    ''' Looks only at the first table of the first part. It returns Nothing when there are no parts
    ''' or the first part has no tables, even if later parts do have tables.
    ''' </summary>
    Public ReadOnly Property FirstViewTable() As ViewTable
        Get
            If myViewParts.Count = 0 Then
                Return Nothing
            Else
                Dim viewPart As ViewPart = myViewParts(0)
                If viewPart.ViewTables.Count = 0 Then
                    Return Nothing
                Else
                    Return viewPart.ViewTables(0)
                End If
            End If
        End Get
    End Property

    Private mySelectOnly As Boolean
    Public Property SelectOnly() As Boolean
        Get
            Return mySelectOnly
        End Get
        Set(ByVal value As Boolean)
            ' Clearing SelectOnly throws while FindOnly is True, and setting it to True always
            ' succeeds. To clear both flags, turn FindOnly off first.
            If myFindOnly And Not value Then
                Throw New InvalidOperationException("FindOnly-Views müssen SelectOnly sein.")
            Else
                mySelectOnly = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' True as soon as any part reports display fields, and False for a view without parts.
    ''' HasFilterFields works the same way for filter fields.
    ''' </summary>
    Public ReadOnly Property HasDisplayFields() As Boolean
        Get
            Dim viewPart As ViewPart
            For Each viewPart In myViewParts
                If viewPart.HasDisplayFields Then
                    Return True
                End If
            Next viewPart
            Return False
        End Get
    End Property

    Public ReadOnly Property HasFilterFields() As Boolean
        Get
            Dim viewPart As ViewPart
            For Each viewPart In myViewParts
                If viewPart.HasFilterFields Then
                    Return True
                End If
            Next viewPart
            Return False
        End Get
    End Property

    Private myPermissions As RolePermissionCollection = New RolePermissionCollection(True)
    Public ReadOnly Property Permissions() As RolePermissionCollection
        Get
            Return myPermissions
        End Get
    End Property
    Public Function GetCurrentUserPermissions(ByVal roleMembershipChecker As RoleMembershipCheckerBase) As PermissionSet
        ' Needs Parent and Parent.Parent to be set, because the role list comes from the
        ' grandparent.
        Return myPermissions.GetCurrentUserPermissions(Parent.Parent.Roles, roleMembershipChecker)
    End Function
    Public Function GetCurrentUserPermissions() As PermissionSet
        ' Same lookup, using the default role membership checker.
        Return GetCurrentUserPermissions(DefaultObjects.RoleMembershipChecker)
    End Function

    Private myFindOnly As Boolean
    Public Property FindOnly() As Boolean
        Get
            Return myFindOnly
        End Get
        Set(ByVal value As Boolean)
            ' The counterpart rule: FindOnly can become True only when SelectOnly is already True,
            ' so set SelectOnly first.
            If value And Not mySelectOnly Then
                Throw New InvalidOperationException("Nur SelectOnly-Views können FindOnly sein.")
            Else
                myFindOnly = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The two flags are passed to each part unchanged and choose which field lists it searches.
    ''' The first part that reports a hit ends the walk.
    ''' </summary>
    Public Function Contains(ByVal viewField As ViewField, ByVal searchFilterFields As Boolean, ByVal searchDisplayFields As Boolean) As Boolean
        Dim viewPart As ViewPart
        For Each viewPart In ViewParts
            If viewPart.Contains(viewField, searchFilterFields, searchDisplayFields) Then
                Return True
            End If
        Next viewPart
        Return False
    End Function

    Public Function Contains(ByVal field As Field, ByVal searchFilterFields As Boolean, ByVal searchDisplayFields As Boolean) As Boolean
        Dim viewPart As ViewPart
        For Each viewPart In ViewParts
            If viewPart.Contains(field, searchFilterFields, searchDisplayFields) Then
                Return True
            End If
        Next viewPart
        Return False
    End Function


    ''' <summary>
    ''' Returns the first matching filter field across the parts in order. The name-based variants
    ''' below follow the same pattern.
    ''' </summary>
    Public Function FindFilterField([field] As Field) As ViewField
        Dim result As ViewField
        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            result = viewPart.FindFilterField([field])
            If result IsNot Nothing Then
                Return result
            End If
        Next viewPart
        Return Nothing
    End Function
    Public Function FindFilterFieldByFieldName(ByVal fieldName As String) As ViewField
        Dim result As ViewField
        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            result = viewPart.FindFilterFieldByFieldName(fieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewPart
        Return Nothing
    End Function
    Public Function FindFilterFieldByViewFieldName(ByVal viewFieldName As String) As ViewField
        Dim result As ViewField
        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            result = viewPart.FindFilterFieldByViewFieldName(viewFieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewPart
        Return Nothing
    End Function

    Public Function FindDisplayField([field] As Field) As ViewField
        Dim result As ViewField
        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            result = viewPart.FindDisplayField([field])
            If result IsNot Nothing Then
                Return result
            End If
        Next viewPart
        Return Nothing
    End Function

    ''' <summary>
    ''' Display fields are searched across all parts before any filter field. So a display field in
    ''' a later part wins over a filter field in the first part.
    ''' </summary>
    Public Function FindViewField([field] As Field) As ViewField
        Dim result As ViewField
        result = FindDisplayField(field)
        If result Is Nothing Then
            result = FindFilterField(field)
        End If
        Return result
    End Function

    Public Function FindDisplayFieldByFieldName(ByVal fieldName As String) As ViewField
        Dim result As ViewField
        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            result = viewPart.FindDisplayFieldByFieldName(fieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewPart
        Return Nothing
    End Function
    Public Function FindDisplayFieldByViewFieldName(ByVal viewFieldName As String) As ViewField
        Dim result As ViewField
        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            result = viewPart.FindDisplayFieldByViewFieldName(viewFieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewPart
        Return Nothing
    End Function

    ''' <summary>
    ''' Overridable so that derived views can add their own checks after these. Permissions are
    ''' checked before parts.
    ''' </summary>
    Public Overridable Sub Check() Implements ICheckable.Check
        Dim perm As RolePermission
        For Each perm In myPermissions
            perm.Check()
        Next perm

        Dim viewPart As ViewPart
        For Each viewPart In myViewParts
            viewPart.Check()
        Next viewPart
    End Sub

    ''' <summary>
    ''' Walks every table of every part and demands each of the table's arbitrary restrictions,
    ''' passing tolerant through. It returns False at the first restriction whose Demand fails,
    ''' without trying the rest, and True when every demand passes or there is nothing to demand.
    ''' </summary>
    Public Function DemandArbitraryRestrictionValues(ByVal tolerant As Boolean) As Boolean
        Dim viewpart As ViewPart
        For Each viewpart In myViewParts
            Dim viewtable As ViewTable
            For Each viewtable In viewpart.ViewTables
                Dim expr As ArbitraryRestrictionExpression
                For Each expr In viewtable.Table.ArbitraryRestrictionExpressions
                    If Not expr.Restriction.Demand(tolerant) Then
                        Return False
                    End If
                Next expr
            Next viewtable
        Next viewpart
        Return True
    End Function

End Class
