' Defines the hints that can be attached to objects implementing IHintable, and the per-object
' collection that holds them. Each concrete hint type decides through IsApplicableToType which
' kinds of parent it fits. HintBaseCollection, created for one parent, makes that check whenever
' an item passes base validation and throws on a mismatch. Lookups through HasHint and the Shared
' Find methods match on the exact runtime type and return the first hit. The collection also
' forwards Check to each hint and writes the hints into an HtmlDocumenter as a list built from
' their ToString text.
Option Strict On
Option Explicit On
Option Infer Off

Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

''' <summary>
''' Classes that inherit from HintBase  can easily be added to IHintable objects. These hint types store additional information on how to execute the associated table.
''' </summary>
Public MustInherit Class HintBase
    Implements ICheckable
    Implements System.ICloneable
    Implements IExcludePropertyFromDocumentation

#Region "Abstract Methods"
    ''' <summary>
    ''' Gets a value indicating whether the Hint type is approapriate for the target IHintable type.
    ''' </summary>
    Public MustOverride Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of HintBase.
    ''' </summary>
    Protected Sub New()
        'has no external visibility.
    End Sub

#End Region

#Region "Find"
    ''' <summary>
    ''' Linear scan comparing exact runtime types, so an instance of a subclass of hintType does not
    ''' match. Returns the first match, or Nothing for an empty collection or no match; the typed
    ''' Find methods in HintTypes cast this result.
    ''' </summary>
    Protected Shared Function Find(ByVal hints As HintBaseCollection, ByVal hintType As Type) As HintBase
        For Each hint As HintBase In hints
            If hint.GetType Is hintType Then Return hint
        Next
        'If reached here, nothing found:
        Return Nothing
    End Function

#End Region

#Region "ICheckable Members"

    ''' <summary>
    ''' Does nothing by default. HintBaseCollection.Check calls it on each hint, so subclasses
    ''' override it to add their own validation.
    ''' </summary>
    Public Overridable Sub Check() Implements ICheckable.Check
    End Sub

#End Region

#Region "ICloneable members"

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy: value fields are copied, while reference fields point
    ''' to the same objects as the source.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

#End Region

#Region "IExcludeObjectFromDocumentation members"

    ''' <summary>
    ''' Not overridable, so every hint type reports True.
    ''' </summary>
    Public Function ExcludeFullTypeNameFromDocumentation() As Boolean Implements IExcludePropertyFromDocumentation.ExcludeFullTypeNameFromDocumentation
        Return True
    End Function

    ''' <summary>
    ''' Any properties with name returned as True can be excluded from the PropertiesDocumentationBuilder function's output...
    ''' </summary>
    Public Overridable Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean Implements IExcludePropertyFromDocumentation.ExcludePropertyFromDocumentation
        ' By default no property is excluded; subclasses override this to hide individual
        ' properties.
        Return False
    End Function
#End Region

End Class

Public Class HintBaseCollection
    Inherits UniqueReferenceItemsCollection(Of HintBase)
    Implements ICheckable

#Region "State"
    ''' <summary>
    ''' The object these hints belong to; it is set once at construction and used in every
    ''' applicability check.
    ''' </summary>
    Private myParent As IHintable
#End Region

#Region "Constructors"
    Public Sub New(ByVal parent As IHintable)
        ' A parent is required because Validate passes it to IsApplicableToType for each item.
        If parent Is Nothing Then Throw New ArgumentNullException("parent")
        myParent = parent
    End Sub
#End Region

#Region "Overrides"
    ''' <summary>
    ''' The base check runs first; if it rejects the item, False is returned without asking the
    ''' hint. An item that passes but does not fit the parent throws instead of returning False,
    ''' e.g. adding a RowDuplicatorHint to a Field's hints raises InvalidOperationException.
    ''' </summary>
    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As HintBase) As Boolean
        If MyBase.Validate(targetIndex, item) Then
            If item.IsApplicableToType(myParent) Then Return True
            Throw New InvalidOperationException( _
                "This Hint type is not applicable to this IHintable object.")
        End If
        Return False
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property Parent() As IHintable
        Get
            Return myParent
        End Get
    End Property
#End Region

#Region "Core Implementation"
    ''' <summary>
    ''' Same exact-type rule as HintBase.Find: a hint whose type merely derives from hintType is not
    ''' counted.
    ''' </summary>
    Public Function HasHint(ByVal hintType As Type) As Boolean
        For Each hint As HintBase In Me
            If hint.GetType Is hintType Then Return True
        Next
        Return False
    End Function

    Public Sub Check() Implements ICheckable.Check
        ' Checks hints in enumeration order; the first exception thrown by a hint stops the loop.
        For Each hint As HintBase In Me
            hint.Check()
        Next
    End Sub

    Public Sub Document(ByVal doc As HtmlDocumenter)
        ' Writes nothing for an empty collection, not even the heading. Otherwise it writes a
        ' "Hints:" entry followed by a nested list with one entry per hint's ToString.
        If Me.Count > 0 Then
            doc.ListEntry("Hints:")
            doc.ListBegin()
            For Each hint As HintBase In Me
                doc.ListEntry(hint.ToString())
            Next
            doc.ListEnd()
        End If
    End Sub
#End Region

End Class

Namespace HintTypes

    Public Class RowDuplicatorHint

        Inherits HintBase

#Region "State"
        ''' <summary>
        ''' Defaults are duplication with AllowRespectMaxUIOperations, import accessor off, and both
        ''' kinds of business rules on. The parameterless constructor keeps all of them.
        ''' </summary>
        Private myPermissions As RowDuplicationAuthorization = RowDuplicationAuthorization.AllowRespectMaxUIOperations
        Private myUseImportAccessor As Boolean = False
        Private myRowBasedBusinessRulesEnabled As Boolean = True
        Private myFieldBasedBusinessRulesEnabled As Boolean = True
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only Permissions is set here; the other three fields keep their defaults.
        ''' </summary>
        Public Sub New(ByVal permissions As RowDuplicationAuthorization)
            myPermissions = permissions
        End Sub

#End Region

        Public Property Permissions() As RowDuplicationAuthorization
            Get
                Return myPermissions
            End Get
            Set(ByVal Value As RowDuplicationAuthorization)
                myPermissions = Value
            End Set
        End Property

        Public Property UseImportAccessor() As Boolean
            Get
                Return myUseImportAccessor
            End Get
            Set(ByVal Value As Boolean)
                myUseImportAccessor = Value
            End Set
        End Property

        Public Property RowBasedBusinessRulesEnabled() As Boolean
            Get
                Return myRowBasedBusinessRulesEnabled
            End Get
            Set(ByVal Value As Boolean)
                myRowBasedBusinessRulesEnabled = Value
            End Set
        End Property

        Public Property FieldBasedBusinessRulesEnabled() As Boolean
            Get
                Return myFieldBasedBusinessRulesEnabled
            End Get
            Set(ByVal Value As Boolean)
                myFieldBasedBusinessRulesEnabled = Value
            End Set
        End Property


        ''' <summary>
        ''' Only Table parents accept this hint.
        ''' </summary>
        Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
            Return TypeOf targetParent Is Table
        End Function

        ''' <summary>
        ''' Tries to find a hint of type RowDuplicatorHint in the Hints collection.
        ''' </summary>
        ''' <param name="hints">Holds the collection with hints.</param>
        ''' <returns>Returns a RowDuplicatorHint, if found, or Nothing.</returns>
        Public Shared Function Find( _
                ByVal hints As HintBaseCollection) As RowDuplicatorHint
            ' The cast cannot fail: HintBase.Find returns either an object whose type is exactly
            ' RowDuplicatorHint, or Nothing, which casts to Nothing.
            Return DirectCast(HintBase.Find(hints, GetType(RowDuplicatorHint)), RowDuplicatorHint)
        End Function

    End Class

    Public Class RowDuplicatorFieldHint : Inherits HintBase

#Region "Constructors"
        Public Sub New()
            ' Without this an auto-property would start False; every new instance begins with
            ' CopyFieldValue True.
            CopyFieldValue = True
        End Sub

#End Region

#Region "Properties"
        Public Property CopyFieldValue() As Boolean
#End Region

        Public Overrides Function IsApplicableToType( _
                ByVal targetParent As IHintable) As Boolean
            ' Only Field parents accept this hint.
            Return (TypeOf targetParent Is Field)
        End Function

    End Class


    ''' <summary>
    ''' Shared base of the task-pane hints; whichever constructor is used, FriendlyName is never
    ''' Nothing.
    ''' </summary>
    Public MustInherit Class TaskPaneItemHintBase : Inherits HintBase

#Region "State"
        Private mySuppressAutoCreation As Boolean = False
        Private myFriendlyName As String = String.Empty
#End Region

#Region "Constructors"

#Region "TaskPaneItemHintBase"
        ''' <summary>
        ''' This path keeps FriendlyName as the empty string from the field initialiser.
        ''' </summary>
        Protected Sub New( _
                ByVal suppressAutoCreation As Boolean)
            'Has no external visibility
            mySuppressAutoCreation = suppressAutoCreation
        End Sub

        ''' <summary>
        ''' This path requires a non-empty name and leaves SuppressAutoCreation False; both Nothing
        ''' and "" throw ArgumentNullException.
        ''' </summary>
        Protected Sub New(ByVal friendlyName As String)
            'Has no external visibility:
            If (String.IsNullOrEmpty(friendlyName)) Then
                Throw New ArgumentNullException("friendlyName")
            End If
            myFriendlyName = friendlyName
        End Sub
#End Region

#End Region

#Region "Properties"

        Public Property SuppressAutoCreation() As Boolean
            Get
                Return mySuppressAutoCreation
            End Get
            Set(ByVal Value As Boolean)
                mySuppressAutoCreation = Value
            End Set
        End Property


        Public Property FriendlyName() As String
            Get
                Return myFriendlyName
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as the empty string, so the getter never returns Nothing;
                ' unlike the constructor, the setter accepts an empty string.
                If (Not Value Is Nothing) Then
                    myFriendlyName = Value
                Else
                    myFriendlyName = String.Empty
                End If
            End Set
        End Property

#End Region

    End Class

    Public Class TaskPaneProcedureItemHint : Inherits TaskPaneItemHintBase

#Region "Constructors"

#Region "TaskPaneProcedureItemHint"
        Public Sub New( _
                ByVal suppressAutoCreation As Boolean)
            MyBase.New(suppressAutoCreation)
        End Sub

        Public Sub New(ByVal openFriendlyName As String)
            MyBase.New(openFriendlyName)
        End Sub
#End Region
#End Region

        Public Overrides Function IsApplicableToType( _
                ByVal targetParent As IHintable) As Boolean
            ' Only Procedure parents accept this hint.
            Return (TypeOf targetParent Is Procedure)
        End Function


        ''' <summary>
        ''' Tries to find a hint of type TaskPaneProcedureItemHint in the Hints collection.
        ''' </summary>
        ''' <param name="hints">Holds the collection with hints.</param>
        ''' <returns>Returns a TaskPaneProcedureItemHint, if found, or Nothing.</returns>
        Public Shared Function Find( _
                ByVal hints As HintBaseCollection) As TaskPaneProcedureItemHint
            ' Same exact-type lookup and cast as RowDuplicatorHint.Find.
            Return DirectCast( _
                HintBase.Find(hints, GetType(TaskPaneProcedureItemHint)), _
                TaskPaneProcedureItemHint)
        End Function
    End Class

    Public Class TaskPaneTableItemHint : Inherits TaskPaneItemHintBase

#Region "State"
        ''' <summary>
        ''' Stays empty unless the two-name constructor or the setter assigns it.
        ''' </summary>
        Private myAddNewRowFriendlyName As String = String.Empty
#End Region

#Region "Constructors"

#Region "TaskPaneTableItemHint"


        Public Sub New(ByVal suppressAutoCreation As Boolean)
            MyBase.New(suppressAutoCreation)
        End Sub

        Public Sub New(ByVal openFriendlyName As String)
            MyBase.New(openFriendlyName)
        End Sub


        ''' <summary>
        ''' The base constructor validates the open name first, so if both names are missing the
        ''' exception names friendlyName. addRowFriendlyName must then also be non-empty.
        ''' </summary>
        Public Sub New( _
                ByVal openFriendlyName As String, _
                ByVal addRowFriendlyName As String)
            MyBase.New(openFriendlyName)
            If (String.IsNullOrEmpty(addRowFriendlyName)) Then
                Throw New ArgumentNullException("addRowFriendlyName")
            End If
            myAddNewRowFriendlyName = addRowFriendlyName
        End Sub

#End Region
#End Region

#Region "Properties"
        Public Property AddNewRowFriendlyName() As String
            Get
                Return myAddNewRowFriendlyName
            End Get
            Set(ByVal Value As String)
                ' Same Nothing-to-empty rule as FriendlyName.
                If (Not Value Is Nothing) Then
                    myAddNewRowFriendlyName = Value
                Else
                    myAddNewRowFriendlyName = String.Empty
                End If
            End Set
        End Property
#End Region

        Public Overrides Function IsApplicableToType( _
                ByVal targetParent As IHintable) As Boolean
            ' Table parents accept this hint as well as RowDuplicatorHint; each type is looked up
            ' separately by its own Find.
            Return TypeOf targetParent Is Table
        End Function

        ''' <summary>
        ''' Tries to find a hint of type TaskPaneTableItemHint in the Hints collection.
        ''' </summary>
        ''' <param name="hints">Holds the collection with hints.</param>
        ''' <returns>Returns a TaskPaneTableItemHint, if found, or Nothing.</returns>
        Public Shared Function Find( _
                ByVal hints As HintBaseCollection) As TaskPaneTableItemHint
            Return DirectCast( _
                HintBase.Find(hints, GetType(TaskPaneTableItemHint)), _
                TaskPaneTableItemHint)
        End Function

    End Class

    ''' <summary>
    ''' Text may be empty but never Nothing: the parameterless constructor sets it empty, and both
    ''' the other constructor and the setter reject Nothing.
    ''' </summary>
    Public Class FieldGroupingHint : Inherits HintBase

#Region "State"
        Private myText As String
#End Region

#Region "Constructors"
        Public Sub New()
            myText = String.Empty
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New()
            If (text Is Nothing) Then
                Throw New ArgumentNullException("text")
            End If
            myText = text
        End Sub
#End Region

#Region "Properties"
        Public Property Text() As String
            Get
                Return myText
            End Get
            Set(ByVal Value As String)
                If Value Is Nothing Then
                    ' For the same Nothing input, the setter throws PropertyNullException while
                    ' the constructor throws ArgumentNullException.
                    Throw New MiraRex.Utilities.PropertyNullException( _
                        "Text")
                End If
                myText = Value
            End Set
        End Property

#End Region

#Region "Core Implementation"
        Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
            ' Three kinds of parent accept this hint: Field, ProcedureParameter and
            ' FindViewSupplementBase. Adding it to any other IHintable throws.
            Return TypeOf targetParent Is Field OrElse _
                    TypeOf targetParent Is ProcedureParameter OrElse _
                    TypeOf targetParent Is FindViewSupplementBase
        End Function

#End Region

#Region "Object core implementation"
        ''' <summary>
        ''' MyBase.ToString gives the full type name, so with a Text of "Address" the result is
        ''' "MiraRex.ApplicationCreator.HintTypes.FieldGroupingHint: Address".
        ''' HintBaseCollection.Document lists hints with this text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyBase.ToString & ": " & Text

        End Function

#End Region

#Region "Documentation Helper"
        Public Shared Sub DocumentTextInTableCell( _
                ByVal doc As HtmlDocumenter, _
                ByVal item As IHintable)

            If doc Is Nothing Then Throw New ArgumentNullException("doc")
            If item Is Nothing Then Throw New ArgumentNullException("item")
            ' Looks the hint up through the item's own Hints collection; if there is none, nothing
            ' is written to doc.
            Dim textHint As FieldGroupingHint = _
                item.Hints.FindFirst(Of FieldGroupingHint)
            If Not textHint Is Nothing Then
                ' Emits a single row holding a single cell with the text inside an i tag; an empty
                ' Text still produces the row.
                doc.TableRowBegin()
                doc.TableCellBegin()
                doc.BeginTag("i")
                doc.Text(textHint.Text)
                doc.EndTag("i")
                doc.TableCellEnd()
                doc.TableRowEnd()
            End If

        End Sub
#End Region

    End Class

End Namespace
