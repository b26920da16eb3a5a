' Represents one named value slot of a condition, created from a Field whose name and friendly
' name it takes, and owned by a parent ConditionBase. Equality is by reference, so collection
' lookups match only the same instance. GetIdentifier walks condition, FieldInfo and table node
' parents to build a path string that locates this slot in the query tree.
Imports System.Xml.Serialization

Imports MiraRex.Utilities.Collections

Namespace AdHocAnalysis

Public Class InputField
    Inherits NamedObject
    Implements IParented(Of ConditionBase)
    Implements IEquatable(Of InputField)

    Public Sub New(ByVal field As Field)
        MyBase.New(field.Name)
        FriendlyName = field.FriendlyName
        _Field = field
    End Sub

    Public ReadOnly Property Field As Field

    Public Event ParentChanged As EventHandler Implements IParented(Of ConditionBase).ParentChanged
    Public Sub OnParentChanged(ByVal e As EventArgs) Implements IParented(Of ConditionBase).OnParentChanged
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent ParentChanged(Me, e)
    End Sub
    Private myParent As ConditionBase
    Public Property Parent() As ConditionBase Implements IParented(Of ConditionBase).Parent
        Get
            Return myParent
        End Get
        Set(ByVal value As ConditionBase)
            If Not value Is myParent Then
                myParent = value
                OnParentChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reference identity: two input fields built from the same Field are still different.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As InputField) As Boolean Implements IEquatable(Of InputField).Equals
        Return other Is Me
    End Function

    ''' <summary>
    ''' Requires the condition, its FieldInfo and the table node to be parented. Nodes are pushed
    ''' from the innermost outward, so popping gives the root first. A reference node adds its
    ''' reference name, and its reference's parent name when one exists. Example: root "Order" with
    ''' reference node for "Customer" via "Buyer" gives
    ''' "Order|Customer.Buyer|Field=Name|Condition=0|InputField=Value".
    ''' </summary>
    Public Function GetIdentifier() As String
        ' Construct table node path, innermost node first.
        Dim tableNodeStack As New Stack(Of String)()
        Dim currNode As TableNodeBase = Parent.Parent.Parent
        While Not currNode Is Nothing
            Dim refNode As ReferenceNodeBase = TryCast(currNode, ReferenceNodeBase)
            If refNode Is Nothing Then
                tableNodeStack.Push(currNode.Table.Name)
            ElseIf refNode.Reference.Parent Is Nothing Then
                tableNodeStack.Push(currNode.Table.Name & "." & refNode.Reference.Name)
            Else
                tableNodeStack.Push(currNode.Table.Name & "." & refNode.Reference.Parent.Name & "." & refNode.Reference.Name)
            End If
            currNode = currNode.Parent
        End While

        Dim sb As New System.Text.StringBuilder()
        While tableNodeStack.Count > 0
            If sb.Length > 0 Then sb.Append("|"c)
            sb.Append(tableNodeStack.Pop())
        End While

        sb.Append("|Field=")
        sb.Append(Parent.Parent.Field.Name)
        sb.Append("|Condition=")
        ' The condition's position within its FieldInfo's Conditions, so reordering conditions
        ' changes the identifier.
        sb.Append(Parent.Parent.Conditions.IndexOf(Parent).ToString())
        sb.Append("|InputField=")
        sb.Append(Name)
        Return sb.ToString()
    End Function
End Class

End Namespace
