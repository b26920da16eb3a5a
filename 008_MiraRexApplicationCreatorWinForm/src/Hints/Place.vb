' Tree model for arranging data forms. A Place holds either one form with a display style or one
' SubPlace, never both. A SubPlace is either a two-pane splitter, horizontal or vertical, or a tab
' collection whose tabs are titled places. Builder methods such as AddHorizontalSplitter, AddTabs
' and AddForm fill a place and return the new node, so layouts are built top-down by chaining into
' the returned panes. Check walks the tree recursively and fails on any leaf place that has
' neither a form nor a sub place.
Imports MiraRex.Utilities

Namespace Hints
    Public Class Place
        Implements ICheckable
        Private mySubPlace As SubPlace
        Private myForm As DataFormBase
        ''' <summary>
        ''' This is the default style, and it can only be read or changed once a form is set.
        ''' </summary>
        Private myFormStyle As PlaceFormStyle = PlaceFormStyle.SingleRecordEmbeddedLabels

        Private Sub CheckForm()
            If Me.myForm Is Nothing Then
                Throw New InvalidOperationException( _
                 "Diese Operation kann nur mit gesetzter Form durchgeführt werden.")
            End If
        End Sub

        Public Property SubPlace() As SubPlace
            Get
                Return Me.mySubPlace
            End Get
            Set(ByVal value As SubPlace)
                ' A sub place may be set, replaced or cleared only while no form is set; the Form
                ' setter enforces the reverse, which keeps the two exclusive.
                If Me.myForm Is Nothing Then
                    Me.mySubPlace = value
                Else
                    Throw New InvalidOperationException( _
                        "SubPlace kann nicht festgelegt werden, " _
                        + "wenn Form gesetzt ist.")
                End If
            End Set
        End Property

        Public Property Form() As DataFormBase
            Get
                Return Me.myForm
            End Get
            Set(ByVal value As DataFormBase)
                If Me.mySubPlace Is Nothing Then
                    Me.myForm = value
                Else
                    Throw New InvalidOperationException( _
                        "Form kann nicht festgelegt werden, " _
                        + "wenn SubPlace gesetzt ist.")
                End If
            End Set
        End Property

        Public Property FormStyle() As PlaceFormStyle
            Get
                ' Reading the style also requires a form, so FormStyle throws
                ' InvalidOperationException on an empty place or on one that holds a sub place.
                Me.CheckForm()
                Return Me.myFormStyle
            End Get
            Set(ByVal value As PlaceFormStyle)
                Me.CheckForm()
                Me.myFormStyle = value
            End Set
        End Property

        Public Function AddHorizontalSplitter() As HorizontalSplitterPlace
            Dim place As New HorizontalSplitterPlace

            ' Goes through the SubPlace setter, so it throws when the place already has a form and
            ' replaces any earlier sub place without notice.
            Me.SubPlace = place
            Return place
        End Function
        Public Function AddVerticalSplitter() As VerticalSplitterPlace
            Dim place As New VerticalSplitterPlace

            Me.SubPlace = place
            Return place
        End Function
        Public Function AddTabs() As TabbedPlace
            Dim place As New TabbedPlace

            Me.SubPlace = place
            Return place
        End Function
        Public Function AddForm(ByVal form As DataFormBase, _
         ByVal ParamArray hints() As HintBase) As DataFormBase
            If form Is Nothing Then Throw New ArgumentNullException("form")
            Me.Form = form
            ' When no hints are passed, the ParamArray is an empty array; the Nothing check covers
            ' an explicit Nothing argument. The hints are added to the form itself, not to the
            ' place.
            If Not hints Is Nothing Then form.Hints.AddRange(hints)
            Return form
        End Function
        Public Function AddForm(ByVal form As DataFormBase, _
         ByVal style As PlaceFormStyle) As DataFormBase
            ' The form is stored before the style because the FormStyle setter requires a form to
            ' be present.
            Me.Form = form
            Me.FormStyle = style

            Return form
        End Function
        ''' --------------------------------------------------------------------------------
        ''' <exclude />
        ''' <threadsafety static="True" instance="False" />
        ''' <remarks>
        ''' Diese Prozedur ist nicht threadsicher.
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Public Sub Check() Implements ICheckable.Check
            ' A sub place takes precedence and its own check decides; a form is required only for
            ' leaf places.
            If Not Me.mySubPlace Is Nothing Then
                Me.mySubPlace.Check()
            Else
                If Me.Form Is Nothing Then
                    Throw New CheckFailureException( _
                        "Dieser Place hat weder SubPlace noch Form")
                End If
            End If
        End Sub
    End Class

    Public Class TitledPlace
        Inherits Place

        Private myText As String

        Public Property Text() As String
            Get
                ' Never returns Nothing; an unset text reads as an empty string.
                If Me.myText Is Nothing Then
                    Return String.Empty
                Else
                    Return Me.myText
                End If
            End Get
            Set(ByVal value As String)
                Me.myText = value
            End Set
        End Property

        Public Overloads Function AddForm(ByVal text As String, _
         ByVal form As DataFormBase) As DataFormBase
            ' The form is placed before the text is set, so if placing the form throws, the title
            ' keeps its previous value.
            MyBase.AddForm(form)
            Me.Text = text

            Return form
        End Function
        Public Overloads Function AddForm(ByVal text As String, _
         ByVal form As DataFormBase, _
         ByVal style As PlaceFormStyle) As DataFormBase
            MyBase.AddForm(form, style)
            Me.Text = text

            Return form
        End Function
    End Class

    Public MustInherit Class SubPlace
        Implements ICheckable
        Public MustOverride Sub Check() Implements ICheckable.Check
    End Class

    Public MustInherit Class SplittedPlaceBase
        Inherits SubPlace

        ''' <summary>
        ''' Both panes exist from construction and cannot be replaced. They start empty, so Check
        ''' fails until each one holds a form or a sub place.
        ''' </summary>
        Private ReadOnly myPlace1 As New TitledPlace
        Private ReadOnly myPlace2 As New TitledPlace

        Public ReadOnly Property Place1() As TitledPlace
            Get
                Return Me.myPlace1
            End Get
        End Property

        Public ReadOnly Property Place2() As TitledPlace
            Get
                Return Me.myPlace2
            End Get
        End Property
        Public Overrides Sub Check()
            Me.myPlace1.Check()
            Me.myPlace2.Check()
        End Sub
    End Class

    Public Class HorizontalSplitterPlace
        Inherits SplittedPlaceBase

        ''' <summary>
        ''' TopPane and BottomPane are only other names for Place1 and Place2; LeftPane and
        ''' RightPane below map the same way.
        ''' </summary>
        Public ReadOnly Property TopPane() As TitledPlace
            Get
                Return Me.Place1
            End Get

        End Property

        Public ReadOnly Property BottomPane() As TitledPlace
            Get
                Return Me.Place2
            End Get

        End Property
    End Class

    Public Class VerticalSplitterPlace
        Inherits SplittedPlaceBase

        Public ReadOnly Property LeftPane() As TitledPlace
            Get
                Return Me.Place1
            End Get

        End Property

        Public ReadOnly Property RightPane() As TitledPlace
            Get
                Return Me.Place2
            End Get
        End Property
    End Class

    Public Class TabPlace
        Inherits TitledPlace

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Sets the title at creation; the parameterless constructor leaves it empty.
        ''' </summary>
        Public Sub New(ByVal text As String)
            MyBase.New()
            Me.Text = text
        End Sub
    End Class

    Public Class TabPlaceCollection
        Inherits Utilities.Collections.UniqueReferenceItemsCollection(Of TabPlace)
        Implements ICheckable

        Public Overloads Function Add() As TabPlace
            ' Creates an untitled tab and adds it to the collection.
            Return MyBase.Add(New TabPlace)
        End Function
        Public Overloads Function Add(ByVal text As String) As TabPlace
            Return MyBase.Add(New TabPlace(text))
        End Function

        Public Sub Check() Implements ICheckable.Check
            ' Checks every tab in collection order; an empty collection passes.
            For Each tab As TabPlace In Me
                tab.Check()
            Next
        End Sub
    End Class

    Public Class TabbedPlace
        Inherits SubPlace

        Private ReadOnly myTabs As New TabPlaceCollection
        Private myMultiLine As Boolean

        Public ReadOnly Property Tabs() As TabPlaceCollection
            Get
                Return Me.myTabs
            End Get
        End Property
        Public Property Multiline() As Boolean
            Get
                Return Me.myMultiLine
            End Get
            Set(ByVal value As Boolean)
                Me.myMultiLine = value
            End Set
        End Property
        ''' <summary>
        ''' Appends a new tab with an empty title to this place's tabs.
        ''' </summary>
        Public Function AddTab() As TabPlace
            Return Me.myTabs.Add
        End Function
        Public Function AddTab(ByVal text As String) As TabPlace
            Return Me.myTabs.Add(text)
        End Function
        ''' --------------------------------------------------------------------------------
        ''' <exclude />
        ''' <threadsafety static="True" instance="False" />
        ''' <remarks>
        ''' Diese Prozedur ist nicht threadsicher.
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Public Overrides Sub Check()
            ' Only the tabs are checked; Multiline plays no part in validation.
            Me.myTabs.Check()
        End Sub
    End Class
End Namespace
