
Namespace RowValidatorTypes


''' <summary>
''' Prüft, dass ein Feldwert abhängig vom Wert eines anderen Feldes ist.
''' </summary>
''' <remarks>
''' Der Werte der zu prüfenden und des auslösenden Feldes müssen denselben
''' Datentyp verwenden.
''' Beide Felder müssen zudem demselben Elterntabelle angehören.
''' </remarks>
Public Class ValueForcesValue
  Inherits RowValidatorBase

#Region "Programmlogik"

#Region "Konstruktoren"

  ''' <summary>
  '''   Legt eine neue Instanz an.
  ''' </summary>
  ''' <param name="action">
  '''   Definiert, ob eine Regelverletzung bewirkt, dass der Satz als ungültig
  '''   eingestuft wird.
  ''' </param>
  ''' <param name="triggerField">
  '''   Das Feld, dessen Wert die Überprüfung steuert.
  ''' </param>
  ''' <param name="triggerValue">
  '''   Der Wert des Feldes <paramref name="triggerField" />, bei dem die
  '''   Überprüfung ausgelöst wird.
  ''' </param>
  ''' <param name="targetField">
  '''   Das zu prüfende Feld.
  ''' </param>
  ''' <param name="targetValue">
  '''   Der Wert des Feldes <paramref name="targetField" />, der geprüft wird.
  ''' </param>
  ''' <remarks>
  '''   Wenn die Werte gemäß <paramref name="targetValue" /> nicht miteinander
  '''   übereinstimmen, wird die Regel verletzt.
  ''' </remarks>
  Public Sub New(action As RowValidatorAction, triggerField As Field, triggerValue As Object, targetField As Field, targetValue As Object)
    MyBase.New(action)
    ' The single values are wrapped into one-element arrays so both constructors share the same
    ' checks.
    Me.Check(triggerField, New Object() {triggerValue}, targetField, New Object() {targetValue})
  End Sub


  ''' <summary>
  '''   Legt eine neue Instanz an.
  ''' </summary>
  ''' <param name="action">
  '''   Definiert, ob eine Regelverletzung bewirkt, dass der Satz als ungültig
  '''   eingestuft wird.
  ''' </param>
  ''' <param name="triggerField">
  '''   Das Feld, dessen Wert die Überprüfung steuert.
  ''' </param>
  ''' <param name="triggerValues">
  '''   Eine Liste der Werte des Feldes <paramref name="triggerField" />, bei
  '''   denen die Überprüfung ausgelöst wird.
  ''' </param>
  ''' <param name="targetField">
  '''   Das zu prüfende Feld.
  ''' </param>
  ''' <param name="targetValues">
  '''   Die Werte des Feldes <paramref name="targetField" /> die geprüft werden.
  ''' </param>
  ''' <remarks>
  '''   Hat das Feld <paramref name="triggerField" /> einen der Werte aus
  '''   <paramref name="triggerValues" />, muss das Feld
  '''   <paramref name="targetField" /> einen der Werte aus
  '''   <paramref name="targetValues" /> haben.
  ''' </remarks>
  Public Sub New(action As RowValidatorAction, triggerField As Field, triggerValues As Object(), targetField As Field, targetValues As Object())
    MyBase.New(action)
    Me.Check(triggerField, triggerValues, targetField, targetValues)
  End Sub


  ''' <summary>
  '''   Überprüft die Argumente eines Konstruktors und übernimmt sie.
  ''' </summary>
  ''' <param name="triggerField">
  '''   Das Feld, dessen Wert die Überprüfung steuert.
  ''' </param>
  ''' <param name="triggerValues">
  '''   Die Werte des Feldes <paramref name="triggerField" />, bei denen die
  '''   Überprüfung ausgelöst wird.
  ''' </param>
  ''' <param name="targetField">
  '''   Das zu prüfende Feld.
  ''' </param>
  ''' <param name="targetValues">
  '''   Die Werte des Feldes <paramref name="targetField" />, die geprüft werden.
  ''' </param>
  ''' <remarks>
  '''   Wirft eine Ausnahme, wenn die Argumente gegen Regeln verstoßen.
  ''' </remarks>
  Private Sub Check(triggerField As Field, triggerValues As Object(), targetField As Field, targetValues As Object())
    If triggerField Is Nothing Then Throw New ArgumentNullException("triggerField")
    If targetField Is Nothing Then Throw New ArgumentNullException("targetField")
    ' Only the trigger's Parent is tested for Nothing. The identity check below then forces the
    ' target onto the same non-Nothing table.
    If triggerField.Parent Is Nothing Then Throw New ArgumentException("triggerField must belong to a table.", "triggerField")
    If triggerField.Parent IsNot targetField.Parent Then
      Throw New ArgumentException("triggerField and targetField must belong to the same table.")
    End If
    ' Empty arrays are rejected like Nothing, with ArgumentNullException.
    If triggerValues Is Nothing OrElse triggerValues.Length = 0 Then
      Throw New ArgumentNullException("triggerValues")
    End If
    If targetValues Is Nothing OrElse targetValues.Length = 0 Then
      Throw New ArgumentNullException("targetValues")
    End If
    Me.myTriggerField = triggerField
    ' Nothing entries become DBNull.Value, the value a DataRow holds for a missing field. This
    ' lets them match row values in CheckRow and produce IS NULL or IS NOT NULL in the SQL
    ' condition.
    Me.myTriggerValues = (From value In triggerValues Select IIf(value Is Nothing, DBNull.Value, value)).ToArray()
    Me.myTargetField = targetField
    Me.myTargetValues = (From value In targetValues Select IIf(value Is Nothing, DBNull.Value, value)).ToArray()
  End Sub

#End Region

#Region "Methoden"


  ''' <summary>
  '''   Überprüft eine einzelne Datenzeile.
  ''' </summary>
  ''' <param name="args">
  '''   Wird unverändert an <see cref="RowValidatorBase.CheckRowArgs" /> übergeben.
  ''' </param>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    If args Is Nothing Then Throw New ArgumentNullException("args")
    Dim triggerValue As Object = args.Row(myTriggerField.Name)
    Dim targetValue As Object = args.Row(myTargetField.Name)
    ' Das auslösende Feld hat einen Wert, der den Test auslöst, und das
    ' zu prüfende Feld hat einen verdächtigen Wert.
    If myTriggerValues.Where(Function(value) Field.AreValuesEqual(triggerValue, value)).FirstOrDefault() IsNot Nothing AndAlso myTargetValues.Where(Function(value) Field.AreValuesEqual(targetValue, value)).FirstOrDefault() Is Nothing Then
      ' One allowed value gives "muss ... lauten", while several give a list of all allowed
      ' values.
      If myTargetValues.Length = 1 Then
        args.ErrorMessage = String.Format("Wenn das Feld '{0}' den Wert {1} hat, muss das Feld '{2}' {3} lauten.", myTriggerField.FriendlyName, myTriggerField.FormatValue(args.Transaction, triggerValue), myTargetField.FriendlyName, myTargetField.FormatValue(args.Transaction, myTargetValues(0)))
      Else
        args.ErrorMessage = String.Format("Wenn das Feld '{0}' den Wert {1} hat, muss das Feld '{2}' einen der Werte {3} haben.", myTriggerField.FriendlyName, myTriggerField.FormatValue(args.Transaction, triggerValue), myTargetField.FriendlyName, String.Join(", ", myTargetValues.Select(Function(value) myTargetField.FormatValue(args.Transaction, value))))
      End If
      ' Focus goes to the target field, the one that has to change.
      args.FocusField = myTargetField
    End If
  End Sub


  ''' <summary>
  '''   Fügt der Bedingung der Where-Klausel einen Ausdruck hinzu.
  ''' </summary>
  ''' <param name="conditionBuilder">
  '''   Der Bedingungs-Generator, der für die Datensatz-Auswahl vor einem
  '''   Schreibvorgang verwendet wird.
  ''' </param>
  Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder)

    If conditionBuilder Is Nothing Then Throw New ArgumentNullException("conditionBuilder")

    ' One negated test is ANDed per trigger value, so this part is true when the trigger field
    ' holds none of them. A DBNull trigger value becomes IS NOT NULL.
    Dim triggerConditionBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)
    For Each triggerValue In Me.myTriggerValues
      If Convert.IsDBNull(triggerValue) Then
        triggerConditionBuilder.AddExpression(String.Format("{0} IS NOT NULL", myTriggerField.Name))
      Else
        triggerConditionBuilder.AddExpression(String.Format("{0} <> {1}", myTriggerField.Name, myTriggerField.FormatValueForSqlServer(triggerValue)))
      End If
    Next triggerValue

    ' The row passes when it is not triggered OR the target holds an allowed value. Example:
    ' trigger values 1 and 2 and target values x and Nothing give the parts "T <> 1 AND T <> 2",
    ' "C = x" and "C IS NULL", joined with OR.
    Dim alternateConditionBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    alternateConditionBuilder.AddExpression(triggerConditionBuilder.ToString())

    For Each targetValue In myTargetValues
      If Convert.IsDBNull(targetValue) Then
        alternateConditionBuilder.AddExpression(String.Format("{0} IS NULL", myTargetField.Name))
      Else
        alternateConditionBuilder.AddExpression(String.Format("{0} = {1}", myTargetField.Name, myTargetField.FormatValueForSqlServer(targetValue)))
      End If
    Next targetValue

    ' The whole alternative is added as one expression of the caller's builder.
    conditionBuilder.AddExpression(alternateConditionBuilder.ToString())
  End Sub

#End Region

#End Region

#Region "Felder"

  ''' <summary>
  '''   Das Feld, dessen Wert die Überprüfung steuert.
  ''' </summary>
  Private myTriggerField As Field


  ''' <summary>
  '''   Das zu prüfende Feld.
  ''' </summary>
  Private myTargetField As Field

  ''' <summary>
  '''   Die Werte des auslösenden Feldes, bei denen die Überprüfung ausgelöst wird.
  ''' </summary>
  Private myTriggerValues As Object()

  ''' <summary>
  '''   Die zulässigen Werte des zu prüfenden Feldes.
  ''' </summary>
  Private myTargetValues As Object()

#End Region

End Class

End Namespace
