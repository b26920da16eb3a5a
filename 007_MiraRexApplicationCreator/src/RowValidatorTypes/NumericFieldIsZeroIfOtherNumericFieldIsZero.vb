
Namespace RowValidatorTypes


''' <summary>
''' Prüft, dass der Wert eines numerischen Feldes abhängig davon, ob ein
''' anderes numerisches Feld 0 (Null) enthält, gleich oder ungleich 0 (Null)
''' ist.
''' </summary>
Public Class NumericFieldIsZeroIfOtherNumericFieldIsZero
  Inherits RowValidatorBase


#Region "Eigenschaften"


  ''' <summary>
  '''   Das Feld, dessen Wert die Überprüfung steuert.
  ''' </summary>
  Public ReadOnly Property TriggerField As NumericField


  ''' <summary>
  '''   Das überprüfte Feld.
  ''' </summary>
  Public ReadOnly Property CheckedField As NumericField


  ''' <summary>
  '''   Gibt an, ob der Wert 0 (Null) des Feldes <see cref="TriggerField"/> die
  '''   Überprüfung auslöst.
  ''' </summary>
  ''' <remarks>
  '''   Wenn hier falsch angegeben ist, wird die Überprüfung bei einem Wert
  '''   ungleich 0 (Null) des Feldes <see cref="TriggerField"/> ausgelöst.
  ''' </remarks>
  Public ReadOnly Property ZeroIsTriggering As Boolean


  ''' <summary>
  '''   Gibt an, welcher Wert des Feldes <see cref="CheckedField"/> ein Fehler
  '''   ist.
  ''' </summary>
  ''' <remarks>
  '''   Wenn hier falsch angegeben ist, ist jeder Wert ungleich 0 (Null) des
  '''   Feldes <see cref="CheckedField"/> ein Fehler.
  ''' </remarks>
  Public ReadOnly Property ZeroIsError As Boolean

#End Region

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
  ''' <param name="zeroIsTriggering">
  '''   Der Wert für <see cref="ZeroIsTriggering"/>.
  ''' </param>
  ''' <param name="checkedField">
  '''   Das überprüfte Feld.
  ''' </param>
  ''' <param name="zeroIsError">
  '''   Der Wert für <see cref="ZeroIsError"/>.
  ''' </param>
  Public Sub New(action As RowValidatorAction, triggerField As NumericField, zeroIsTriggering As Boolean, checkedField As NumericField, zeroIsError As Boolean)
    MyBase.New(action)
    If triggerField Is Nothing Then Throw New ArgumentNullException("triggerField")
    If checkedField Is Nothing Then Throw New ArgumentNullException("checkedField")
    ' Parent is compared by reference. Both values are read from the same row and named
    ' unqualified in the SQL condition.
    If triggerField.Parent IsNot checkedField.Parent Then
      Throw New ArgumentException("triggerField and checkedField must belong to the same table.")
    End If
    Me.TriggerField = triggerField
    Me.ZeroIsTriggering = zeroIsTriggering
    Me.CheckedField = checkedField
    Me.ZeroIsError = zeroIsError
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
    Dim triggerValue As Object = args.Row(TriggerField.Name)
    Dim checkedValue As Object = args.Row(CheckedField.Name)
    ' A NULL in either field never violates the rule. Otherwise the rule fails when the trigger's
    ' zero test equals ZeroIsTriggering and the checked field's zero test equals ZeroIsError.
    ' Example with ZeroIsTriggering True and ZeroIsError False: trigger 0 with checked 5 fails,
    ' trigger 0 with checked 0 passes, and trigger 3 always passes.
    If Not Convert.IsDBNull(triggerValue) AndAlso Not Convert.IsDBNull(checkedValue) AndAlso (CDbl(triggerValue) = 0) = ZeroIsTriggering AndAlso (CDbl(checkedValue) = 0) = ZeroIsError Then
      Dim errorMessage As New System.Text.StringBuilder
      errorMessage.Append("Wenn das Feld '")
      errorMessage.Append(TriggerField.FriendlyName)
      errorMessage.Append("' ")
      If Not ZeroIsTriggering Then errorMessage.Append("nicht ")
      errorMessage.Append("0 enthält, ")
      ' Every action other than Abort gets the softer "sollte".
      If Me.Action = RowValidatorAction.Abort Then
        errorMessage.Append("muss")
      Else
        errorMessage.Append("sollte")
      End If
      errorMessage.Append(" das Feld '")
      errorMessage.Append(CheckedField.FriendlyName)
      errorMessage.Append("' ")
      ' ZeroIsError True means the checked field must be nonzero, hence "ungleich".
      If ZeroIsError Then
        errorMessage.Append("ungleich")
      Else
        errorMessage.Append("gleich")
      End If
      errorMessage.Append(" 0 sein.")
      args.ErrorMessage = errorMessage.ToString()
      args.FocusField = CheckedField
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
    ' This is the negation of the CheckRow condition, with NULL passing as it does there. For
    ' ZeroIsTriggering True and ZeroIsError False it gives "(T IS NULL OR C IS NULL OR T <> 0 OR C
    ' = 0)".
    conditionBuilder.AddExpression(String.Format("({0} IS NULL OR {1} IS NULL OR {0} {2} 0 OR {1} {3} 0)", TriggerField.Name, CheckedField.Name, IIf(ZeroIsTriggering, "<>", "="), IIf(ZeroIsError, "<>", "=")))
  End Sub

#End Region

#End Region

End Class

End Namespace
