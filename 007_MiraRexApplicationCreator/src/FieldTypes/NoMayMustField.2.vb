' Defines a three-entry enumeration: Nein (0), Kann (1) and Muss (2). Nein is the default.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.CodeDom
Imports MiraRex.CodeDom
Imports MiraRex.Utilities.Collections

Namespace FieldTypes
  Public Class NoMayMustField
  Inherits EnumerationField

#Region " Construction "

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
      ' SetDefault records index 0, since Nein is added first.
      Me.AddItem("Nein").SetDefault()
      Me.AddItem("Kann")
      Me.AddItem("Muss")
    End Sub

#End Region

  End Class
End Namespace
