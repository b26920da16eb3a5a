' Serves as the abstract base for one filter condition attached to a FieldInfo parent, and lists
' its derived types for XML serialization. It builds input fields lazily through the subclass's
' PopulateInputFields, then locks them. It then reads and writes their values through the
' subclass's NativeValue indexer, with DBNull and Nothing swapped at the database boundary.
' Whether the condition counts as used, and its description, combine subclass results with runtime
' parameter definitions. Once input fields exist, IsAggregateCondition can no longer change, so
' that flag must be set before anything reads InputFields.
Imports System.ComponentModel
Imports System.Xml.Serialization

Imports MiraRex.Utilities.Collections

Namespace AdHocAnalysis

''' <summary>
''' XmlSerializer only recognises these derived types where a ConditionBase is expected if they are
''' declared here.
''' </summary>
<XmlInclude(GetType(IsNullCondition))> _
<XmlInclude(GetType(EqualsCondition))> _
<XmlInclude(GetType(FieldTypeCheckingConditionBase(Of Field)))> _
<XmlInclude(GetType(RangeCondition))> _
<XmlInclude(GetType(StringLikeCondition))> _
<XmlInclude(GetType(FindViewSupplementCondition))> _
<Serializable()> _
Public MustInherit Class ConditionBase
    Implements IParented(Of FieldInfo)

    Public Event IsAggregateConditionChanged As EventHandler
    Protected Sub OnIsAggregateCondition(ByVal e As EventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent IsAggregateConditionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Builds the collection only once: the subclass fills it, and it is locked before any caller
    ''' can see it.
    ''' </summary>
    Protected Sub EnsureInputFields()
        If myInputFields Is Nothing Then
            myInputFields = New InputFieldCollection(False, Me)
            PopulateInputFields()
            myInputFields.Lock()
        End If
    End Sub

    ''' <summary>
    ''' Not serialized; after deserialization the collection is rebuilt on first access.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property InputFields() As InputFieldCollection
        Get
            EnsureInputFields()
            Return myInputFields
        End Get
    End Property
    <NonSerialized()> _
    Private myInputFields As InputFieldCollection

    Public Event ParentChanged As EventHandler Implements IParented(Of FieldInfo).ParentChanged
    Public Sub OnParentChanged(ByVal e As EventArgs) Implements IParented(Of FieldInfo).OnParentChanged
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent ParentChanged(Me, e)
    End Sub
    <NonSerialized()> _
    Private myParent As FieldInfo
    <XmlIgnore()> _
    Public Property Parent() As FieldInfo Implements IParented(Of FieldInfo).Parent
        Get
            Return myParent
        End Get
        Set(ByVal value As FieldInfo)
            ' Raises ParentChanged only when the reference actually changes, so assigning the same
            ' parent again is silent.
            If Not value Is myParent Then
                myParent = value
                OnParentChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Public Event DescriptionChanged As EventHandler
    Protected Sub OnDescriptionChanged(ByVal e As EventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent DescriptionChanged(Me, e)
    End Sub

    Public MustOverride ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
    ''' <summary>
    ''' When any input field has a runtime parameter, the literal " [zur Laufzeit]" is appended to
    ''' the subclass text.
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get
            If HasRuntimeParameters Then
                Return DescriptionBesidesRuntimeParameterDefinitions & " [zur Laufzeit]"
            Else
                Return DescriptionBesidesRuntimeParameterDefinitions
            End If
        End Get
    End Property

    ''' <summary>
    ''' True if any runtime parameter definition exists, even one with no matching input field, or
    ''' if the subclass reports use.
    ''' </summary>
    Public ReadOnly Property IsUsed() As Boolean
        Get
            Return myRuntimeParameterDefinitions.Count > 0 Or IsUsedBesidesRuntimeParameterDefinitions
        End Get
    End Property

    Private myInverted As Boolean
    Public Property Inverted() As Boolean
        Get
            Return myInverted
        End Get
        Set(ByVal value As Boolean)
            ' The change raises DescriptionChanged because the description text includes
            ' InvertedText.
            If value <> myInverted Then
                myInverted = value
                OnDescriptionChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Private myIsAggregateCondition As Boolean
    Private myHasIsAggregateConditionBeenSet As Boolean
    Public Property IsAggregateCondition() As Boolean
        Get
            Return myIsAggregateCondition
        End Get
        Set(ByVal value As Boolean)
            If value <> myIsAggregateCondition Then
                ' PopulateInputFields may have run under the old value, so a change is refused
                ' once fields exist. Reading InputFields, Description or HasRuntimeParameters
                ' therefore freezes this flag.
                If Not myInputFields Is Nothing Then Throw New InvalidOperationException("IsAggregateCondition cannot be modified when InputFields have already been created.")
                myIsAggregateCondition = value
                ' Records only real changes: setting False on a new instance leaves
                ' HasIsAggregateConditionBeenSet False.
                myHasIsAggregateConditionBeenSet = True
                OnIsAggregateCondition(EventArgs.Empty)
            End If
        End Set
    End Property


    Protected ReadOnly Property HasIsAggregateConditionBeenSet() As Boolean
        Get
            Return myHasIsAggregateConditionBeenSet
        End Get
    End Property

    ''' <summary>
    ''' Returns "NOT" with no trailing space; callers place a parenthesis directly after it, as in
    ''' "NOT(x IS NULL)".
    ''' </summary>
    Protected Function GetNotOperator() As String
        If Inverted Then
            Return "NOT"
        Else
            Return String.Empty
        End If
    End Function


    ''' <summary>
    ''' Accepts only an input field of this condition; since InputField equality is by reference, a
    ''' field with the same name from another condition is rejected. A stored Nothing reads back as
    ''' DBNull.Value, and a written DBNull is stored as Nothing through the NativeValue indexer.
    ''' </summary>
    Public Property DatabaseValue(ByVal inputField As InputField) As Object
        Get
            If InputFields.Contains(inputField) Then
                Dim value As Object = Me(inputField)
                If value Is Nothing Then
                    Return DBNull.Value
                Else
                    Return value
                End If
            Else
                Throw New ArgumentException("Wrong inputField.")
            End If
        End Get
        Set(ByVal value As Object)
            If InputFields.Contains(inputField) Then
                If Convert.IsDBNull(value) Then
                    Me(inputField) = Nothing
                Else
                    Me(inputField) = value
                End If
            Else
                Throw New ArgumentException("Wrong inputField.")
            End If
        End Set
    End Property


    Protected MustOverride Sub PopulateInputFields()

    ' This should only be used for inputFields that have been added by the class itself.
    <XmlIgnore()> _
    Protected Default MustOverride Property NativeValue( _
        ByVal inputField As InputField) As Object

    ''' <summary>
    ''' The trailing space lets this text sit directly before the next word of a description.
    ''' </summary>
    Protected ReadOnly Property InvertedText() As String
        Get
            If myInverted Then
                Return "nicht "
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property RuntimeParameterDefinitions() As RuntimeParameterDefinitionCollection
        Get
            Return myRuntimeParameterDefinitions
        End Get
    End Property
    <NonSerialized()> _
    Private myRuntimeParameterDefinitions As New RuntimeParameterDefinitionCollection()

    ''' <summary>
    ''' Looks up each input field's definition by the field's name. Definitions whose name matches
    ''' no input field are ignored. Calling this builds InputFields.
    ''' </summary>
    Public ReadOnly Property HasRuntimeParameters() As Boolean
        Get
            For Each inputField As InputField In InputFields
                Dim runtimeParameterDefinition As RuntimeParameterDefinition = RuntimeParameterDefinitions(inputField.Name)
                If Not runtimeParameterDefinition Is Nothing Then
                    If runtimeParameterDefinition.QueryAtRuntime OrElse runtimeParameterDefinition.Calculator IsNot Nothing Then Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public MustOverride Sub BuildCommandText( _
             ByVal context As CommandBuilderContext, _
             ByVal builder As ConditionBuilder)

    ''' <summary>
    ''' Emits a VB With-block that recreates this condition, for example "With .Add(New &lt;full
    ''' type name&gt;(InsertExpectedCondition))" followed by ".Inverted = True" when inverted, then
    ''' "End With". The token is written literally in place of constructor arguments.
    ''' </summary>
    Public Function GetVBCodeQueryDefinition() As String
        Const InsertExpectedCodeToken As String = "InsertExpectedCondition"
        Dim vbCode As New System.Text.StringBuilder()
        vbCode.Append("With .Add(New " & Me.GetType().ToString() & "(")
        vbCode.Append(InsertExpectedCodeToken)
        vbCode.Append("))" & Environment.NewLine)
        If Inverted Then
            vbCode.Append(".Inverted = True" & Environment.NewLine)
        End If
        If IsAggregateCondition Then
            vbCode.Append(".IsAggregateCondition = True" & Environment.NewLine)
        End If
        vbCode.Append("End With" & Environment.NewLine)
        Return vbCode.ToString()
    End Function

    Public MustOverride ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean

    ''' <summary>
    ''' Pairs each definition with the input field of the same name and adds one value per
    ''' definition to the caller's collection.
    ''' </summary>
    Friend Sub CollectRuntimeParameterValues(ByVal runtimeParameterValues As RuntimeParameterValueCollection)
        For Each runtimeParameterDefinition As RuntimeParameterDefinition In RuntimeParameterDefinitions
            runtimeParameterValues.Add( _
                New RuntimeParameterValue( _
                    InputFields(runtimeParameterDefinition.InputFieldName), _
                    runtimeParameterDefinition))
        Next runtimeParameterDefinition
    End Sub

    ''' <summary>
    ''' Needs Parent to be set when the condition is an aggregate; otherwise it returns an empty
    ''' prefix.
    ''' </summary>
    Protected Function GetAggregationGroupCalculationFriendlyPrefix() As String
        If Me.IsAggregateCondition Then
            Return Parent.GetGroupCalculationFriendlyPrefix()
        Else
            Return String.Empty
        End If
    End Function
End Class

End Namespace
