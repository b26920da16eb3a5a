' Holds options for writing SQL Server criteria text: an optional table alias and whether values
' are written as literals. The parameterless constructor gives an empty alias with literals off.
' The other constructor rejects a null alias or one ending in a dot, because DottedTableAlias
' appends the dot itself.
Imports MiraRex.ApplicationCreator.SqlServer.SqlServerExtensionMethods

Namespace SqlServer
  Public Class SqlServerCriteriaStatementStyle
    Public Sub New()
      myTableAlias = String.Empty
    End Sub

    Public Sub New(tableAlias As String, useLiteralValues As Boolean)
			If tableAlias Is Nothing Then Throw New ArgumentNullException("tableAlias")
			If tableAlias.EndsWith(".") Then Throw New ArgumentException("tableAlias must not end with a dot.", "tableAlias")
			myTableAlias = tableAlias
      myUseLiteralValues = useLiteralValues
    End Sub

		Public ReadOnly Property TableAlias() As String
			Get
				Return myTableAlias
			End Get
		End Property
		Private myTableAlias As String

		''' <summary>
		''' Gives the prefix for column names, for example "t" becomes "t.", and an empty alias
		''' gives an empty string, so callers can always prepend it.
		''' </summary>
		Public ReadOnly Property DottedTableAlias() As String
			Get
				If TableAlias.Length = 0 Then
					Return String.Empty
				Else
					Return TableAlias & "."
				End If
			End Get
		End Property

    Public ReadOnly Property UseLiteralValues() As Boolean
      Get
				Return myUseLiteralValues
			End Get
    End Property
    Private myUseLiteralValues As Boolean

  End Class
End Namespace
