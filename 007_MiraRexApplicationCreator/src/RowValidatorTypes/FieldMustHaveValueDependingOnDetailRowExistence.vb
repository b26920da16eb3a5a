' Validates a master row by demanding an expected value in one of its fields, either when detail
' rows reference the row or when none do, as a flag chooses. The constructor fixes the detail
' reference, the flag, the checked field and the expected value. CheckRow compares the row's value
' with the expected one, and only on a mismatch does it look up detail rows referencing the row's
' ID; it sets the error when the existence result equals the flag.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

  ''' <summary>
  ''' A row validator that demands a value in a field depending on whether detail rows reference the row.
  ''' </summary>
  Public Class FieldMustHaveValueDependingOnDetailRowExistence
    Inherits RowValidatorBase

    Public Sub New(action As RowValidatorAction, detailReferenceField As ReferenceField, triggerIfDetailRowExists As Boolean, fieldToCheck As Field, expectedValue As Object)
      MyBase.New(action)

      If detailReferenceField Is Nothing Then Throw New ArgumentNullException("detailReferenceField")
      If fieldToCheck Is Nothing Then Throw New ArgumentNullException("fieldToCheck")
      ' The reference must point at the checked field's table, because CheckRow looks up details
      ' by this row's ID.
      If detailReferenceField.MasterTable IsNot fieldToCheck.Parent Then Throw New ArgumentException("detailReferenceField must reference booleanField's parent table.")
      If expectedValue Is Nothing Then Throw New ArgumentNullException("expectedValue")

      _DetailReferenceField = detailReferenceField
      _TriggerIfDetailRowExists = triggerIfDetailRowExists
      _FieldToCheck = fieldToCheck
      _ExpectedValue = expectedValue
    End Sub

    Public ReadOnly Property DetailReferenceField As ReferenceField
      Get
        Return _DetailReferenceField
      End Get
    End Property
    Private ReadOnly _DetailReferenceField As ReferenceField

    Public ReadOnly Property TriggerIfDetailRowExists As Boolean
      Get
        Return _TriggerIfDetailRowExists
      End Get
    End Property
    Private ReadOnly _TriggerIfDetailRowExists As Boolean

    Public ReadOnly Property FieldToCheck As Field
      Get
        Return _FieldToCheck
      End Get
    End Property
    Private ReadOnly _FieldToCheck As Field

    Public ReadOnly Property ExpectedValue As Object
      Get
        Return _ExpectedValue
      End Get
    End Property
    Private ReadOnly _ExpectedValue As Object

    Public ReadOnly Property ExpectedValueFormatted As String
      Get
        Return FieldToCheck.FormatValue(ExpectedValue)
      End Get
    End Property

    Public Overrides Sub CheckRow(args As CheckRowArgs)

      If args Is Nothing Then Throw New ArgumentNullException("args")

      ' For example, with flag True, expected True, row value False and one referencing detail
      ' found, the condition becomes True = True and the error is set. With no detail found, the
      ' row passes. A matching value skips the lookup through AndAlso.
      If Not Field.AreValuesEqual(args.Row(FieldToCheck.Name), ExpectedValue) AndAlso (DetailReferenceField.Parent.FindPrimaryKeys(args.Transaction, DetailReferenceField, args.Row("ID"), 1, False).Length > 0) = TriggerIfDetailRowExists Then
        args.ErrorMessage = String.Format("Da {0} Datensatz der Datei '{1}' sich (im Feld '{2}') auf diesen Datensatz bezieht, muss das Feld '{3}' '{4}' enthalten.", If(TriggerIfDetailRowExists, "mindestens ein", "kein"), DetailReferenceField.Parent.FriendlyName, DetailReferenceField.FriendlyName, FieldToCheck.FriendlyName, ExpectedValueFormatted)
      End If
    End Sub

  End Class
End Namespace
