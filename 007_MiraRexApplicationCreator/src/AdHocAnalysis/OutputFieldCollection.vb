' Defines the entries and collections an ad hoc analysis uses for sort fields, select expressions
' and output fields. OrderByField and QualifiedSelectFieldExpression each report one string
' through UniquePropertyValue as the key of their keyed collection: the qualified field name for a
' sort entry and the alias for a select expression. OrderByFieldCollection.Ensure adds a sort
' entry only when its expression is new and no arbitrary restriction covers a referenced master
' table. OutputFieldCollection finds FieldInfo objects either by alias or by the exact Field
' instance they wrap.
Imports MiraRex.Utilities.Collections
Imports System.ComponentModel
Imports System.Linq


Namespace AdHocAnalysis
''' <summary>
''' Sort entry whose key is the qualified field name. The name is fixed at construction, and no code
''' in this class calls the changing or changed raisers.
''' </summary>
Public Class OrderByField
        Implements IUniqueProperty(Of String)

        Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging
        Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) _
            Implements IUniqueProperty(Of String).OnUniquePropertyChanging

            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent UniquePropertyChanging(Me, e)
        End Sub
        Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of String).UniquePropertyChanged
        Protected Sub OnUniquePropertyChanged(ByVal e As System.EventArgs) _
            Implements IUniqueProperty(Of String).OnUniquePropertyChanged

            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent UniquePropertyChanged(Me, e)
        End Sub


        ''' <summary>
        ''' An empty name is refused with the same exception as Nothing. PrimaryOrder is taken as
        ''' given, with no range check.
        ''' </summary>
        Public Sub New(ByVal qualifiedFieldName As String, ByVal primaryOrder As Integer)
            If String.IsNullOrEmpty(qualifiedFieldName) Then Throw New ArgumentNullException("qualifiedFieldName")

            Me.myQualifiedFieldName = qualifiedFieldName
            Me.myPrimaryOrder = primaryOrder
        End Sub

        Private myPrimaryOrder As Integer
        Public ReadOnly Property PrimaryOrder() As Integer
            Get
                Return Me.myPrimaryOrder
            End Get
        End Property

        Private myQualifiedFieldName As String
        Public ReadOnly Property QualifiedFieldName() As String
            Get
                Return Me.myQualifiedFieldName
            End Get
        End Property

        ''' <summary>
        ''' Unlike PrimaryOrder, this value can be set after construction and is 0 until then.
        ''' </summary>
        Public Property SecondaryOrder() As Integer
        ''' <summary>
        ''' Starts as Ascending, so a new entry always holds a concrete direction.
        ''' </summary>
        Private mySortDirection As FieldInfo.SortDirectionType = FieldInfo.SortDirectionType.Ascending
        Public Property SortDirection() As FieldInfo.SortDirectionType
            Get
                Return Me.mySortDirection
            End Get
            Set(ByVal value As FieldInfo.SortDirectionType)
                ' None is refused, so the stored direction is never None. The object initializer
                ' in Ensure goes through this setter, so passing None to Ensure throws here.
                If value = FieldInfo.SortDirectionType.None Then Throw New ArgumentNullException("SortDirection cannot be set to None.")
                Me.mySortDirection = value
            End Set
        End Property

        ''' <summary>
        ''' The key is the qualified field name. Ensure checks for an existing entry by passing this
        ''' same string to Contains.
        ''' </summary>
        Public ReadOnly Property UniquePropertyValue() As String Implements Utilities.Collections.IUniqueProperty(Of String).UniquePropertyValue
            Get
                Return Me.myQualifiedFieldName
            End Get
        End Property
    End Class

    Public Class OrderByFieldCollection
        Inherits UniquePropertyItemsCollection(Of String, OrderByField)
        ''' <param name="checkChanges">If true also changes to objects contained in this collection are checked for write access.</param>
        Public Sub New(ByVal checkChanges As Boolean)
            MyBase.New(checkChanges)
        End Sub

        ''' <summary>
        ''' Adds a field to the collection if it not yet contained and there are no arbitrary restrictions for this table.
        ''' </summary>
        Public Function Ensure(ByVal expression As String, ByVal expressionField As Field, ByVal sortDirection As FieldInfo.SortDirectionType, ByVal ignoreArbitraryRestrictions As Boolean, ByVal primaryOrder As Integer) As Boolean
            If expressionField Is Nothing Then Throw New ArgumentNullException("f")
            If String.IsNullOrEmpty(expression) Then Throw New ArgumentNullException("expression")

            ' A repeated expression returns False without changing the existing entry's direction
            ' or order. True means an entry was actually added.
            If Not Me.Contains(expression) Then
                ' Only reference fields are checked, and only when ignoreArbitraryRestrictions is
                ' False. If the master table's parent lists any arbitrary restriction whose table
                ' is that same master table, nothing is added and the method returns False.
                Dim refF As FieldTypes.ReferenceField = TryCast(expressionField, FieldTypes.ReferenceField)
                If Not ignoreArbitraryRestrictions AndAlso refF IsNot Nothing Then
                    For Each a As ArbitraryRestriction In refF.MasterTable.Parent.ArbitraryRestrictions
                        If refF.MasterTable Is a.Table Then Return False
                    Next
                End If

                ' Example: Ensure("T.Name", f, Descending, False, 2) on an empty collection with a
                ' non-reference f adds an entry with PrimaryOrder 2 and direction Descending, then
                ' returns True. An identical second call returns False.
                Me.Add(New OrderByField(expression, primaryOrder) With {.SortDirection = sortDirection})
                Return True
            End If

            Return False
        End Function

    End Class


    ''' <summary>
    ''' A select expression paired with an alias. The alias is the key, so one expression can be
    ''' selected under two different aliases. The On methods below have empty bodies, so the events
    ''' are never raised.
    ''' </summary>
    Public Class QualifiedSelectFieldExpression
        Implements IUniqueProperty(Of String)
        Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of String).UniquePropertyChanged
        Protected Sub OnUniquePropertyChanged(ByVal e As System.EventArgs) _
            Implements IUniqueProperty(Of String).OnUniquePropertyChanged

        End Sub
        Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging
        Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) _
            Implements IUniqueProperty(Of String).OnUniquePropertyChanging

        End Sub
        Private myQualifiedExpression As String
        Private myAliasName As String

        Private myPrimaryDisplayOrder As Integer
        Public ReadOnly Property PrimaryDisplayOrder() As Integer
            Get
                Return Me.myPrimaryDisplayOrder
            End Get
        End Property

        ''' <summary>
        ''' A settable companion to the fixed PrimaryDisplayOrder, 0 until assigned.
        ''' </summary>
        Public Property SecondaryDisplayOrder As Integer

        ''' <param name="qualifiedExpression">The expression to be selected. Cannot be the empty string.</param>
        ''' <param name="aliasName">The Alias Name. This should be specified even if the expression identifies a field which alias name is known because two fields of two different tables joined to the same database table would have identical alias names. Cannot be null but can be the empty string.</param>
        Public Sub New(ByVal qualifiedExpression As String, ByVal addGuidToStringConversion As Boolean, ByVal aliasName As String, ByVal primaryDisplayOrder As Integer)
            If String.IsNullOrEmpty(qualifiedExpression) Then Throw New ArgumentNullException("qualifiedExpression")
            ' The alias must not be Nothing, but an empty string is accepted.
            If aliasName Is Nothing Then Throw New ArgumentNullException("aliasName")

            ' With the flag set, "T.Id" is stored as "CONVERT(NVARCHAR(36), T.Id)", which is wide
            ' enough for the 36-character hyphenated text of a GUID. The wrapped text is what
            ' QualifiedExpression and ContainsExpression see afterwards.
            If addGuidToStringConversion Then
                Me.myQualifiedExpression = "CONVERT(NVARCHAR(36), " & qualifiedExpression & ")"
            Else
                Me.myQualifiedExpression = qualifiedExpression
            End If
            Me.myAliasName = aliasName

            Me.myPrimaryDisplayOrder = primaryDisplayOrder
        End Sub

        Public ReadOnly Property QualifiedExpression() As String
            Get
                Return Me.myQualifiedExpression
            End Get
        End Property

        Public ReadOnly Property AliasName() As String
            Get
                Return Me.myAliasName
            End Get
        End Property

        Public ReadOnly Property UniquePropertyValue() As String Implements Utilities.Collections.IUniqueProperty(Of String).UniquePropertyValue
            Get
                Return Me.myAliasName
            End Get
        End Property
    End Class


    Public Class QualifiedSelectFieldExpressionCollection
        Inherits UniquePropertyItemsCollection(Of String, QualifiedSelectFieldExpression)
        ''' <param name="checkChanges">If true also changes to objects contained in this collection are checked for write access.</param>
        Public Sub New(ByVal checkChanges As Boolean)
            MyBase.New(checkChanges)
        End Sub

        ''' <summary>
        ''' Scans all items, comparing stored expression text rather than aliases. A raw column name
        ''' therefore does not match an entry that was wrapped in CONVERT. An empty collection
        ''' returns False.
        ''' </summary>
        Public Function ContainsExpression(ByVal qualifiedExpression As String) As Boolean
            For Each e As QualifiedSelectFieldExpression In Me
                If e.QualifiedExpression = qualifiedExpression Then Return True
            Next

            Return False
        End Function
    End Class


    ''' <summary>
    ''' Holds the FieldInfo objects chosen for output and adds two lookups: by alias name and by
    ''' Field instance.
    ''' </summary>
    Public Class OutputFieldCollection
        Inherits Utilities.Collections.UniqueReferenceItemsCollection(Of FieldInfo)
        Public Sub New()
        End Sub

        ''' <summary>Returns, wether the collection contains the specified field.</summary>
        ''' <exception cref="System.ArgumentNullException">Raised, if <paramref>field</paramref> is set to Nothing.</exception>
        Public Function Contains(ByVal field As Field) As Boolean
            If field Is Nothing Then Throw New ArgumentNullException("field")

            ' Delegates to the Field indexer below, which returns Nothing when there is no match,
            ' so the test is by reference.
            Return Me(field) IsNot Nothing
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal aliasName As String) As FieldInfo
            Get
                ' Linear scan that returns the first FieldInfo with a matching alias, or Nothing
                ' if none matches.
                For Each info As FieldInfo In Me
                    If info.AliasName = aliasName Then Return info
                Next

                Return Nothing
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal field As Field) As FieldInfo
            Get
                ' Matches with Is, which compares references. A different Field object describing
                ' the same column is not found, and FirstOrDefault yields Nothing in that case.
                Return Me.Where(Function(info) info.Field Is field).FirstOrDefault
            End Get
        End Property

    End Class


End Namespace
