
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

  ''' <summary>
  '''   Empty fields count as zero; a sum above MaxValue is reported on the first field.
  ''' </summary>
  Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
    If args Is Nothing Then Throw New ArgumentNullException("args")
    Dim sum As Decimal
    For Each eachField As T In myFields
      If Not Convert.IsDBNull(args.Row(eachField.Name)) Then sum += CDec(args.Row(eachField.Name))
    Next
    If sum > Me.MaxValue Then
      Dim names As String = String.Join("', '", Array.ConvertAll(myFields, Function(eachField As T) eachField.FriendlyName))
      args.ErrorMessage = String.Format("Die Summe der Felder '{0}' darf {1} nicht überschreiten.", names, Me.MaxValue)
      args.FocusField = myFields(0)
    End If
  End Sub

#Region "Felder"

  ''' <summary>
  '''   Die Felder, deren Summe berechnet wird.
  ''' </summary>
  Private myFields As T()

#End Region

End Class

End Namespace
