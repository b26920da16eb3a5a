' Removes a stored procedure, view or function from the database and from the model.
' GenerateStatement maps the procedure's usage to a DROP keyword and the matching sysobjects type
' code, and stores the statement for later retrieval. The first public constructor also removes
' the object from the model. The second only builds the statement from a name and a usage. The
' protected one lets subclasses keep the model object.
Imports Microsoft.VisualBasic
Imports SqlScriptCreator = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator

Namespace UpdateActions
  Public Class RemoveProcedure
    Inherits UpdateActionBase


#Region "SQL Statement"

    Private Sub GenerateStatement(ByVal proc As Procedure)
      Dim keywordStoredProcedure As String
      Dim keywordStoredProcedureDbType As String
      ' For example, a SelectView becomes DROP VIEW guarded by type 'V', and a
      ' ServerInlineTableFunction becomes DROP FUNCTION guarded by type 'IF'.
      Select Case proc.Usage
        Case ProcedureUsage.ActionOnly, ProcedureUsage.Report, ProcedureUsage.ActionReturningData
          keywordStoredProcedure = "PROCEDURE"
          keywordStoredProcedureDbType = "P"

        Case ProcedureUsage.SelectView
          keywordStoredProcedure = "VIEW"
          keywordStoredProcedureDbType = "V"

        Case ProcedureUsage.ServerFunction
          keywordStoredProcedure = "FUNCTION"
          keywordStoredProcedureDbType = "FN"

        Case ProcedureUsage.ServerInlineTableFunction
          keywordStoredProcedure = "FUNCTION"
          keywordStoredProcedureDbType = "IF"

        Case Else
          Throw New InvalidOperationException("This procedure usage cannot be handled.")

      End Select

      ' Single quotes in the name are doubled so it forms a valid SQL string literal. The IF
      ' EXISTS guard makes the drop do nothing when the object is absent.
      myStatement = String.Format("IF EXISTS(SELECT * from sysobjects WHERE name = '{0}' AND type = '{1}') DROP {2} {3}", Replace(proc.Name, "'", "''"), keywordStoredProcedureDbType, keywordStoredProcedure, SqlScriptCreator.GetStoredProcedureName(proc))
    End Sub

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Return myStatement
    End Function

    Private myStatement As String

#End Region

#Region "Create"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal proc As Procedure)
      MyBase.New(proc.Parent.Parent)

      GenerateStatement(proc)
      Application.Database.Procedures.Remove(proc)
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal application As ApplicationDescription, ByVal name As String, ByVal usage As ProcedureUsage)
      MyBase.New(application)

      If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")

      ' This temporary Procedure only supplies the name and usage for the statement; nothing is
      ' removed from the model.
      GenerateStatement(New Procedure(name, usage))
    End Sub

    Protected Sub New(ByVal proc As Procedure, ByVal sqlOnly As Boolean)
      MyBase.New(proc.Parent.Parent)

      GenerateStatement(proc)
      If Not sqlOnly Then
        Application.Database.Procedures.Remove(proc)
      End If
    End Sub

#End Region

  End Class

End Namespace
