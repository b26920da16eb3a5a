
Namespace RowValidatorTypes


''' <summary>
''' Prüft, dass nur eines der angegebenen Felder einen bestimmten Wert hat.
''' </summary>
''' <remarks>
''' Alle angegebenen Felder müssen denselben Datentyp verwenden.
''' Alle angegebenen Felder müssen zudem demselben Elterntabelle angehören.
''' </remarks>
Public Class OnlyOneFieldHasAGivenValue
  Inherits RowValidatorBase


#Region "Eigenschaften"

  ''' <summary>
  '''   Der Wert, auf den geprüft wird.
  ''' </summary>
  Public ReadOnly Property Value() As Object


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
  ''' <param name="value">
  '''   Der Wert, auf den geprüft wird.
  ''' </param>
  ''' <param name="fields">
  '''   Die zu prüfenden Felder.
  ''' </param>
  Public Sub New(action As RowValidatorAction, value As Object, ParamArray fields As Field())
    MyBase.New(action)
    ' Only Nothing is rejected here, so the comparisons in CheckRow never compare against Nothing.
    If value Is Nothing Then Throw New ArgumentNullException("value")
    If fields Is Nothing OrElse fields.Length = 0 Then
      Throw New ArgumentNullException("fields")
    End If
    Me.Value = value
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

    ' Starts False. The first matching field only sets it, and a second match produces the
    ' message, so zero or one matching field passes.
    Dim valueFound As Boolean

    For Each field As Field In myFields
      If Field.AreValuesEqual(args.Row(field.Name), Me.Value) Then
        If valueFound Then
          ' Verdächtiges Feld gefunden.
          Dim errorMessage As New System.Text.StringBuilder
          ' The message lists every configured field, not just the two that matched.
          For Each f As Field In Me.myFields
            If errorMessage.Length = 0 Then
              errorMessage.Append("Nur eines der Felder '")
            Else
              errorMessage.Append("', '")
            End If
            errorMessage.Append(f.FriendlyName)
          Next f
          ' The verb depends on Action: "darf" for Abort, "sollte" for Warn.
          Select Case Me.Action
            Case RowValidatorAction.Abort
              errorMessage.Append("' darf '")
            Case RowValidatorAction.Warn
              errorMessage.Append("' sollte '")
          End Select
          ' The value is formatted with the first field's formatting, which relies on all fields
          ' sharing one data type.
          errorMessage.Append(myFields(0).FormatValue(Me.Value))
          errorMessage.Append("' enthalten.")
          args.ErrorMessage = errorMessage.ToString()
          ' Focus goes to the second matching field. Exit For stops at the first violation, so
          ' later fields are not examined.
          args.FocusField = field
          Exit For
        Else
          ' Erster verdächtiger Wert gefunden. Suche nach mehr.
          valueFound = True
        End If
      End If
    Next field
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
    ' Only Abort rules contribute a SQL condition. Warn rules are evaluated in CheckRow only.
    If Me.Action = RowValidatorAction.Abort Then
      ' Formatted once with the first field's formatting and reused for every column.
      Dim formattedValue As String = myFields(0).FormatValueForSqlServer(Me.Value)
      ' One term per pair of fields, joined with AND. For fields A and B and value 1 this yields
      ' "A <> 1 OR B <> 1", and a third field C gives "(A <> 1 OR B <> 1) AND (A <> 1 OR C <> 1)
      ' AND (B <> 1 OR C <> 1)". A single field yields "A <> 1".
      Dim pairs As New ConditionBuilder()
      For i As Integer = 0 To myFields.Length - 2
        For j As Integer = i + 1 To myFields.Length - 1
          pairs.AddExpression(String.Format("{0} <> {2} OR {1} <> {2}", myFields(i).Name, myFields(j).Name, formattedValue))
        Next j
      Next i
      If myFields.Length = 1 Then pairs.AddExpression(myFields(0).Name & " <> " & formattedValue)
      conditionBuilder.AddExpression(pairs.ToString())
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
