''' <summary>
''' Container for <see cref="SearchCriteriaBase">Kriterien</see>.
''' </summary>
Public Class SearchCriteriaCollection
    Inherits MiraRex.Utilities.Collections.UniqueReferenceItemsCollection(Of SearchCriteriaBase)

#Region "Constructors, destructor"
    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="findView">The find view for which the criteria are created.</param>
    Public Sub New(ByVal findView As ApplicationCreator.View)
        ' A find view is accepted only if it is FindOnly and has exactly one ViewPart; otherwise
        ' the constructor throws.
        If findView Is Nothing Then
            Throw New ArgumentNullException("findView")
        ElseIf Not findView.FindOnly Then
            Throw New ArgumentException("findView muss FindOnly sein.")
        ElseIf findView.ViewParts.Count <> 1 Then
            Throw New ArgumentException("Der findView muss genau einen ViewPart enthalten.")
        End If
        myFindView = findView
    End Sub
#End Region

#Region "Properties"

    Private myMaxRows As Integer
    Public Property MaxRows() As Integer
        Get
            Return myMaxRows
        End Get
        Set(value As Integer)
            ' Zero is accepted; only negative values are rejected.
            If value < 0 Then Throw New ArgumentOutOfRangeException("MaxRows", "MaxRows kann nicht negativ sein.")
            myMaxRows = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Private mySortedResults As Boolean = True
    Public Property SortedResults() As Boolean
        Get
            Return mySortedResults
        End Get
        Set(value As Boolean)
            mySortedResults = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the <see cref="View">find view</see> to whose fields the criteria in
    ''' this collection refer.
    ''' </summary>
    ''' <value>Gets a <see cref="View">View</see> value.</value>
    Private myFindView As ApplicationCreator.View
    Public ReadOnly Property FindView() As ApplicationCreator.View
        Get
            Return myFindView
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Puts the recursive construct of criteria and nested criteria in a linear
    ''' order.
    ''' </summary>
    ''' <param name="criteria">The list of criteria to order.</param>
    ''' <param name="parameterNumber">The current serial number.</param>
    Private Sub FillParameterNumbers(ByVal criteria As IEnumerable(Of SearchCriteriaBase), ByRef parameterNumber As Integer)
        ' Numbers are given depth-first, each criterion before its nested criteria. Starting at 0,
        ' And(a, Not(b), c) gives a = @P0, b = @P1, c = @P2, because the And and Not nodes take no
        ' number.
        For Each c As SearchCriteriaBase In criteria
            Dim nc As SearchCriteriaTypes.NumberedViewFieldSearchCriteria = TryCast(c, SearchCriteriaTypes.NumberedViewFieldSearchCriteria)
            ' Only NumberedViewFieldSearchCriteria take a number. IsNullSearchCriteria derives
            ' from it, so it is numbered too and its own parameter name is overwritten.
            If Not nc Is Nothing Then
                ' Setting ParameterNumber also renames the parameter to "@P" followed by the
                ' number.
                nc.ParameterNumber = parameterNumber
                parameterNumber += 1
            End If
            ' The recursion runs for every criterion; numbered leaves return an empty list.
            FillParameterNumbers(c.GetNestedCriteria, parameterNumber)
        Next c
    End Sub

    ''' <summary>
    ''' Puts the recursive construct of criteria and nested criteria in a linear
    ''' order.
    ''' </summary>
    Public Sub FillParameterNumbers()
        ' Starts at 0, so the first parameter is @P0. Each call numbers again from 0, so repeated
        ' calls on an unchanged tree give the same names.
        Dim parameterNumber As Integer
        FillParameterNumbers(Me, parameterNumber)
    End Sub

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="field">The <see cref="Field">Field</see> to compare.</param>
    ''' <param name="comparison">A <see cref="ComparisonType">ComparisonType</see> value to compare the field.</param>
    ''' <param name="constant">The constant value to compare the field to.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal field As ApplicationCreator.Field, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constant As Object) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        If field Is Nothing Then
            Throw New ArgumentNullException("field")
        ElseIf constant Is Nothing Then
            ' Nothing is rejected here. Pass DBNull.Value to get an IS NULL or IS NOT NULL test.
            Throw New ArgumentNullException("constant")
        End If
        ' A filter field takes precedence over a display field for the same Field.
        Dim viewField As ApplicationCreator.ViewField = myFindView.FindFilterField(field)
        If viewField Is Nothing Then viewField = myFindView.FindDisplayField(field)
        If viewField Is Nothing Then
            ' Thrown when the field is neither a filter field nor a display field of the find
            ' view.
            Throw New ArgumentException("This field doesn't exist in the FindView.")
        End If
        ' Until FillParameterNumbers runs, the parameter is named "@" plus the view field name.
        Dim s As New SearchCriteriaTypes.NumberedViewFieldSearchCriteria(viewField, comparison, constant)
        MyBase.Add(s)
        Return s
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="field">The <see cref="Field">Field</see> to compare for equality.</param>
    ''' <param name="constant">The constant value to compare the field to.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal field As ApplicationCreator.Field, ByVal constant As Object) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        ' The comparison defaults to Equals.
        Return Add(field, ComparisonType.Equals, constant)
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="fieldName">The name of the field to compare.</param>
    ''' <param name="constant">The constant value to compare the field to.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal fieldName As String, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constant As Object) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        ' Names are resolved only against the table of the find view's first view table.
        Return Add(myFindView.FirstViewTable.Table.Fields(fieldName), comparison, constant)
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="fieldName">The name of the field to compare.</param>
    ''' <param name="constant">The constant value to compare the field to.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal fieldName As String, ByVal constant As Object) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        Return Add(fieldName, ComparisonType.Equals, constant)
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="field">The <see cref="Field">Field</see> to compare.</param>
    ''' <param name="comparison">A <see cref="ComparisonType">ComparisonType</see> value to compare the field.</param>
    ''' <param name="constantGetter">A <see cref="IConstantGetter">getter for the constant value</see>.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal field As ApplicationCreator.Field, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constantGetter As IConstantGetter) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        If field Is Nothing Then
            Throw New ArgumentNullException("field")
        ElseIf constantGetter Is Nothing Then
            Throw New ArgumentNullException("constantGetter")
        End If
        ' Same lookup order as the constant overload: filter field first, then display field.
        Dim viewField As ApplicationCreator.ViewField = myFindView.FindFilterField(field)
        If viewField Is Nothing Then viewField = myFindView.FindDisplayField(field)
        If viewField Is Nothing Then
            Throw New ArgumentException("This field doesn't exist in the FindView.")
        End If
        ' The getter is not called here; it is called each time Constant is read.
        Dim s As New SearchCriteriaTypes.NumberedViewFieldSearchCriteria(viewField, comparison, constantGetter)
        MyBase.Add(s)
        Return s
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="field">The <see cref="Field">Field</see> to compare for equality.</param>
    ''' <param name="constantGetter">A <see cref="IConstantGetter">getter for the constant value</see>.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal field As ApplicationCreator.Field, ByVal constantGetter As IConstantGetter) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        ' The comparison defaults to Equals.
        Return Add(field, ComparisonType.Equals, constantGetter)
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="fieldName">The name of the field to compare.</param>
    ''' <param name="constantGetter">A <see cref="IConstantGetter">getter for the constant value</see>.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal fieldName As String, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constantGetter As IConstantGetter) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        ' Names are resolved only against the table of the find view's first view table.
        Return Add(myFindView.FirstViewTable.Table.Fields(fieldName), comparison, constantGetter)
    End Function

    ''' <summary>
    ''' Adds an instance of <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/>
    ''' to the list.
    ''' </summary>
    ''' <param name="fieldName">The name of the field to compare.</param>
    ''' <param name="constantGetter">A <see cref="IConstantGetter">getter for the constant value</see>.</param>
    ''' <returns>The <see cref="SearchCriteriaTypes.NumberedViewFieldSearchCriteria"/> that was created while adding.</returns>
    Public Overloads Function Add(ByVal fieldName As String, ByVal constantGetter As IConstantGetter) As SearchCriteriaTypes.NumberedViewFieldSearchCriteria
        Return Add(fieldName, ComparisonType.Equals, constantGetter)
    End Function

#End Region
End Class
