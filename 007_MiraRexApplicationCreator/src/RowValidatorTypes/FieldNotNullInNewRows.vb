
Namespace RowValidatorTypes


''' <summary>
''' Prüft, dass ein Feld bei neuen Datensätzen ausgefüllt ist.
''' </summary>
Public Class FieldNotNullInNewRows
  Inherits RowValidatorBase

  ''' <summary>
  '''   Legt eine neue Instanz an.
  ''' </summary>
  ''' <param name="action">Die Aktion bei Regelverletzung.</param>
  ''' <param name="field">Das zu prüfende Feld.</param>
  ''' <exception cref="ArgumentNullException">
  '''   <paramref name="field" /> ist Null.
  ''' </exception>
  Public Sub New(action As RowValidatorAction, field As Field)
    MyBase.New(action)
    If field Is Nothing Then Throw New ArgumentNullException("field")
    ' The field must already be attached to a table.
    If field.Parent Is Nothing Then
      Throw New ArgumentException("field must belong to a table.")
    End If
    Me._Field = field
  End Sub


  ''' <summary>
  '''   Das zu prüfende Feld.
  ''' </summary>
  Public ReadOnly Property Field As Field


  ''' <summary>
  '''   Überprüft eine einzelne Datenzeile.
  ''' </summary>
  ''' <param name="args">
  '''   Wird unverändert an <see cref="RowValidatorBase.CheckRowArgs" /> übergeben.
  ''' </param>
  Public Overrides Sub CheckRow(args As CheckRowArgs)
    If args Is Nothing Then Throw New ArgumentNullException("args")
    ' Only Added rows are checked, so a modified row may still hold NULL in this field.
    If args.Row.RowState = Data.DataRowState.Added Then
      ' The message always says "muss", whatever the Action.
      If Convert.IsDBNull(args.Row(Me.Field.Name)) Then
        ' Das Feld hat einen Verdächtigen Wert
        args.ErrorMessage = "Das Feld '" & Me.Field.FriendlyName & "' muss bei neuen Datensätzen ausgefüllt werden."
        args.FocusField = Me.Field
      End If
    End If
  End Sub

End Class

End Namespace
