Imports MiraRex.Utilities


Namespace RowValidatorTypes


''' <summary>
''' Begrenzt die Anzahl Felder, die denselben Wert haben.
''' </summary>
Public Class LimitNumberOfFieldsWithValue
  Inherits RowValidatorBase

#Region "Eigenschaften"

  ''' <summary>
  '''   Der Wert, auf den geprüft wird.
  ''' </summary>
  Public ReadOnly Property TriggerValue As Object


  ''' <summary>
  '''   Die Mindestanzahl übereinstimmender Felder, die es geben muss.
  ''' </summary>
  Public ReadOnly Property MinimumCount As Integer


  ''' <summary>
  '''   Die Höchstanzahl übereinstimmender Felder, die es geben darf.
  ''' </summary>
  Public ReadOnly Property MaximumCount As Integer

#End Region

#Region "Programmlogik"

#Region "Konstruktoren"

  ''' <summary>
  '''   Legt eine neue Instanz an.
  ''' </summary>
  ''' <param name="action">Die Aktion bei Regelverletzung.</param>
  ''' <param name="triggerValue">
  '''   Der Wert, auf den geprüft wird.
  ''' </param>
  ''' <param name="minimumCount">
  '''   Die Mindestanzahl übereinstimmender Felder, die es geben muss.
  ''' </param>
  ''' <param name="maximumCount">
  '''   Die Höchstanzahl übereinstimmender Felder, die es geben darf.
  ''' </param>
  ''' <param name="fields">Die Liste zu prüfender Felder.</param>
  Public Sub New(action As RowValidatorAction, triggerValue As Object, minimumCount As Integer, maximumCount As Integer, ParamArray fields As Field())
    MyBase.New(action)
    ' Only Nothing is rejected. DBNull.Value is accepted and becomes IS NULL in the SQL condition.
    If triggerValue Is Nothing Then Throw New ArgumentNullException("triggerValue")
    If minimumCount < 0 Then Throw New ArgumentOutOfRangeException("minimumCount")
    If maximumCount < 0 Then Throw New ArgumentOutOfRangeException("maximumCount")
    ' Both counts are non-negative and MinimumCount is at most MaximumCount. Equal counts demand
    ' an exact number of matching fields.
    If minimumCount > maximumCount Then Throw New ArgumentException("minimumCount must not be greater than maximumCount.")
    If fields Is Nothing OrElse fields.Length = 0 Then Throw New ArgumentNullException("fields")
    If fields.Contains(Nothing) Then Throw New ArgumentException("fields must not contain empty elements.")
    ' A duplicate field would be counted twice, both in CheckRow and in the summed CASE
    ' expressions.
    If fields.Length <> fields.Distinct().Count Then Throw New ArgumentException("fields must not contain duplicates.")
    Me.TriggerValue = triggerValue
    Me.MinimumCount = minimumCount
    Me.MaximumCount = maximumCount
    Me.myFields = fields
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

    Dim numberOfFieldsWithValue As Integer = Me.myFields.Where(Function(f) Field.AreValuesEqual(args.Row(f.Name), Me.TriggerValue)).Count()
    If numberOfFieldsWithValue < MinimumCount Then
      ' Zu wenige Felder haben einen solchen Wert.
      args.ErrorMessage = String.Format("Mindestens {0:N0} der folgenden Felder {1} {2} enthalten: {3}.", MinimumCount, LogicFunctions.IIf(Me.Action = RowValidatorAction.Abort, "müssen", "sollten"), myFields(0).FormatValue(Me.TriggerValue), String.Join(", ", myFields.[Select](Function(f) f.FriendlyName)))
      ' No single field is at fault, so focus goes to the first listed field.
      args.FocusField = myFields(0)
    ElseIf numberOfFieldsWithValue > MaximumCount Then
      ' Zu viele Felder haben einen solchen Wert.
      args.ErrorMessage = String.Format("Höchstens {0:N0} der folgenden Felder {1} {2} enthalten: {3}.", MaximumCount, LogicFunctions.IIf(Me.Action = RowValidatorAction.Abort, "dürfen", "sollten"), myFields(0).FormatValue(Me.TriggerValue), String.Join(", ", myFields.[Select](Function(f) f.FriendlyName)))
      args.FocusField = myFields(0)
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
    Dim comparison As String
    If Convert.IsDBNull(TriggerValue) Then
      comparison = "IS NULL"
    Else
      ' Formatted with the first field's formatting and used for every column.
      comparison = "= " & myFields(0).FormatValueForSqlServer(TriggerValue)
    End If
    ' Fields A and B with value 1 give "CASE WHEN A = 1 THEN 1 ELSE 0 END + CASE WHEN B = 1 THEN 1
    ' ELSE 0 END". A NULL column counts 0 unless the value is DBNull.
    Dim expression As String = String.Join(" + ", myFields.Select(Function(f) String.Format("CASE WHEN {0} {1} THEN 1 ELSE 0 END", f.Name, comparison)))
    If MinimumCount = MaximumCount Then
      conditionBuilder.AddExpression(expression & " = " & MinimumCount.ToString())
    ElseIf MinimumCount = 0 Then
      conditionBuilder.AddExpression(expression & " <= " & MaximumCount.ToString())
    Else
      ' Otherwise the sum expression appears twice, once per bound. Example: minimum 1 and maximum
      ' 2 give "(sum >= 1 AND sum <= 2)".
      conditionBuilder.AddExpression("(" & expression & " >= " & MinimumCount.ToString() & " AND " & expression & " <= " & MaximumCount.ToString() & ")")
    End If
  End Sub


#End Region

#End Region

#Region "Felder"

  ''' <summary>
  '''   Die zu überprüfenden Felder.
  ''' </summary>
  Private myFields As Field()

#End Region

End Class

End Namespace
