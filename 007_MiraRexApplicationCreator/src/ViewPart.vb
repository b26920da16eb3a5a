''' <summary>
''' Groups the view tables of one part of a view and answers lookups over them in table order, first
''' hit winning. The table collection is created on first access, so all members go through
''' ViewTables rather than the field. The part also hands out increasing preferred-order numbers and
''' can return all its display or filter fields sorted by them. ViewPartCollection in the same file
''' creates parts by name and checks them.
''' </summary>
Public Class ViewPart
    Inherits ParentedNamedObject(Of View)
    Implements ICheckable

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Friend Function NextPreferredOrder() As Integer
        ' Each call bumps the counter before returning it, so numbers run 1, 2, 3 within this part
        ' and are never reset.
        myNextPreferredOrder += 1
        Return myNextPreferredOrder
    End Function

    Private myViewTables As ViewTableCollection
    Private myNextPreferredOrder As Integer

    Public ReadOnly Property ViewTables() As ViewTableCollection
        Get
            ' Created lazily, with change checking and this part as parent. A part whose tables
            ' were never asked for therefore still shows an empty collection.
            If myViewTables Is Nothing Then
                myViewTables = New ViewTableCollection(True, Me)
            End If
            Return myViewTables
        End Get
    End Property

    Public ReadOnly Property HasDisplayFields() As Boolean
        Get
            Dim viewTable As ViewTable
            ' True as soon as any table reports display fields, and False when the part has no
            ' tables.
            For Each viewTable In ViewTables
                If viewTable.HasDisplayFields Then
                    Return True
                End If
            Next viewTable
            Return False
        End Get
    End Property

    Public ReadOnly Property HasFilterFields() As Boolean
        Get
            Dim viewTable As ViewTable
            For Each viewTable In ViewTables
                If viewTable.HasFilterFields Then
                    Return True
                End If
            Next viewTable
            Return False
        End Get
    End Property

    Public Function Contains(ByVal viewField As ViewField, ByVal searchFilterFields As Boolean, ByVal searchDisplayFields As Boolean) As Boolean
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            ' Tables are asked in collection order, and the first that reports the field ends the
            ' search.
            If viewTable.Contains(viewField, searchFilterFields, searchDisplayFields) Then
                Return True
            End If
        Next viewTable
        Return False
    End Function


    Public Function Contains([field] As Field, ByVal searchFilterFields As Boolean, ByVal searchDisplayFields As Boolean) As Boolean
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            If viewTable.Contains(field, searchFilterFields, searchDisplayFields) Then
                Return True
            End If
        Next viewTable
        Return False
    End Function

    Public Function FindFilterField([field] As Field) As ViewField
        Dim result As ViewField
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            ' For a field that appears in two tables, the entry from the earlier table is
            ' returned. The other Find methods below behave the same way on their own field lists.
            result = viewTable.FilterFields.Find(field)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewTable
        Return Nothing
    End Function

    Public Function FindFilterFieldByFieldName(ByVal fieldName As String) As ViewField
        Dim result As ViewField
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            result = viewTable.FilterFields.FindByFieldName(fieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewTable
        Return Nothing
    End Function
    Public Function FindFilterFieldByViewFieldName(ByVal viewFieldName As String) As ViewField
        Dim result As ViewField
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            result = viewTable.FilterFields.FindByViewFieldName(viewFieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewTable
        Return Nothing
    End Function

    Public Function FindDisplayField([field] As Field) As ViewField
        Dim result As ViewField
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            result = viewTable.DisplayFields.Find([field])
            If result IsNot Nothing Then
                Return result
            End If
        Next viewTable
        Return Nothing
    End Function
    Public Function FindDisplayFieldByFieldName(ByVal fieldName As String) As ViewField
        Dim result As ViewField
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            result = viewTable.DisplayFields.FindByFieldName(fieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewTable
        Return Nothing
    End Function
    Public Function FindDisplayFieldByViewFieldName(ByVal viewFieldName As String) As ViewField
        Dim result As ViewField
        Dim viewTable As ViewTable
        For Each viewTable In ViewTables
            result = viewTable.DisplayFields.FindByViewFieldName(viewFieldName)
            If result IsNot Nothing Then
                Return result
            End If
        Next viewTable
        Return Nothing
    End Function

    ''' <summary>
    ''' Returs the ViewField objects of the DisplayFields of all ViewTabes of this ViewPart in the order given by the
    ''' PreferredOrder property of the ViewFields. If two ViewFields have the same PreferredOrder,
    ''' the first in the sequence is the one which comes first in the ViewPart.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DisplayFieldsInPreferredOrder() As ViewField()
        ' Fields are gathered table by table in collection order before sorting, and an empty part
        ' yields an empty array, not Nothing.
        Dim result As New System.Collections.Generic.List(Of ViewField)

        Dim viewtable As ViewTable
        Dim viewField As ViewField

        For Each viewtable In ViewTables
            For Each viewField In viewtable.DisplayFields
                result.Add(viewField)
            Next viewField
        Next viewtable

        Dim resultArray() As ViewField = result.ToArray
        ' The ViewField array is passed as an IPreferredOrder array through array covariance, so
        ' ViewField must implement IPreferredOrder. The array is sorted in place, so fields with
        ' orders 3, 1, 2 come back as 1, 2, 3.
        Array.Sort(Of IPreferredOrder)(resultArray, New PreferredOrderComparer)

        Return resultArray

    End Function

    ''' <summary>
    ''' Returs the ViewField objects of the FilterFields of all ViewTabes of this ViewPart in the order given by the
    ''' PreferredOrder property of the ViewFields. If two ViewFields have the same PreferredOrder,
    ''' the first in the sequence is the one which comes first in the ViewPart.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function [FilterFieldsInPreferredOrder]() As ViewField()
        Dim result As New System.Collections.Generic.List(Of ViewField)

        Dim viewtable As ViewTable
        Dim viewField As ViewField

        For Each viewtable In ViewTables
            For Each viewField In viewtable.[FilterFields]
                result.Add(viewField)
            Next viewField
        Next viewtable

        Dim resultArray() As ViewField = result.ToArray
        ' The same sort as for display fields, here over the filter fields gathered above.
        Array.Sort(Of IPreferredOrder)(resultArray, New PreferredOrderComparer)

        Return resultArray

    End Function

    Public Sub Check() Implements ICheckable.Check
        ' Going through ViewTables creates the collection first if it was never touched.
        ViewTables.Check()
    End Sub

End Class

''' <summary>
''' A view's parts, kept in the order they were added. That order matters, because View lookups and
''' FirstViewTable scan parts in sequence.
''' </summary>
Public Class ViewPartCollection
    Inherits NamedObjectCollection(Of View, ViewPart)
    Implements ICheckable

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As View)
        MyBase.New(checkChanges, parent)
    End Sub

    Public Overloads Function Add(ByVal name As String) As ViewPart
        ' Builds the part from its name and returns the same instance that was added, so callers
        ' can fill its tables directly.
        Dim viewPart As New ViewPart(name)
        MyBase.Add(viewPart)
        Return viewPart
    End Function

    Public Sub Check() Implements ICheckable.Check
        Dim viewPart As ViewPart
        ' Checks parts in collection order.
        For Each viewPart In Me
            viewPart.Check()
        Next viewPart
    End Sub
End Class
