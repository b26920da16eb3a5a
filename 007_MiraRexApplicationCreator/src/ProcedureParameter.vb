' Each procedure parameter takes its data type from a Field template and stores a
' ParameterDirection. The template is either passed in, or built as a OneToMany ReferenceField on
' a given table. Every constructor sets the name and the friendly name, then the template and the
' direction, and calls CheckTemplate last. For input parameters that reference a table,
' GetArbitraryRestriction looks up a restriction on the procedure's parent, keyed by that table.
' Check only checks the attached hints.
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class ProcedureParameter
    Inherits ParentedNamedObject(Of Procedure)
    Implements IHintable
    Implements ICheckable

    Private myTemplate As Field
    Private myDirection As ParameterDirection
    Private myHints As New HintBaseCollection(Me)

    ''' <summary>
    ''' Runs as the last step of every constructor, after myTemplate has been assigned, so a
    ''' parameter never keeps a Nothing template without throwing.
    ''' </summary>
    Private Sub CheckTemplate()
        If myTemplate Is Nothing Then Throw New ArgumentNullException("template")
    End Sub

    ' normale Parameter
    Public Sub New(ByVal template As Field, ByVal direction As ParameterDirection)
        MyBase.New(template.Name)
        MyBase.FriendlyName = template.FriendlyName
        myTemplate = template
        myDirection = direction
        CheckTemplate()
    End Sub

    Public Sub New(ByVal name As String, ByVal template As Field, ByVal direction As ParameterDirection)
        MyBase.New(name)
        myTemplate = template
        myDirection = direction
        CheckTemplate()
    End Sub

    Public Sub New(ByVal name As String, ByVal friendlyName As String, ByVal template As Field, ByVal direction As ParameterDirection)
        MyBase.New(name)
        MyBase.FriendlyName = friendlyName
        myTemplate = template
        myDirection = direction
        CheckTemplate()
    End Sub


    ' sonstige
    Public Sub New(ByVal table As Table, ByVal isNullable As Boolean, ByVal direction As ParameterDirection)
        ' When no name is passed, the parameter takes the table's name. Its friendly name is then
        ' copied from the generated ReferenceField, so that copy has to come after the template is
        ' created.
        MyBase.New(table.Name)
        ' Verweisfeldname der Tabelle entspricht dem Tabellennamen
        myTemplate = New ReferenceField(table, isNullable, ReferenceField.ReferenceType.OneToMany, False)
        MyBase.FriendlyName = myTemplate.FriendlyName
        myDirection = direction
        CheckTemplate()
    End Sub

    Public Sub New(ByVal name As String, ByVal table As Table, ByVal isNullable As Boolean, _
    ByVal direction As ParameterDirection)
        MyBase.New(name)
        ' This overload builds the same OneToMany ReferenceField as the one above, but keeps the
        ' given name and sets no friendly name.
        myTemplate = New ReferenceField(table, isNullable, ReferenceField.ReferenceType.OneToMany, False)
        myDirection = direction
        CheckTemplate()
    End Sub


    ''' <summary>
    ''' Liefert den benutzten Template-Typen
    ''' </summary>
    Public ReadOnly Property Template() As Field
        Get
            Return myTemplate
        End Get
    End Property

    Public ReadOnly Property Direction() As ParameterDirection
        Get
            Return myDirection
        End Get
    End Property

    Public Function IsArbitraryRestrictionInputParameter() As Boolean
        ' True exactly when GetArbitraryRestriction finds something, so both members share the
        ' same input and ReferenceField conditions.
        Return GetArbitraryRestriction() IsNot Nothing
    End Function

    Public Function GetArbitraryRestriction() As ArbitraryRestriction
        ' Only input parameters whose template is a ReferenceField qualify. The lookup goes two
        ' levels up, from the Procedure to its parent, and is keyed by the referenced MasterTable.
        ' Whatever that lookup returns is passed on, including Nothing.
        If Direction = ParameterDirection.Input AndAlso TypeOf Template Is ReferenceField Then
            Return Me.Parent.Parent.ArbitraryRestrictions(DirectCast(Me.Template, ReferenceField).MasterTable)
        Else
            Return Nothing
        End If
    End Function

    Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
        Get
            Return myHints
        End Get
    End Property


    Public Property SuppressInReportParameterDescription() As Boolean

    ''' <summary>
    ''' Validation here covers only the hints. The template and the direction are not checked.
    ''' </summary>
    Public Sub Check() Implements ICheckable.Check
        Hints.Check()
    End Sub

End Class
