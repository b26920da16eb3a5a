Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
''' <summary>
''' Ein <see cref="FieldNotNullDependingOnBooleanFieldRowValidator"
''' /> stellt sicher, dass ein bestimmtes Feld nur<br/>
''' <see cref="TriggeringBooleanField"/> = <see cref="TriggeringValue"/>
''' </summary>
Public Class FieldNotNullDependingOnBooleanFieldRowValidator
  Inherits RowValidatorBase

  ''' <param name="triggeringBooleanField">das Feld, dessen Wert die Prüfung auslöst
  ''' <para/><c>triggeringBooleanField</c> darf nicht Teil
  '''   von <c>fieldToCheck</c> sein</param>
  ''' <param name="triggeringValue">
  ''' <para/>Wenn <c>triggeringBooleanField</c> diesen Wert enthält, wird geprüft, ob
  '''   das Feld <c>fieldToCheck</c> Null ist oder nicht Null ist.</param>
  ''' <param name="nullIsError">
  ''' <para/>Wenn <c>triggeringBooleanField</c> = <c>triggeringValue</c> ist, kann <c>fieldToCheck</c>
  ''' </param>
  ''' <remarks>
  ''' <para/>Dieser <see cref="RowValidatorBase"/> sorgt z.B. dafür,
  ''' daß im Vorgang beim abschliessen das Abschlussdatum
  ''' ausgefüllt werden muss (andernfalls macht das Datenfeld Abschliessdatum
  ''' wenig Sinn).</remarks>
  Public Sub New(triggeringBooleanField As BooleanField, triggeringValue As Boolean, fieldToCheck As Field, nullIsError As Boolean, action As RowValidatorAction)
    MyBase.New(action)
    If fieldToCheck Is Nothing Then Throw New ArgumentNullException("fieldToCheck")
    If triggeringBooleanField.Parent IsNot fieldToCheck.Parent Then Throw New ArgumentException("triggeringBooleanField and fieldToCheck must belong to the same table.")
    If triggeringBooleanField Is fieldToCheck Then Throw New ArgumentException("triggeringBooleanValue must not be the field to check.")
    ' A non-nullable field is never null, so the rule would either always hold or always fail.
    If Not fieldToCheck.IsNullable Then Throw New ArgumentException("This rule makes sense only for nullable fields.", "fieldToCheck")
    Me._TriggeringBooleanField = triggeringBooleanField
    Me._FieldToCheck = fieldToCheck
    Me._TriggeringValue = triggeringValue
    Me._NullIsError = nullIsError
  End Sub

  Public Overrides Sub CheckRow(args As CheckRowArgs)
    ' An error occurs only when the trigger has TriggeringValue and the field's nullness equals
    ' NullIsError. With NullIsError = True an empty field fails; with False a filled field fails.
    If DirectCast(Me(args, TriggeringBooleanField), Boolean) = TriggeringValue AndAlso Convert.IsDBNull(Me(args, FieldToCheck)) = NullIsError Then
      Dim strValue As String
      If TriggeringValue Then
        strValue = "aktiviert"
      Else
        strValue = "deaktiviert"
      End If
      Dim muss As String
      ' Abort produces "muss"; every other action produces the advisory "sollte".
      If Action = RowValidatorAction.Abort Then
        muss = "muss"
      Else
        muss = "sollte"
      End If
      Dim nullstr As String
      If NullIsError Then
        nullstr = "ausgefüllt sein"
      Else
        nullstr = "frei bleiben"
      End If
      args.ErrorMessage = String.Format("Wenn das Feld {0} {1} ist, {2} das Feld {3} {4}.", _
       TriggeringBooleanField.FriendlyName, strValue, _
       muss, FieldToCheck.FriendlyName, nullstr _
       )
      args.FocusField = FieldToCheck
    End If
  End Sub

  ''' <summary>
  ''' Written as an implication: "trigger is not TriggeringValue, or the field condition holds".
  ''' That is why strValue is the opposite value. For TriggeringValue = True and NullIsError = True
  ''' the result is "((Done = 0) OR (DoneDate IS NOT NULL))".
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder)
    Dim strValue As String
    If TriggeringValue Then
      strValue = "0"
    Else
      strValue = "1"
    End If

    Dim strNull As String
    If NullIsError Then
      strNull = "IS NOT NULL"
    Else
      strNull = "IS NULL"
    End If

    conditionBuilder.AddExpression( _
     String.Format(Globalization.CultureInfo.InvariantCulture, "(({0} = {1}) OR ({2} {3}))", _
      TriggeringBooleanField.Name, _
      strValue, _
      FieldToCheck.Name, _
      strNull _
     ) _
    )
  End Sub

  Public ReadOnly Property TriggeringBooleanField As BooleanField

  Public ReadOnly Property TriggeringValue As Boolean

  Public ReadOnly Property FieldToCheck As Field

  Public ReadOnly Property NullIsError As Boolean
End Class
End Namespace
