' Layout hint for a master form that builds a tree of places for the master form and all its
' nested detail forms. SerializeForm flattens the forms depth-first. The three Set methods lay
' that list out under MainPlace as tabs, as a chain of top/bottom splitters or as a chain of
' left/right splitters. Check runs the base check and then validates the whole place tree.
Imports MiraRex.Utilities

Namespace Hints

    ''' <summary>
    ''' <para>Wird einer <see cref="MasterForm" /> hinzugefügt.</para>
    ''' <para>
    ''' Beschreibt das Layout des Master-Formulars und seiner Details.</para>
    ''' <addindex terms="Layout, Master-Formular" />
    ''' <seealso cref="MasterForm" />
    ''' </summary>
    Public Class MasterFormLayoutHint
        Inherits HintBase
        Private myMasterForm As MasterForm
        Private ReadOnly myMainPlace As New Place

        ''' <summary>
        ''' Pre-order walk: each form is added before its details, recursively. For a master M with
        ''' details A (which has detail A1) and B, the list is M, A, A1, B.
        ''' </summary>
        Private Sub SerializeForm(ByVal list As List(Of DataFormBase), ByVal form As DataFormBase)
            list.Add(form)

            For Each detailForm As DetailForm In form.DetailForms
                SerializeForm(list, detailForm)
            Next
        End Sub
        Public Sub New(ByVal masterForm As MasterForm)
            ' The master form is required because every layout method starts from it.
            If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
            Me.myMasterForm = masterForm
        End Sub
        Public ReadOnly Property MainPlace() As Place
            Get
                Return myMainPlace
            End Get
        End Property
        ''' <summary>
        ''' <para>Fügt allen Details und dem Master-Formular selbst TabPlaces hinzu.</para>
        ''' </summary>
        Public Sub SetAllTabs()
            ' The main place accepts either a form or a sub place. So once a Set method has put
            ' the master form directly into it, a later Set method that adds a splitter or tabs
            ' throws InvalidOperationException.
            Dim serializedFormList As New List(Of DataFormBase)
            Dim tabbedPlace As TabbedPlace

            ' Without details no tabs are made; the master form goes straight into the main place.
            If Me.myMasterForm.DetailForms.Count = 0 Then
                Me.myMainPlace.AddForm(Me.myMasterForm)
            Else
                SerializeForm(serializedFormList, Me.myMasterForm)

                tabbedPlace = Me.myMainPlace.AddTabs
                ' Creates one tab per form in the pre-order from SerializeForm, each with an empty
                ' title.
                For Each form As DataFormBase In serializedFormList
                    tabbedPlace.AddTab.AddForm(form)
                Next
            End If
        End Sub
        ''' <summary>
        ''' <para>Verteilt die Formulare so auf die Places, daß das Master-Formular 
        ''' und seine Details übereinander plaziert sind.</para>
        ''' </summary>
        Public Sub SetAllHorizontalSplitters()
            Dim serializedFormList As New List(Of DataFormBase)

            SerializeForm(serializedFormList, Me.myMasterForm)

            Dim place As Place = Me.myMainPlace

            ' Each form except the last goes into a top pane, and the next splitter nests in that
            ' splitter's bottom pane. With M, A, B, the main place splits into M over a bottom
            ' pane, which splits into A over B. A master without details lands directly in the
            ' main place.
            For i As Integer = 0 To serializedFormList.Count - 1
                If i = serializedFormList.Count - 1 Then
                    place.AddForm(serializedFormList(i))
                Else
                    Dim newPlace As HorizontalSplitterPlace

                    newPlace = place.AddHorizontalSplitter
                    newPlace.TopPane.AddForm(serializedFormList(i))
                    place = newPlace.BottomPane
                End If
            Next
        End Sub

        ''' <summary>
        ''' <para>Verteilt die Formulare so auf die Places, daß das Master-Formular 
        ''' und seine Details nebeneinander plaziert sind.</para>
        ''' </summary>
        Public sub SetAllVerticalSplitters()
            Dim serializedFormList As New List(Of DataFormBase)

            SerializeForm(serializedFormList, Me.myMasterForm)

            Dim place As Place = Me.myMainPlace

            ' Uses the same chaining as SetAllHorizontalSplitters, with left panes holding the
            ' forms and each right pane nesting the rest.
            For i As Integer = 0 To serializedFormList.Count - 1
                If i = serializedFormList.Count - 1 Then
                    place.AddForm(serializedFormList(i))
                Else
                    Dim newPlace As VerticalSplitterPlace

                    newPlace = place.AddVerticalSplitter
                    newPlace.LeftPane.AddForm(serializedFormList(i))
                    place = newPlace.RightPane
                End If
            Next
        End sub
        Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
            Return TypeOf targetParent Is MasterForm
        End Function
        Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As MasterFormLayoutHint
            ' Shadows the base Find with a typed result; a Nothing result from the base lookup
            ' stays Nothing.
            Return DirectCast(HintBase.Find(hints, GetType(MasterFormLayoutHint)), MasterFormLayoutHint)
        End Function
#Region "Checks"
        Public Overrides Sub Check()
            MyBase.Check()

            ' Validates the place tree, which throws CheckFailureException if any leaf place has
            ' neither a form nor a sub place.
            Me.myMainPlace.Check()
        End Sub
#End Region
    End Class
End Namespace
