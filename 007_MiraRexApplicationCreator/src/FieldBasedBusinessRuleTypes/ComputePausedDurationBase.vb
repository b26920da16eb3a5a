' Computes a duration for a row from two fields of the same type, subtracts the tick values of any
' number of pause fields, and writes the result into a tick-based result field. A derived class
' supplies GetDuration, which turns the from and to values into a Long. Action reads both values,
' calls GetDuration and then subtracts each pause. When either value is DBNull, the result can
' optionally be reset and its control re-enabled. When the duration can be computed, the control
' can optionally be disabled.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

  Public MustInherit Class ComputePausedDurationBase(Of TField As RangeValidatingField, TFieldValue)
    Inherits FieldBasedBusinessRuleBase

#Region "Construction"
    
    ''' <summary>
    ''' Only the pause fields go to the base constructor. From, to and result are checked here: none
    ''' may be Nothing, and every field must share fromField's Parent. Otherwise an
    ''' ArgumentNullException or ArgumentException is raised before any state is stored.
    ''' </summary>
    Protected Sub New(ByVal fromField As TField, ByVal toField As TField, ByVal resultField As TimeSpanTickField, ByVal disableResultFieldIfComputable As Boolean, ByVal clearResultFieldIfNotComputable As Boolean, ByVal ParamArray pauseFields As TimeSpanTickField())
      MyBase.New(pauseFields)

      If fromField Is Nothing Then Throw New ArgumentNullException("fromField")
      If toField Is Nothing Then Throw New ArgumentNullException("toField")
      If resultField Is Nothing Then Throw New ArgumentNullException("resultField")

      If fromField.Parent IsNot toField.Parent Then Throw New ArgumentException("fromField and toField must belong to the same table.")
      If fromField.Parent IsNot resultField.Parent Then Throw New ArgumentException("fromField and resultField must belong to the same table.")
      For Each pauseField As TimeSpanTickField In pauseFields
        If pauseField Is Nothing Then Throw New ArgumentException("pauseFields may not contain Nothing.")
        If pauseField.Parent IsNot fromField.Parent Then Throw New ArgumentException("All pauseFields must belong to the same table as fromField.")
      Next pauseField

      Me.myFromField = fromField
      Me.myToField = toField
      Me.myResultField = resultField
      Me.myDisableResultFieldIfComputable = disableResultFieldIfComputable
      Me.myClearResultFieldIfNotComputable = clearResultFieldIfNotComputable
      Me.myPauseFields = pauseFields
    End Sub

#End Region

#Region "Members"

    Private myFromField As TField
    Private myToField As TField
    Private myDisableResultFieldIfComputable As Boolean
    Private myClearResultFieldIfNotComputable As Boolean

    Public ReadOnly Property FromField() As TField
      Get
        Return Me.myFromField
      End Get
    End Property

    Public ReadOnly Property ToField() As TField
      Get
        Return Me.myToField
      End Get
    End Property

    Public ReadOnly Property ResultField() As TimeSpanTickField
      Get
        Return Me.myResultField
      End Get
    End Property
    Private myResultField As TimeSpanTickField

    Public Property DisableResultFieldIfComputable() As Boolean
      Get
        Return Me.myDisableResultFieldIfComputable
      End Get
      Set(ByVal value As Boolean)
        Me.myDisableResultFieldIfComputable = value
      End Set
    End Property

    Public Property ClearResultFieldIfNotComputable() As Boolean
      Get
        Return Me.myClearResultFieldIfNotComputable
      End Get
      Set(ByVal value As Boolean)
        Me.myClearResultFieldIfNotComputable = value
      End Set
    End Property

    Public Function GetPauseFields() As TimeSpanTickField()
      ' Returns a copy of the array, so a caller that replaces elements of the returned array
      ' cannot change the pauses that Action uses.
      Return DirectCast(Me.myPauseFields.Clone, TimeSpanTickField())
    End Function
    Private myPauseFields As TimeSpanTickField()

#End Region

    ''' <summary>
    ''' Must return the span in the same unit the pause fields hold, because Action subtracts their
    ''' Long values from it directly. Action calls it only when both values are non-DBNull.
    ''' </summary>
    Protected MustOverride Function GetDuration(ByVal fromValue As TFieldValue, ByVal toValue As TFieldValue) As Long

    Public Overrides Sub [Action](ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
      Dim fromValue As Object = Me(args.Row, Me.myFromField)
      Dim toValue As Object = Me(args.Row, Me.myToField)
      If Convert.IsDBNull(fromValue) OrElse Convert.IsDBNull(toValue) Then
        ' Daten unvollständig, Berechnung nicht möglich
        If Me.myClearResultFieldIfNotComputable Then
          ' The result falls back to DBNull only when the result field defines no default value.
          If Me.myResultField.HasDefault Then
            Me(args.Row, Me.myResultField) = Me.myResultField.DefaultValue
          Else
            Me(args.Row, Me.myResultField) = DBNull.Value
          End If
        End If
        ' The flag that disables the control when a result exists re-enables it here, so the user
        ' can enter a result by hand while the inputs are incomplete.
        If Me.myDisableResultFieldIfComputable Then
          args.Connector.EnableControl(Me.myResultField, True)
        End If
      Else
        Dim duration As Long
        duration = Me.GetDuration(DirectCast(fromValue, TFieldValue), DirectCast(toValue, TFieldValue))

        ' Pausen sollten immer Ticks enthalten
        For Each pauseField As TimeSpanTickField In myPauseFields
          Dim pauseFieldValue As Object
          pauseFieldValue = Me(args.Row, pauseField)
          ' Empty pauses are skipped rather than treated as errors. Example: a span of
          ' 36,000,000,000 ticks (one hour) with pauses of 6,000,000,000 and DBNull gives
          ' 30,000,000,000. The result is not clamped, so pauses longer than the span produce a
          ' negative value.
          If Not Convert.IsDBNull(pauseFieldValue) Then
            duration -= DirectCast(pauseFieldValue, Long)
          End If
        Next pauseField

        ' This branch always overwrites the result and never resets it to the default.
        Me(args.Row, Me.myResultField) = duration
        If Me.myDisableResultFieldIfComputable Then
          args.Connector.EnableControl(Me.myResultField, False)
        End If
      End If
    End Sub

  End Class
End Namespace
