Option Explicit On
Option Strict On

Namespace Hints
''' <summary>
''' Applies to procedures that return rows: the exporter that writes the rows, and the file name
''' specifications offered when the exporter writes a file.
''' </summary>
Public Class ProcedureHint
	Inherits HintBase

	Private ReadOnly myExporter As IDataExporter
	Private ReadOnly myFileNameSpecifications As New FileNameSpecificationCollection(True)

	Public Sub New(ByVal exporter As IDataExporter)
		If exporter Is Nothing Then Throw New ArgumentNullException("exporter")
		myExporter = exporter
	End Sub

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is Procedure
	End Function

	''' <summary>The exporter belongs to the hint and is used for every run of the procedure.</summary>
	Public ReadOnly Property Exporter() As IDataExporter
		Get
			Return myExporter
		End Get
	End Property

	Public ReadOnly Property FileNameSpecifications() As FileNameSpecificationCollection
		Get
			Return myFileNameSpecifications
		End Get
	End Property

	Public Shared Shadows Function Find(ByVal hints As HintBaseCollection) As ProcedureHint
		Return CType(HintBase.Find(hints, GetType(ProcedureHint)), ProcedureHint)
	End Function

End Class
End Namespace
