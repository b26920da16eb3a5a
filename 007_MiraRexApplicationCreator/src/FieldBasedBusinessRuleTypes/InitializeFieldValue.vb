' Fills an empty field in a newly added row with an initial value, at most once per row. The
' abstract base decides when to write and remembers the last row it filled. Derived classes only
' supply the value: either a fixed object given at construction, or the last used value read from
' application-scope configuration.
Namespace FieldBasedBusinessRuleTypes

  Public MustInherit Class InitializeFieldValueBase
    Inherits FieldBasedBusinessRuleBase

#Region "Construction"

    Protected Sub New(
        ByVal [field] As Field
      )
      MyBase.New([field])
    End Sub

#End Region

#Region "Abstract followed by Supplier"

    ' This class avoids setting the current value of the field every time
    ' the row considered is changed. This is done by checking whether the
    ' current row is the same as the row in which the value has been set most recent.

    Private myLastRow As DataRow

    Protected MustOverride Function GetInitialValue() As Object

#End Region

#Region "Action and preparation for action"

    Public Overrides Sub Action(ByVal args As ActionArgs)
      ' All three conditions must hold: the row is new, the field is still DBNull, and the row is
      ' not the one filled last. So if the user clears the field in that same row afterwards, it
      ' is not filled again.
      If args.Row.RowState = DataRowState.Added AndAlso Convert.IsDBNull(Me(args.Row, Me.WatchedField)) AndAlso args.Row IsNot myLastRow Then
        Dim initialValue As Object
        initialValue = Me.GetInitialValue
        If initialValue IsNot Nothing AndAlso Not Convert.IsDBNull(initialValue) Then
          Me(args.Row, Me.WatchedField) = initialValue
          myLastRow = args.Row
        Else
          ' Forgetting the row when no value is available lets a later call for the same row try
          ' again.
          myLastRow = Nothing
        End If
      End If
    End Sub

#End Region

  End Class

  Public Class InitializeWithFixedInitialValue
    Inherits InitializeFieldValueBase

#Region "Construction"

    Public Sub New(
        [field] As Field,
        initialValue As Object
      )
      MyBase.New([field])

      ' Nothing is rejected because Action would then skip the write on every call.
      If initialValue Is Nothing Then Throw New ArgumentNullException("initialValue")

      _InitialValue = initialValue
    End Sub

#End Region

    Public ReadOnly Property InitialValue As Object

    Protected Overrides Function GetInitialValue() As Object
      Return Me.InitialValue
    End Function

  End Class


  Public Class RestoreLastUsedFieldValue
    Inherits InitializeFieldValueBase

#Region "Construction"

    Public Sub New(
        [field] As Field
      )
      MyBase.New([field])
    End Sub

    Public Sub New(
        [field] As Field,
        triggeringRowType As RowBasedBusinessRuleTypes.SaveLastUsedFieldValueTriggeringRowType
      )
      MyBase.New([field])

      ' Also registers a row rule on the field's table that saves the value under the option key
      ' that GetInitialValue reads. The one-argument constructor registers no such rule.
      [field].Parent.RowBasedBusinessRules.Add(New RowBasedBusinessRuleTypes.SaveLastUsedFieldValue([field], triggeringRowType))
    End Sub

#End Region

    Protected Overrides Function GetInitialValue() As Object
      ' Both sides take the option key from SaveLastUsedFieldValue, so reading and saving use the
      ' same key for a field. Nothing or DBNull here leaves the field empty.
      Return Configuration.ConfigurationManager.Item(RowBasedBusinessRuleTypes.SaveLastUsedFieldValue.GetOptionKey(Me.WatchedField), Configuration.OptionScope.Application)
    End Function

  End Class

End Namespace
