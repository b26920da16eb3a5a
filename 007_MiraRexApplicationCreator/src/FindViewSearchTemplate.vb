' Describes one search on a find view: its criteria, the table it searches, and three flags that
' default to True. Criteria and table are bound either at construction, from a table that has a
' FindView, or whenever the template's parent changes. Removing the parent drops the criteria but
' leaves Table as it was.
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Configuration
Imports MiraRex.Utilities


Public Class FindViewSearchTemplate
    Inherits ParentedNamedObject(Of FindView)

    Private myCriteria As SearchCriteriaCollection
    Private mySearchImmediately As Boolean = True
    Private myAllowAddNew As Boolean = True
    Private myAllowLoadAll As Boolean = True

    Private myTable As Table

    Public Sub New(ByVal name As String)
        ' With only a name, Criteria and Table stay Nothing until the template gets a parent.
        MyBase.new(name)
    End Sub

    Public Sub New(ByVal name As String, ByVal table As Table)
        MyBase.new(name)

        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        ElseIf table.FindView Is Nothing Then
            Throw New ArgumentException("table must have a FindView.", "table")
        End If

        ' The criteria are bound to the table's own FindView, so a later parent that is that same
        ' FindView keeps them.
        myCriteria = New SearchCriteriaCollection(table.FindView)
        myTable = table
    End Sub

    Private Sub FindViewSearchTemplate_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        If Parent Is Nothing Then
            myCriteria = Nothing
        ElseIf myCriteria Is Nothing OrElse Not myCriteria.FindView Is Parent Then
            myCriteria = New SearchCriteriaCollection(Parent)
            myTable = Parent.FirstViewTable.Table
        End If
    End Sub

  
    Public ReadOnly Property Criteria() As SearchCriteriaCollection
        Get
            Return myCriteria
        End Get
    End Property 

    Public ReadOnly Property Table() As Table
        Get
            Return myTable
        End Get
    End Property

    Public Property SearchImmediately() As Boolean
        Get
            Return mySearchImmediately
        End Get
        Set(ByVal value As Boolean)
            mySearchImmediately = value
        End Set
    End Property

    Public Property AllowAddNew() As Boolean
        Get
            Return myAllowAddNew
        End Get
        Set(ByVal value As Boolean)
            myAllowAddNew = value
        End Set
    End Property

    Public Property AllowLoadAll() As Boolean
        Get
            Return myAllowLoadAll
        End Get
        Set(ByVal value As Boolean)
            myAllowLoadAll = value
        End Set
    End Property

End Class
