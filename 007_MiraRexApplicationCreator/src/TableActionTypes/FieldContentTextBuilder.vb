' Joins the formatted values of one or more fields from the invoking row into a single string,
' with delimiters between them. The multi-field constructor needs strictly fewer delimiters than
' fields, and so at least two fields; for example, three fields allow one or two delimiters.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text

Namespace TableActionTypes
	Public Class FieldContentTextBuilder
		Implements TextBuildingTableActionBase.ITextBuilder

		Private myFields As Field()
		Private myDelimiters As String()

		Public Sub New(ByVal field As Field)
			If field Is Nothing Then Throw New ArgumentNullException("field")
			myFields = New Field() {field}
			myDelimiters = New String() {}
		End Sub

		Public Sub New(ByVal fields As Field(), ByVal delimiters As String())
			If fields Is Nothing OrElse fields.Length = 0 Then Throw New ArgumentNullException("fields")
			If delimiters Is Nothing OrElse delimiters.Length = 0 Then Throw New ArgumentNullException("delimiters")
			If delimiters.Length >= fields.Length Then Throw New ArgumentException("delimiters must not contain less elements than fields.")
			For Each currentField As Field In fields
				If currentField Is Nothing Then Throw New ArgumentException("fields must not contain Nulls.", "fields")
			Next currentField
			For Each delimiter As String In delimiters
				If delimiter Is Nothing Then Throw New ArgumentException("delimiters must not contain Nulls.", "delimiters")
			Next delimiter

			myFields = fields
			myDelimiters = delimiters
		End Sub

		Public ReadOnly Property Fields() As System.Collections.Generic.IEnumerable(Of Field)
			Get
				Return myFields
			End Get
		End Property

		Public ReadOnly Property Delimiters() As System.Collections.Generic.IEnumerable(Of String)
			Get
				Return myDelimiters
			End Get
		End Property

		''' <summary>
		''' Delimiter i goes between field i and field i+1, and the last delimiter is reused once
		''' the list runs out: fields A, B, C with delimiters {", "} give "A, B, C". If any field's
		''' column is missing from the row's table, the result is Nothing, which makes CanOffer
		''' refuse the action. The row is read directly, so args must carry an invoking row.
		''' </summary>
		Public Function BuildText(ByVal args As TableActionArgs) As String Implements TextBuildingTableActionBase.ITextBuilder.BuildText
			Dim result As New StringBuilder

			Dim delimiterIndex As Integer = -1
			For fieldIndex As Integer = 0 To myFields.Length - 1
				Dim currentField As Field = myFields(fieldIndex)
				If args.InvokingRow.Table.Columns.Contains(currentField.Name) Then
					If fieldIndex > 0 AndAlso delimiterIndex >= 0 Then result.Append(myDelimiters(delimiterIndex))
					result.Append(currentField.FormatValue(args.InvokingRow(currentField.Name)))

					If delimiterIndex < myDelimiters.Length - 1 Then delimiterIndex += 1
				Else ' One of the fileds' value is not present =>
					Return Nothing ' return a null reference.
				End If
			Next fieldIndex

			Return result.ToString
		End Function
	End Class
End Namespace
