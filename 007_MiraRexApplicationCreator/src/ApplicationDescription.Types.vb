#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports SF.Snippets.StringsSnip
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports SF.Snippets.Collections.CollectionViewSnip
Imports SF.Snippets.DebugSnip
Imports MiraRex.Configuration.ApplicationSettingsSnip
Imports SF.Snippets.ExceptionSnip
Imports MiraRex.ApplicationCreator.ApplicationLayers
Imports MiraRex.ApplicationCreator.CodeComments
Imports MiraRex.ApplicationCreator.CodeGeneration
Imports MiraRex.ApplicationCreator.DebugManagement
Imports MiraRex.ApplicationCreator.DiagramGeneration
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Interfaces
Imports MiraRex.ApplicationCreator.Visitors.ApplicationDescriptionVisitors
Imports MiraRex.Utilities.Xml.XmlSerializationHelpersSnip
Imports MiraRex.Utilities.Xml.XmlSnip
Imports s = MiraRex.ApplicationCreator.ApplicationLayers.Schema

#End Region

#Region " Exception Classes "

Partial Public Class ApplicationDescription
	Implements ICheckable

	''' <summary>
	'''   Used to describe a method to be used to retrieve a documentation name from a field.
	''' </summary>
	Private Delegate Function DocumentationNameGetter(ByVal [Field] As Field) As String

	''' <summary>
	''' MdiChild has the value 0, so it is the default for an unset value of this type.
	''' </summary>
	Public Enum ReportExecutionMethod As Int32
		''' <summary>
		'''   The report is shown in an MDI child.
		''' </summary>
		MdiChild

		''' <summary>
		'''   The target (approved) report path is opened in the standard web browser.
		''' </summary>
		WebBrowser
	End Enum

	''' <summary>
	''' Anonymous has the value 0, so it is the default for an unset value of this type.
	''' </summary>
	Public Enum SmtpServerAuthentificationType As Int32
		Anonymous
		WindowsIntegrated
	End Enum
End Class

<Serializable()> _
Public Class ApplicationDescriptionNotYetReadyException
	Inherits Exception

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, ByVal inner As Exception)
		MyBase.New(message, inner)
	End Sub
	''' <summary>
	''' Deserialization calls this constructor, which is needed alongside the Serializable
	''' attribute for the exception to cross serialization boundaries.
	''' </summary>
	Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub
End Class

#End Region

#Region " ArbitraryRestrictionExpression Class "

Partial Public Class ArbitraryRestrictionExpression
	Private myRestriction As ArbitraryRestriction
	Private myExpression As IRowRestrictionExpression
	Private myFindViewField As ViewField
	Private myShortestPath As MiraRex.ApplicationCreator.FieldTypes.ReferenceField()


	Public Sub New(ByVal restriction As ArbitraryRestriction, ByVal expression As IRowRestrictionExpression, ByVal shortestPath() As MiraRex.ApplicationCreator.FieldTypes.ReferenceField)
		If restriction Is Nothing Then Throw New ArgumentNullException("restriction")
		If expression Is Nothing Then Throw New ArgumentNullException("expression")
		' Only Nothing is rejected here; an empty array is accepted.
		If shortestPath Is Nothing Then Throw New ArgumentNullException("shortestPath")

		Me.myRestriction = restriction
		Me.myExpression = expression
		' The array is kept as passed, not copied; only GetShortestPath hands out copies.
		Me.myShortestPath = shortestPath
	End Sub


	Public ReadOnly Property Restriction() As ArbitraryRestriction
		Get
			Return Me.myRestriction
		End Get
	End Property

	''' <summary>
	'''		The expression of the condition defined in <see cref="Restriction" />
	'''		to be calculated.
	''' </summary>
	Public ReadOnly Property Expression() As IRowRestrictionExpression
		Get
			Return Me.myExpression
		End Get
	End Property
	''' <summary>
	'''		Gets a copy of the reference fields which form the shortest join path
	'''		between the destination table and the find view table which is set
	'''		for this restriction expression.
	''' </summary>
	Public Function GetShortestPath() As MiraRex.ApplicationCreator.FieldTypes.ReferenceField()
		' Array.Clone makes a shallow copy, so callers can reorder or replace entries without
		' changing this path, but the ReferenceField objects themselves are shared.
		Return CType(Me.myShortestPath.Clone(), MiraRex.ApplicationCreator.FieldTypes.ReferenceField())
	End Function


	Public Property FindViewField() As ViewField
		Get
			Return Me.myFindViewField
		End Get
		Set(ByVal value As ViewField)
			' Nothing cannot be assigned, but the field stays Nothing until the first
			' assignment, so the getter can still return Nothing.
			If value Is Nothing Then Throw New ArgumentNullException("FindViewField")

			Me.myFindViewField = value
		End Set
	End Property
End Class

#End Region
