' Roles are named objects owned by an ApplicationDescription and compared by reference.
' RoleCollection creates roles by name and writes them out as an HTML table sorted by name. Each
' row links to a RolePermission_ bookmark that must be written elsewhere in the same document.
' SimpleRolesCollection is a plain collection of unique Role references.
Imports MiraRex.Utilities.Collections

Public Class Role
    Inherits ParentedNamedObject(Of ApplicationDescription)
    Implements IEquatable(Of Role)

    Public Sub New(ByVal name As String, ByVal friendlyName As String)
        MyBase.New(name)
        MyBase.FriendlyName = friendlyName
    End Sub

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Public Property AllowSysAdminServerRole() As Boolean

    ''' <summary>
    ''' Equality is identity, so two distinct Role objects with the same name are unequal, and
    ''' Nothing yields False.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As Role) As Boolean Implements IEquatable(Of Role).Equals
        Return other Is Me
    End Function

End Class

Public Class RoleCollection
    Inherits NamedObjectCollection(Of ApplicationDescription, Role)

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As ApplicationDescription)
        MyBase.New(checkChanges, parent)
    End Sub

    Public Overloads Function Add(ByVal name As String) As Role
        Return MyBase.Add(New Role(name))
    End Function

    Public Overloads Function Add(ByVal name As String, ByVal friendlyName As String) As Role
        Return MyBase.Add(New Role(name, friendlyName))
    End Function

    Public Sub Document(ByVal doc As HtmlDocumenter)
        ' Raises the heading level for the Roles section; it is lowered again at the end of this
        ' method, so the two calls must stay paired.
        doc.IncreaseHeadingLevel()
        doc.Bookmark("Roles")
        doc.Heading(String.Format(Globalization.CultureInfo.InvariantCulture, "Roles ({0})", Me.Count))
        doc.TableBegin()
        doc.TableRowBegin()
        doc.TableCell("Role")
        doc.TableCell("SysAdmin Server Role allowed")
        doc.TableCell("Description")
        doc.TableRowEnd()

        ' Rows are ordered by Name, not by insertion order. For example, a role named Admin links
        ' to the bookmark RolePermission_Admin.
        For Each currentRole As Role In From r In Me Order By r.Name
            doc.TableRowBegin()
            doc.TableCellBegin()
            doc.BookmarkLinkBegin(String.Concat("RolePermission_", currentRole.Name))
            doc.NamedObject(currentRole, False, False)
            doc.BookmarkLinkEnd()
            doc.TableCellEnd()
            doc.TableCell(currentRole.AllowSysAdminServerRole.ToString)
            doc.TableCell(currentRole.Description)
            doc.TableRowEnd()
        Next
        doc.TableEnd()
        doc.DecreaseHeadingLevel()
    End Sub

End Class

''' <summary>
''' Represents a simple, private view on the list of roles
''' used by modules like ConfigurationSecurityCodeGenerator.
''' This collection contains exactly all Roles granted the given
''' Operation.
''' </summary>
Public Class SimpleRolesCollection
    Inherits UniqueReferenceItemsCollection(Of Role)

    ''' <summary>
    ''' Starts empty; callers fill it with the roles that were granted an operation.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class
