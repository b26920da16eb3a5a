' Adds a table to the application's database model when constructed. When asked for SQL, it
' returns the creation script that SqlScriptCreator builds for that table. A null table throws
' ArgumentNullException before the database's Tables collection is changed.
Imports MiraRex.ApplicationCreator.SqlServer
Namespace UpdateActions
  Public Class AddTable

    Inherits UpdateActionBase

#Region "Fields"

    Private myTable As Table

#End Region 'Fields

#Region "Constructors"

    Public Sub New( _
        ByVal application As ApplicationDescription, _
        ByVal table As ApplicationCreator.Table)

      MyBase.New(application)

      If table Is Nothing Then Throw New ArgumentNullException("table")

      myTable = table
      application.Database.Tables.Add(myTable)

    End Sub

#End Region 'Constructors

#Region "Methods"

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

      Dim creator As New SqlScriptCreator()

      Return creator.GetTableScript(myTable)

    End Function

#End Region 'Methods

  End Class
End Namespace
