' Renames a procedure. The base class generates a DROP for the old name while keeping the model
' object, and the procedure is then renamed in the model.
Imports Microsoft.VisualBasic
Imports SqlScriptCreator = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator

Namespace UpdateActions
  Public Class RenameProcedure
    Inherits RemoveProcedure

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal proc As Procedure, ByVal newName As String)
      MyBase.New(proc, True)

      If String.IsNullOrEmpty(newName) Then Throw New ArgumentNullException("newName")
      If newName = proc.Name Then Throw New ArgumentException("The new name must be different from the old one.")

      proc.Name = newName
    End Sub

  End Class

End Namespace
