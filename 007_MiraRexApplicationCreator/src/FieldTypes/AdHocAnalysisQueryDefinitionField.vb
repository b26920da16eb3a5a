Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace FieldTypes

  ''' <summary>
  ''' Represents a complex ad hoc analysis query definition that is stored in the database
  ''' as an XML string.
  ''' </summary>
  Public Class AdHocAnalysisQueryDefinitionField
    Inherits XmlField
    Implements IDataGateRichTyped(Of String, QueryDefinition)

    ''' <summary>
    ''' Creates an <see cref="AdHocAnalysisQueryDefinitionField"/> instanc.
    ''' </summary>
    Public Sub New()
      MyBase.New("QueryDefinition", False)
      FriendlyName = DefaultFriendlyName
    End Sub

    ''' <summary>
    ''' Gets the name of the rich data type used by the data gate.
    ''' </summary>
    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        ' The data gate always exposes the QueryDefinition type, whether or not nullable is set.
        Return GetType(QueryDefinition).FullName
      End Get
    End Property

    ''' <summary>
    ''' Converts <paramref name="value"/> to a poor type.
    ''' </summary>
    ''' <param name="value">Query definition to be converted (can be nothing).</param>
    ''' <returns>Serialized query definition</returns>
    Public Function ConvertToPoor(ByVal value As QueryDefinition) As String Implements IDataGateRichTyped(Of String, QueryDefinition).ConvertToPoor
      If value Is Nothing Then
        ' Nothing is stored as an empty string, which ConvertToRich maps back to Nothing, so the
        ' round trip holds.
        Return String.Empty
      Else
        Return value.Serialize
      End If
    End Function

    ''' <summary>
    ''' Conwerts <paramref name="value"/> to the full fledged type.
    ''' </summary>
    ''' <param name="value">String to be converted.</param>
    ''' <returns>Query Definition containing the value or <c>Nothing</c> if no value was given.</returns>
    Public Function ConvertToRich(ByVal value As String) As QueryDefinition Implements IDataGateRichTyped(Of String, QueryDefinition).ConvertToRich
      ' Both Nothing and the empty string yield no query definition.
      If String.IsNullOrEmpty(value) Then
        Return Nothing
      Else
        Return QueryDefinition.FromSerialized(value)
      End If
    End Function

  End Class

End Namespace
