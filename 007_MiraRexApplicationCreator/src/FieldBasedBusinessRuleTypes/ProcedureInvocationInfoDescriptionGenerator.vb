' Fills a string field with a readable summary of a serialized procedure invocation stored in
' another field of the same row. Action deserializes the info and looks the procedure up by name
' in the Procedures of the info field's Parent.Parent. It then joins the procedure's friendly name
' with each formatted parameter value, and clears the description when the info is null.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Text
Namespace FieldBasedBusinessRuleTypes
Partial Public Class ProcedureInvocationInfoDescriptionGenerator
    Inherits FieldBasedBusinessRuleBase

    Private _InfoField As ProcedureInvocationInfoField
    Public ReadOnly Property InfoField() As ProcedureInvocationInfoField
        Get
            Return _InfoField
        End Get
    End Property

    Private _DescriptionField As StringField
    Public ReadOnly Property DescriptionField() As StringField
        Get
            Return _DescriptionField
        End Get
    End Property

    Public Sub New(ByVal infoField As ProcedureInvocationInfoField, ByVal descriptionField As StringField)
        MyBase.New(infoField, descriptionField)
        _InfoField = infoField
        _DescriptionField = descriptionField
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        If Convert.IsDBNull(Me(args.Row, InfoField)) Then
            Me(args.Row, DescriptionField) = DBNull.Value
        Else
            Dim result As New StringBuilder
            Dim info As ProcedureInvocationInfo = InfoField.Deserialize(Me(args.Row, InfoField))
            Dim theProcedure As Procedure = InfoField.Parent.Parent.Procedures.Item(info.ProcedureName)
            ' An unknown procedure is shown as "? " plus the stored name, with each of its
            ' parameters shown as "?", giving for example "? Calc - ? - ?". A known procedure
            ' gives text such as "FriendlyName - value1 - value2".
            If theProcedure Is Nothing Then
                result.Append("? ")
                result.Append(info.ProcedureName)
            Else
                result.Append(theProcedure.FriendlyName)
            End If
            For Each paramValue As IdentifierNameValuePair In info.ParameterValues
                result.Append(" - ")
                If theProcedure Is Nothing Then
                    result.Append("?"c)
                Else
                    ' A parameter name not found on the procedure is shown as "?", while the other
                    ' parameters are still formatted by their template within args.Transaction.
                    Dim param As ProcedureParameter = theProcedure.Parameters.Item(paramValue.IdentifierName)
                    If param Is Nothing Then
                        result.Append("?"c)
                    Else
                        result.Append(param.Template.FormatValue(args.Transaction, paramValue.Value))
                    End If
                End If
            Next
            ' The text is trimmed before it is cut to MaxLength, so the cut may end in the middle
            ' of a value, with no marker.
            Dim description As String = result.ToString.Trim
            If description.Length > DescriptionField.MaxLength Then description = description.Substring(0, DescriptionField.MaxLength)
            Me(args.Row, DescriptionField) = description
        End If
    End Sub
End Class
End Namespace
