
Namespace RowValidatorTypes


''' <summary>
''' Prüft, dass die Summe angegebener Felder einen bestimmten Wert
''' nicht überschreitet.
''' </summary>
Public Class SumOfFieldsMustNotExceedConstant(Of T As NumericField)
  Inherits RowValidatorBase


#Region "Eigenschaften"

  ''' <summary>
  '''   Der Maximalbetrag, den die Summe der angegebenen Felder annehmen darf.
  ''' </summary>
  Public ReadOnly Property MaxValue As Decimal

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
  ''' <param name="maxValue">
  '''   Der Maximalbetrag, den die Summe der angegebenen Felder annehmen darf.
  ''' </param>
  ''' <param name="fields">
  '''   Die Felder, deren Summe geprüft wird.
  ''' </param>
  Public Sub New(action As RowValidatorAction, maxValue As Decimal, ParamArray fields As T())
    MyBase.New(action)
    ' An empty array is rejected like Nothing, with ArgumentNullException, so at least one field
    ' is always present.
    If fields Is Nothing OrElse fields.Length = 0 Then
      Throw New ArgumentNullException("fields")
    End If
    ' maxValue is stored without a range check, so zero or negative limits are accepted.
    Me.MaxValue = maxValue
    Me.myFields = fields
  End Sub

#End Region

#End Region

#Region "Felder"

  ''' <summary>
  '''   Die Felder, deren Summe berechnet wird.
  ''' </summary>
  Private myFields As T()

#End Region

End Class

End Namespace
