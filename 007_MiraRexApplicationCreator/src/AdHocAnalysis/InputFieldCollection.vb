' Holds a condition's input fields by name, with a helper that wraps a Field in a new InputField
' and a lookup by Field reference.
Imports System.Diagnostics.CodeAnalysis

Namespace AdHocAnalysis

Public Class InputFieldCollection
    Inherits NamedObjectCollection(Of ConditionBase, InputField)

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As ConditionBase)
        MyBase.New(checkChanges, parent)
    End Sub

    Public Overloads Function Add(ByVal template As Field) As InputField
        Return Add(New InputField(template))
    End Function

    ''' <summary>
    ''' Compares the Field by reference and returns the first match, or Nothing.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
    Default Public Overloads ReadOnly Property Item(ByVal field As Field) As InputField
        Get
            For Each inputField As InputField In Me
                If inputField.Field Is field Then Return inputField
            Next
            Return Nothing
        End Get
    End Property
End Class

End Namespace
