' Stores an ad hoc query definition in a non-nullable XML column named QueryDefinition. It
' converts between the serialized string kept in the database and the rich QueryDefinition object.
' Nothing and the empty string map to each other in both directions, so a missing definition is
' stored as an empty string and read back as Nothing.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Namespace FieldTypes
  ''' <summary>
  ''' A field that can store an ad hoc analysis query definition.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class AdHocAnalysisQueryDefinitionField
    Inherits XmlField
    Implements IDataGateRichTyped(Of String, AdHocAnalysis.QueryDefinition)
    Public Const DefaultFriendlyName As String = "Abfragedefinition"

    Public Sub New()
      MyBase.New("QueryDefinition", False)
      FriendlyName = DefaultFriendlyName
    End Sub

    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
      Get
        ' Only the non-nullable rich type is expected here, and in debug builds the assertion
        ' flags any request for the nullable form.
        Debug.Assert(Not nullable)
        Return "MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition"
      End Get
    End Property

#Region "Conversion"
    Public Function ConvertToPoor(ByVal value As AdHocAnalysis.QueryDefinition) As String Implements IDataGateRichTyped(Of String, AdHocAnalysis.QueryDefinition).ConvertToPoor
      If value Is Nothing Then
        Return String.Empty
      Else
        Return value.Serialize
      End If
    End Function

    Public Function ConvertToRich(ByVal value As String) As AdHocAnalysis.QueryDefinition Implements IDataGateRichTyped(Of String, AdHocAnalysis.QueryDefinition).ConvertToRich
      If String.IsNullOrEmpty(value) Then
        Return Nothing
      Else
        Return AdHocAnalysis.QueryDefinition.FromSerialized(value, True)
      End If
    End Function
#End Region

  End Class
End Namespace
