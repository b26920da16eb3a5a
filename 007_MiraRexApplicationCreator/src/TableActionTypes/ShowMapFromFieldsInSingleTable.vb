' Builds the address text for a map from a fixed list of fields in the invoking row of the table.
' The two constructors accept either field names or Field objects, and both reduce them to the
' same name list. GetCommaSeparatedAddressText prefers a latitude and longitude pair. When the
' pair is not found, it joins the non-empty formatted values with commas. CanOffer offers the
' action only when the base allows it and that text is not empty.
Namespace TableActionTypes

Public Class ShowMapFromFieldsInSingleTable
    Inherits ShowMapBase

    ''' <summary>
    ''' The caller's order of names sets the order of the parts in the joined address.
    ''' </summary>
    Private myFieldNames() As String


    Public Sub New(ByVal ParamArray fieldNames() As String)

        MyBase.New("ShowMapFromFieldsInSingleTable", False)

        ' An empty list is rejected with ArgumentNullException, the same as Nothing.
        If fieldNames Is Nothing OrElse fieldNames.Length = 0 Then
            Throw New ArgumentNullException("fieldNames")
        End If
        For Each fieldName As String In fieldNames
            If Not Identifier.IsValid(fieldName) Then
                Throw New ArgumentException("fieldNames must only contain valid field names.", "fieldNames")
            End If
        Next fieldName
        myFieldNames = fieldNames
    End Sub

    Public Sub New(ByVal ParamArray fields() As Field)

        MyBase.New("ShowMapFromFieldsInSingleTable", False)

        If fields Is Nothing OrElse fields.Length = 0 Then
            Throw New ArgumentNullException("fields")
        End If

        Dim names As New List(Of String)
        For Each field As Field In fields
            If field Is Nothing Then
                Throw New ArgumentException("fields must not contains nulls.")
            End If
            ' Each field must have a parent, and it must be the same parent as the first field.
            ' Because the first field is compared with itself, a single field without a parent
            ' still fails.
            If field.Parent Is Nothing OrElse field.Parent IsNot fields(0).Parent Then
                Throw New ArgumentException("fields must contain fields of the same table.")
            End If
            names.Add(field.Name)
        Next field

        myFieldNames = names.ToArray()
    End Sub


    Protected Overrides Function GetCommaSeparatedAddressText(ByVal args As TableActionArgs) As String

        Dim sb As New Text.StringBuilder()

        ' Takes the first listed latitude field whose row value is not DBNull, looking it up by
        ' name in args.Table.Fields.
        Dim latitudeField As FieldTypes.GeographicalLatitudeField = _
         (From fieldName In myFieldNames Where Not Convert.IsDBNull(args.InvokingRow(fieldName)) Select args.Table.Fields(fieldName)).OfType(Of FieldTypes.GeographicalLatitudeField).FirstOrDefault()
        Dim longitudeField As FieldTypes.GeographicalLongitudeField = _
         (From fieldName In myFieldNames Where Not Convert.IsDBNull(args.InvokingRow(fieldName)) Select args.Table.Fields(fieldName)).OfType(Of FieldTypes.GeographicalLongitudeField).FirstOrDefault()

        ' Commas in the formatted numbers become dots, so the only comma left separates the two
        ' values. For example, "47,5" and "8,7" give "47.5,8.7".
        If latitudeField IsNot Nothing AndAlso longitudeField IsNot Nothing Then

            sb.Append(latitudeField.FormatValue(args.InvokingRow(latitudeField.Name)).Replace(",", "."c))
            sb.Append(",")
            sb.Append(longitudeField.FormatValue(args.InvokingRow(longitudeField.Name)).Replace(",", "."c))

        Else

            ' Fields that format to empty text are skipped. For example, "", "Main St 1" and
            ' "Zurich" give "Main St 1,Zurich".
            For Each fieldName As String In myFieldNames

                Dim fieldText As String = args.Table.Fields(fieldName).FormatValue(args.InvokingRow(fieldName))
                If Not fieldText.Length = 0 Then
                    If sb.Length > 0 Then
                        sb.Append(","c)
                    End If
                    sb.Append(fieldText)
                End If

            Next fieldName

        End If

        Return sb.ToString()
    End Function

    Public Overrides Function CanOffer(ByVal args As Global.MiraRex.ApplicationCreator.TableActionArgs) As Boolean
        If MyBase.CanOffer(args) Then
            ' The address is built here and built again when the action runs.
            Return GetCommaSeparatedAddressText(args).Length > 0
        Else
            Return False
        End If
    End Function

End Class

End Namespace
