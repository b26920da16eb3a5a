' A ViewField wraps a table Field chosen for a ViewTable. It holds a read-only flag, an
' exact-filter flag, a preferred order and hints. When it is attached to a view table inside a
' view part, it takes the part's next preferred order. If the part then holds several view tables,
' it also prefixes its name with the table alias. ViewFieldCollection adds, finds and removes view
' fields by Field reference or by name. It only accepts fields whose parent is the collection's
' own Table.
Imports System.Diagnostics.CodeAnalysis

''' -----------------------------------------------------------------------------
''' Project	 : MiraRex.ApplicationCreator
''' Class	 : ViewField
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' A field selected in a View.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class ViewField
    Inherits ParentedNamedObject(Of ViewTable)
    Implements IHintable, IPreferredOrder, ICheckable

    ''' <summary>
    ''' Shared by both constructors. The friendly name is copied from the field only here, so later
    ''' changes to the field's friendly name are not picked up.
    ''' </summary>
    Private Sub SetProperties(ByVal field As Field, ByVal isReadOnly As Boolean)
        If field Is Nothing Then Throw New ArgumentNullException("field")

        myField = field
        myIsReadOnly = isReadOnly

        FriendlyName = myField.FriendlyName
    End Sub

    Private myField As Field

    ''' <summary>
    ''' Runs on every parent change, so each attach uses up a new order number. For example, with
    ''' alias "Cust", field "Name" and two view tables in the part, the name becomes "CustName".
    ''' Fields attached while the part holds only one view table keep their plain name.
    ''' </summary>
    Private Sub ViewField_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        If Not (Parent Is Nothing) AndAlso Not (Parent.Parent Is Nothing) Then
            PreferredOrder = Parent.Parent.NextPreferredOrder

            If Not (myField Is Nothing) AndAlso Parent.Parent.ViewTables.Count > 1 Then Name = String.Concat(Parent.AliasName, Me.Field.Name)
        End If
    End Sub

    Public Sub New(ByVal field As Field, ByVal isReadOnly As Boolean)
        MyBase.New(field.Name)

        SetProperties(field, isReadOnly)
    End Sub

    Public Sub New(ByVal field As Field, ByVal name As String, ByVal isReadOnly As Boolean)
        MyBase.New(name)

        SetProperties(field, isReadOnly)
        Me.Name = name
    End Sub

    Public ReadOnly Property Field() As Field
        Get
            Return myField
        End Get
    End Property

    Public ReadOnly Property IsSystemField() As Boolean
        Get
            Return myField.IsSystemField
        End Get
    End Property

    Public ReadOnly Property IsUserField() As Boolean
        Get
            Return Not myField.IsSystemField
        End Get
    End Property

    Private myIsReadOnly As Boolean
    Public Property IsReadOnly() As Boolean
        Get
            Return myIsReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Without an underlying field, only True is accepted. When a field is present, both
            ' values are allowed.
            If myField Is Nothing And Not Value Then Throw New InvalidOperationException("IsReadOnly kann bei Expression-Feldern nicht auf False gesetzt werden.")

            myIsReadOnly = Value
        End Set
    End Property

    Private myForceExactFilter As Boolean
    Public Property ForceExactFilter() As Boolean
        Get
            Return myForceExactFilter
        End Get
        Set(ByVal Value As Boolean)
            myForceExactFilter = Value
        End Set
    End Property

    Private myPreferredOrder As Integer
    Public Property PreferredOrder() As Integer Implements IPreferredOrder.PreferredOrder
        Get
            Return myPreferredOrder
        End Get
        Set(ByVal Value As Integer)
            myPreferredOrder = Value
        End Set
    End Property

    Private myHints As New HintBaseCollection(Me)
    Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
        Get
            Return myHints
        End Get
    End Property

    ''' <summary>
    ''' Only the hints are checked. The field and flags are not validated here.
    ''' </summary>
    Public Sub Check() Implements ICheckable.Check
        Hints.Check()
    End Sub
End Class

''' -----------------------------------------------------------------------------
''' Project	 : MiraRex.ApplicationCreator
''' Class	 : ViewFieldCollection
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Collection of ViewField.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class ViewFieldCollection
    Inherits NamedObjectCollection(Of ViewTable, ViewField)

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As ViewTable)
        MyBase.New(checkChanges, parent)
    End Sub

    ''' <summary>
    ''' The table test compares object references. A field already in the collection returns its
    ''' existing ViewField, and the isReadOnly given in the call is ignored.
    ''' </summary>
    Public Overloads Function Add(ByVal field As Field, ByVal isReadOnly As Boolean) As ViewField
        If field Is Nothing Then Throw New ArgumentNullException("field")

        ' Check for equal references (and not work around IEquatable)
        If Not field.Parent Is Parent.Table Then Throw New ArgumentException(String.Format("Feld {0} gehört nicht zu Tabelle {1}.", field.Name, Parent.Table.Name))

        If Contains(field) Then Return Find(field)

        Dim theViewField As New ViewField(field, isReadOnly)
        MyBase.Add(theViewField)

        Return theViewField
    End Function

    ''' <summary>
    ''' Unlike the overload above, this one does not check for duplicates, so one field can be added
    ''' several times under different names.
    ''' </summary>
    Public Overloads Function Add(ByVal field As Field, ByVal name As String, ByVal isReadOnly As Boolean) As ViewField
        If field Is Nothing Then Throw New ArgumentNullException("field")

        ' Check for equal references (and not work around IEquatable)
        If Not field.Parent Is Parent.Table Then Throw New ArgumentException(String.Format("Feld {0} gehört nicht zu Tabelle {1}.", field.Name, Parent.Table.Name))

        Dim theViewField As New ViewField(field, name, isReadOnly)
        MyBase.Add(theViewField)

        Return theViewField
    End Function

    ''' <summary>
    ''' Fields added this way are editable.
    ''' </summary>
    Public Overloads Function Add(ByVal field As Field) As ViewField
        Return Me.Add(field, False)
    End Function

    Public Overloads Sub Remove(ByVal field As Field)
        MyBase.Remove(Me.Find(field))
    End Sub

    ''' <summary>
    ''' The collection is cleared first, then every field of the table is added in the table's
    ''' order, all editable.
    ''' </summary>
    Public Sub AddAllFields()
        Clear()

        For Each field As Field In Parent.Table.Fields
            Add(field)
        Next
    End Sub

    ''' <summary>
    ''' Matches by reference to the underlying Field, not by name.
    ''' </summary>
    Public Overloads Function Contains(ByVal field As Field) As Boolean
        For Each viewField As ViewField In Me
            If viewField.Field Is field Then Return True
        Next

        Return False
    End Function

    Public Function Find(ByVal field As Field) As ViewField
        For Each viewField As ViewField In Me
            If viewField.Field Is field Then Return viewField
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first view field whose underlying field has this name. View field names can
    ''' differ because of alias prefixes or explicit names, and FindByViewFieldName matches those
    ''' instead.
    ''' </summary>
    Public Function FindByFieldName(ByVal fieldName As String) As ViewField
        For Each viewField As ViewField In Me
            If viewField.Field.Name = fieldName Then Return viewField
        Next

        Return Nothing
    End Function

    Public Function FindByViewFieldName(ByVal viewFieldName As String) As ViewField
        For Each viewField As ViewField In Me
            If viewField.Name = viewFieldName Then Return viewField
        Next

        Return Nothing
    End Function
End Class
