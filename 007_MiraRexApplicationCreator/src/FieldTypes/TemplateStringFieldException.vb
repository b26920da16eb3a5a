' Exception type for template string field errors. It offers the usual message and inner-exception
' constructors, plus the protected serialization constructor used to rebuild an instance after it
' is serialized.
Imports System.Runtime.Serialization


Namespace FieldTypes
<Serializable()> _
Public Class TemplateStringFieldException
	Inherits Exception


#Region "Constructors"
	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New( _
					  ByVal message As String)

		MyBase.New(message)
	End Sub

	Public Sub New( _
					  ByVal message As String, _
					  ByVal inner As Exception)

		MyBase.New(message, inner)
	End Sub

	Protected Sub New( _
					  ByVal info As SerializationInfo, _
					  ByVal context As StreamingContext)

		MyBase.New(info, context)
	End Sub
#End Region
End Class
End Namespace
