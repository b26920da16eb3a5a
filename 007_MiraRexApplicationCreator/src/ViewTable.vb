' A ViewTable places a Table in a ViewPart. It holds an alias, display and filter field
' collections, an optional reference field, and an optional referenced view table that sets the
' join type. ViewTableCollection gives each view table a unique alias and finds entries by table,
' table name or reference. Its Check calls each entry's Check.
Imports System.Diagnostics.CodeAnalysis

''' -----------------------------------------------------------------------------
''' Project	 : MiraRex.ApplicationCreator
''' Class	 : ViewTable
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' A table in a View.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Partial Public Class ViewTable
    Inherits ParentedNamedObject(Of ViewPart)
    Implements ICheckable

    Private myTable As Table
    Private myReference As FieldTypes.ReferenceField

    Public Sub New(ByVal table As Table)
        MyBase.New(table.Name)

        myTable = table
    End Sub

    Public ReadOnly Property Table() As Table
        Get
            Return myTable
        End Get
    End Property

    ''' <summary>
    ''' A reference is accepted only if its grandparent is the same object as this table's parent.
    ''' Otherwise InvalidOperationException is thrown.
    ''' </summary>
    Public Property Reference() As FieldTypes.ReferenceField
        Get
            Return myReference
        End Get
        Set(ByVal Value As FieldTypes.ReferenceField)
            If Value.Parent.Parent Is myTable.Parent Then
                myReference = Value
            Else
                Throw New InvalidOperationException("Reference muss aus der selben Datenbank wie Table stammen.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both collections are created with this ViewTable as parent, which gives ViewField's
    ''' ParentChanged handler access to the alias and the view part.
    ''' </summary>
    Private myDisplayFields As New ViewFieldCollection(True, Me)
    Public ReadOnly Property DisplayFields() As ViewFieldCollection
        Get
            Return myDisplayFields
        End Get
    End Property

    Private myFilterFields As New ViewFieldCollection(True, Me)
    Public ReadOnly Property FilterFields() As ViewFieldCollection
        Get
            Return myFilterFields
        End Get
    End Property

    Public ReadOnly Property HasDisplayFields() As Boolean
        Get
            Return myDisplayFields.Count() > 0
        End Get
    End Property

    Public ReadOnly Property HasFilterFields() As Boolean
        Get
            Return myFilterFields.Count() > 0
        End Get
    End Property

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so this reads as (filter search AndAlso in filters)
    ''' OrElse (display search AndAlso in displays). With both flags False, the result is False.
    ''' </summary>
    Public Function Contains(ByVal viewField As ViewField, ByVal searchFilterFields As Boolean, ByVal searchDisplayFields As Boolean) As Boolean
        Return searchFilterFields AndAlso FilterFields.Contains(viewField) OrElse searchDisplayFields AndAlso DisplayFields.Contains(viewField)
    End Function

    Public Function Contains(ByVal field As Field, ByVal searchFilterFields As Boolean, ByVal searchDisplayFields As Boolean) As Boolean
        Return searchFilterFields AndAlso FilterFields.Contains(field) OrElse searchDisplayFields AndAlso DisplayFields.Contains(field)
    End Function

    ''' <summary>
    ''' When no alias is set, the table name is returned. Setting an alias also sets Name, so the
    ''' name the collection uses matches the alias.
    ''' </summary>
    Private myAliasName As Identifier
    Public Property AliasName() As String
        Get
            If myAliasName Is Nothing Then Return myTable.Name

            Return myAliasName.Name
        End Get
        Set(ByVal Value As String)
            myAliasName = New Identifier(Value)
            Name = Value
        End Set
    End Property

    Private myReferencedViewTable As ViewTable
    ''' <summary>
    ''' Setting a view table switches the join to InnerJoin, and clearing it resets the join to
    ''' CrossJoin. Any JoinType set earlier is overwritten, so set JoinType after this property. The
    ''' target must be in the same ViewPart and must not be this table.
    ''' </summary>
    Public Property ReferencedViewTable() As ViewTable
        Get
            Return myReferencedViewTable
        End Get
        Set(ByVal Value As ViewTable)
            If Value Is Nothing Then
                myReferencedViewTable = Nothing
                myJoinType = JoinType.CrossJoin
            Else
                If Value Is Me Then Throw New ArgumentException("ReferencedViewTable darf nicht auf sich selbst zeigen.")

                If Parent Is Value.Parent Then
                    myReferencedViewTable = Value
                    myJoinType = JoinType.InnerJoin
                Else
                    Throw New ArgumentException("ReferencedViewTable muss zum selben ViewPart gehören.")
                End If
            End If
        End Set
    End Property

    Private myJoinType As JoinType
    ''' <summary>
    ''' Any join other than CrossJoin needs a referenced view table to be set first. Otherwise
    ''' InvalidOperationException is thrown.
    ''' </summary>
    Public Property JoinType() As JoinType
        Get
            Return myJoinType
        End Get
        Set(ByVal Value As JoinType)
            If Value <> JoinType.CrossJoin And myReferencedViewTable Is Nothing Then Throw New InvalidOperationException("Ohne ReferencedViewTable kann JoinType nur auf CrossJoin gesetzt werden.")

            myJoinType = Value
        End Set
    End Property

    Private myUseNativeTable As Boolean
    Public Property UseNativeTable() As Boolean
        Get
            Return myUseNativeTable
        End Get
        Set(ByVal Value As Boolean)
            myUseNativeTable = Value
        End Set
    End Property

    Public Sub Check() Implements ICheckable.Check
    End Sub
End Class

''' -----------------------------------------------------------------------------
''' Project	 : MiraRex.ApplicationCreator
''' Class	 : ViewTableCollection
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Collection of ViewTable.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class ViewTableCollection
    Inherits NamedObjectCollection(Of ViewPart, ViewTable)
    Implements ICheckable

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As ViewPart)
        MyBase.New(checkChanges, parent)
    End Sub

    ''' <summary>
    ''' The table's own name is used as the alias base.
    ''' </summary>
    Public Overloads Function Add(ByVal table As Table) As ViewTable
        Return Add(table, table.Name)
    End Function

    ''' <summary>
    ''' Each time a match is found, the scan starts again with a new number. If "Order" is taken,
    ''' "Order2" is tried. If that is taken too, "Order3" is tried, and so on until no view table
    ''' has the alias.
    ''' </summary>
    Public Overloads Function Add(ByVal table As Table, ByVal aliasNameBase As String) As ViewTable
        Dim sequenceNumber As Integer = 1, aliasName As String = aliasNameBase
        Dim nameFound As Boolean

        Do
            nameFound = False
            For Each viewTable As ViewTable In Me
                If viewTable.AliasName = aliasName Then
                    sequenceNumber += 1
                    aliasName = aliasNameBase & sequenceNumber.ToString()
                    nameFound = True
                    Exit For
                End If
            Next
        Loop While nameFound

        Dim theViewTable As New ViewTable(table)
        theViewTable.AliasName = aliasName
        MyBase.Add(theViewTable)

        Return theViewTable
    End Function

    Public Overloads Function Add(ByVal tableName As String) As ViewTable
        Return Add(tableName, tableName)
    End Function

    ''' <summary>
    ''' The table name is looked up in Parent.Parent.Parent.Tables and then handled like the Table
    ''' overload.
    ''' </summary>
    Public Overloads Function Add(ByVal tableName As String, ByVal aliasNameBase As String) As ViewTable
        Return Add(Parent.Parent.Parent.Tables(tableName), aliasNameBase)
    End Function

    ''' <summary>
    ''' Matches the underlying table name, not the alias. When a table appears several times, the
    ''' first one in the collection is returned.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal tableName As String) As ViewTable
        Get
            For Each viewTable As ViewTable In Me
                If viewTable.Table.Name = tableName Then Return viewTable
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Matches by table reference and returns the first hit, or Nothing.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
    Default Public Overloads ReadOnly Property Item(ByVal table As Table) As ViewTable
        Get
            For Each viewTable As ViewTable In Me
                If viewTable.Table Is table Then Return viewTable
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Both checks compare references. Passing Nothing for referencedViewTable matches view tables
    ''' that have no referenced view table.
    ''' </summary>
    Public Function FindByReference(ByVal referenceField As FieldTypes.ReferenceField, ByVal referencedViewTable As ViewTable) As ViewTable
        For Each viewTable As ViewTable In Me
            If viewTable.Reference Is referenceField And viewTable.ReferencedViewTable Is referencedViewTable Then Return viewTable
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Matches only when both the table and the reference field are the same objects. Returns the
    ''' first hit, or Nothing.
    ''' </summary>
    Public Function FindByReference(ByVal table As Table, ByVal reference As FieldTypes.ReferenceField) As ViewTable
        For Each viewTable As ViewTable In Me
            If viewTable.Table Is table AndAlso viewTable.Reference Is reference Then Return viewTable
        Next

        Return Nothing
    End Function

    Public Sub Check() Implements ICheckable.Check
        For Each viewTable As ViewTable In Me
            viewTable.Check()
        Next
    End Sub
End Class
