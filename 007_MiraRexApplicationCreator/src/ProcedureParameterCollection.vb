' Holds the parameters of one Procedure, which is passed to the base collection as the parent. The
' Add overloads build a ProcedureParameter from either a Field template or a Table.
' AddReportParameterDescription appends a single input parameter of the report-description field
' type. Documentation is deliberately left to the owning classes.
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class ProcedureParameterCollection
    Inherits NamedObjectCollection(Of Procedure, ProcedureParameter)
    Implements IDocumentAsProperty

    Public Sub New(ByVal checkChanges As Boolean, ByVal procedure As Procedure)
        MyBase.New(checkChanges, procedure)
    End Sub

    ' normale Parameter
    Public Overloads Function Add(ByVal template As Field, ByVal direction As ParameterDirection) As ProcedureParameter
        Return MyBase.Add(New ProcedureParameter(template, direction))
    End Function

    ' sonstige
    Public Overloads Function Add(ByVal table As Table, ByVal isNullable As Boolean, ByVal direction As ParameterDirection) As ProcedureParameter
        Return MyBase.Add(New ProcedureParameter(table, isNullable, direction))
    End Function


    Public Sub AddReportParameterDescription()
        ' Searches for any parameter whose template already has this field type. Repeated calls
        ' therefore add at most one such parameter.
        If (From para In Me Where TypeOf para.Template Is ReportParameterDescriptionField).FirstOrDefault Is Nothing Then
            MyBase.Add(New ProcedureParameter(New ReportParameterDescriptionField(), ParameterDirection.Input))
        End If
    End Sub


    ''' <summary>
    ''' Left empty on purpose, so that documenting this collection as a property produces no output.
    ''' </summary>
    Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty

        ' documentation is done from Classes, not from their collections
        ' This is the place for collections which don't have any documentation themselves.
    End Sub

End Class
