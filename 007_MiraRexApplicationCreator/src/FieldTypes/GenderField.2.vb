' Defines an enumeration field for gender with exactly two entries: Male at index 0 and Female at
' index 1, with German friendly names. No default entry is set. Every constructor sets the
' friendly name to "Geschlecht". The constructors without a name also use it as the field name.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.CodeDom
Imports MiraRex.CodeDom

Namespace FieldTypes
  Public Class GenderField
  Inherits EnumerationField
  Public Const DefaultMaleEntryName As String = "Male"
  Public Const DefaultMaleEntryFriendlyName As String = "männlich"
  Public Const DefaultFemaleEntryName As String = "Female"
  Public Const DefaultFemaleEntryFriendlyName As String = "weiblich"

#Region " Construction "

    ''' <summary>
    ''' Called last in each constructor, after the base constructor has created an empty entry list.
    ''' The call order fixes Male as value 0 and Female as value 1.
    ''' </summary>
    Private Sub NewInternal()
      Me.AddItem(DefaultMaleEntryName, _
                 DefaultMaleEntryFriendlyName)
      Me.AddItem(DefaultFemaleEntryName, _
                 DefaultFemaleEntryFriendlyName)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)
      Me.FriendlyName = "Geschlecht"
      Me.NewInternal()
    End Sub

    Public Sub New(ByVal isNullable As Boolean)
      MyBase.New("Geschlecht", isNullable)
      Me.FriendlyName = "Geschlecht"
      Me.NewInternal()
    End Sub

    Public Sub New()
      MyBase.New("Geschlecht", False)
      Me.FriendlyName = "Geschlecht"
      Me.NewInternal()
    End Sub

#End Region

  End Class
End Namespace
