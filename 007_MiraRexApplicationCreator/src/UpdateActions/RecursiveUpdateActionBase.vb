' Base for actions made of sub-actions. Derived classes add to SubActions, and the combined SQL is
' each sub-action's SqlServerUpdateStatement in the order added, each followed by CRLF.
Imports System.Text

Namespace UpdateActions
  Public MustInherit Class RecursiveUpdateActionBase

    Inherits UpdateActionBase

#Region "Fields"

    Private mySubActions As UpdateActionBaseCollection

#End Region 'Fields

#Region "Constructors"

    Protected Sub New(ByVal application As MiraRex.ApplicationCreator.ApplicationDescription)

      MyBase.New(application)

      mySubActions = New UpdateActionBaseCollection()

    End Sub

#End Region 'Constructors

#Region "Methods"

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Dim parts As New StringBuilder

      Dim statement As String
      For Each item As UpdateActionBase In mySubActions
        statement = item.SqlServerUpdateStatement
        ' Sub-actions with no SQL are skipped so they add no blank lines; sub-actions returning
        ' "A", "" and "B" give "A", CRLF, "B", CRLF.
        If statement.Length > 0 Then
          parts.Append(statement)
          parts.Append(Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        End If
      Next

      Return parts.ToString()

    End Function

#End Region 'Methods

#Region "Properties"

    ''' <summary>
    ''' Only derived classes see this collection; it is created in the constructor and never
    ''' replaced.
    ''' </summary>
    Protected ReadOnly Property SubActions() As UpdateActionBaseCollection
      Get
        Return mySubActions
      End Get
    End Property

#End Region 'Properties

  End Class
End Namespace
