' Builds a table whose one built-in field is a caption string, indexed and used to describe rows.
' Each constructor overload fills in defaults and delegates to complete. The defaults are field
' name DefaultCaptionFieldName, minimum length 1 and maximum DefaultMaxCaptionLength.
Imports MiraRex.ApplicationCreator.FieldTypes


Namespace TableTypes
Public Class CaptionTable
	Inherits Table

	Public Sub New(ByVal name As String, ByVal captionFieldName As String, ByVal friendlyName As String, ByVal minCaptionLength As Integer, ByVal maxCaptionLength As Integer)
		MyBase.New(name)

		complete(captionFieldName, friendlyName, minCaptionLength, maxCaptionLength)
	End Sub

	Public Sub New(ByVal name As String, ByVal captionFieldName As String, ByVal minCaptionLength As Integer, ByVal maxCaptionLength As Integer)
		MyBase.New(name)

		complete(captionFieldName, Nothing, minCaptionLength, maxCaptionLength)
	End Sub

	Public Sub New( _
					  ByVal name As String, _
					  ByVal captionFieldName As String, _
					  ByVal maxCaptionLength As Integer)

		MyBase.New(name)

		complete(captionFieldName, Nothing, 1, maxCaptionLength)
	End Sub

	Public Sub New( _
					  ByVal name As String, _
					  ByVal captionFieldName As String)

		MyBase.New(name)

		complete(captionFieldName, Nothing, 1, DefaultMaxCaptionLength)
	End Sub

	''' <summary>
	''' Example: New("Colors", 80) gives a caption field named DefaultCaptionFieldName with lengths
	''' 1 to 80.
	''' </summary>
	Public Sub New( _
					  ByVal name As String, _
					  ByVal maxCaptionLength As Integer)

		MyBase.New(name)

		complete(DefaultCaptionFieldName, Nothing, 1, maxCaptionLength)
	End Sub

	Public Sub New(ByVal name As String)
		MyBase.New(name)

		complete(DefaultCaptionFieldName, Nothing, 1, DefaultMaxCaptionLength)
	End Sub


	Private Sub complete( _
					  ByVal captionFieldName As String, _
					  ByVal friendlyName As String, _
					  ByVal minCaptionLength As Integer, _
					  ByVal maxCaptionLength As Integer)

		myCaptionField = New FieldTypes.StringField(captionFieldName, False, minCaptionLength, maxCaptionLength)
		With Fields.Add(myCaptionField)
			' A Nothing friendly name leaves the field's own friendly name unchanged.
			If Not friendlyName Is Nothing Then .FriendlyName = friendlyName
			' The index created on the caption is marked row-describing, so rows are presented by
			' their caption.
			.CreateIndex(True, True).SetRowDescribing()
		End With
	End Sub


	Public Const DefaultCaptionFieldName As String = "Bezeichnung"
	Public Const DefaultMinCaptionLength As Integer = 1
	Public Const DefaultMaxCaptionLength As Integer = 50

	Private myCaptionField As FieldTypes.StringField

	Public ReadOnly Property CaptionField() As FieldTypes.StringField
		Get
			Return myCaptionField
		End Get
	End Property
End Class
End Namespace
