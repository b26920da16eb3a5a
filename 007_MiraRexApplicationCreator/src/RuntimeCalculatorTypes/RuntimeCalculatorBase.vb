' Base class that supplies the shared parts of IRuntimeCalculator, leaving only Invoke to
' subclasses. It stores the invocation kinds and owns the output and input field sets. It can also
' attach a group heading to the first output field. That heading is applied lazily on reading
' OutputFields, so it must be set before the fields are read with at least one field present.
Namespace RuntimeCalculatorTypes
Public MustInherit Class RuntimeCalculatorBase
  Implements IRuntimeCalculator

  ''' <summary>
  ''' A calculator that is never invoked is rejected.
  ''' </summary>
  Protected Sub New(ByVal invocations As RuntimeCalculatorInvocations)
    If invocations = RuntimeCalculatorInvocations.None Then
      Throw New ArgumentException("invocations must not be None", "invocations")
    End If

    myInvocations = invocations
  End Sub

  Private myInvocations As RuntimeCalculatorInvocations
  Public ReadOnly Property Invocations() As RuntimeCalculatorInvocations Implements IRuntimeCalculator.Invocations
    Get
      Return myInvocations
    End Get
  End Property

  Private myOutputFields As New UnboundFieldCollection(True)
  Public ReadOnly Property OutputFields() As UnboundFieldCollection Implements IRuntimeCalculator.OutputFields
    Get
      ' Applies the pending heading before handing out the collection, so field 0 carries it once
      ' fields exist.
      EnsureGroupHeadingForFirstField()
      Return myOutputFields
    End Get
  End Property

  Public MustOverride Sub Invoke(ByVal args As RuntimeCalculatorInvocationArgs) Implements IRuntimeCalculator.Invoke

  ''' <summary>
  ''' Only fields the accessor already holds calculated values for are reset; others are skipped.
  ''' </summary>
  Public Sub ResetOutputFieldValues(ByVal accessor As DataAccessor) Implements IRuntimeCalculator.ResetOutputFieldValues
    If accessor Is Nothing Then Throw New ArgumentNullException("accessor")

    For Each field As Field In Me.OutputFields
      If accessor.RuntimeCalculatedValues.Contains(field) Then
        accessor.RuntimeCalculatedValues(field).ResetValue()
      End If
    Next field
  End Sub

#Region "Management of group heading for output fields"

  Private myGroupHeadingForFirstField As String = String.Empty
  Public Property GroupHeadingForFirstField() As String
    Get
      Return myGroupHeadingForFirstField
    End Get
    Set(ByVal value As String)
      ' Once the hint sits on field 0 it cannot be changed, so later assignments are refused.
      If myGroupHeadingHasBeenApplied Then
        Throw New InvalidOperationException("You may not set the GroupHeadingForFirstField property if it has already been applied.")
      End If

      ' Nothing is stored as String.Empty, which EnsureGroupHeadingForFirstField treats as no
      ' heading.
      If value Is Nothing Then
        myGroupHeadingForFirstField = String.Empty
      Else
        myGroupHeadingForFirstField = value
      End If
    End Set
  End Property

  Private myGroupHeadingHasBeenApplied As Boolean
  Public ReadOnly Property GroupHeadingHasBeenApplied() As Boolean
    Get
      Return myGroupHeadingHasBeenApplied
    End Get
  End Property

  ''' <summary>
  ''' Runs at most once. An empty heading or an empty field list leaves the flag unset so a later
  ''' read can still apply it. For example, after one field has been added, the next OutputFields
  ''' read puts the FieldGroupingHint on that field.
  ''' </summary>
  Private Sub EnsureGroupHeadingForFirstField()
    If Not myGroupHeadingHasBeenApplied AndAlso Not String.IsNullOrEmpty(myGroupHeadingForFirstField) AndAlso myOutputFields.Count > 0 Then
      myGroupHeadingHasBeenApplied = True
      myOutputFields(0).Hints.Add(New HintTypes.FieldGroupingHint(Me.myGroupHeadingForFirstField))
    End If
  End Sub

#End Region

  Private myInputFieldsForOnFieldValueChangeInvocation As New Generic.HashSet(Of Field)()
  Public ReadOnly Property InputFieldsForOnFieldValueChangeInvocation() As Generic.HashSet(Of Field) Implements IRuntimeCalculator.InputFieldsForOnFieldValueChangeInvocation
    Get
      Return myInputFieldsForOnFieldValueChangeInvocation
    End Get
  End Property

End Class
End Namespace
