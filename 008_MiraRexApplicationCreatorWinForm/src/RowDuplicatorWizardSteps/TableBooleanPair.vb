' Wraps either a table or a reference field as a checkable, labelled item that is tied to its tree
' node, for the duplicator's table tree. The table constructor checks the item and labels it with
' the table's friendly name. The reference constructor records the referencing table and leaves
' Checked at its inherited value.
Option Strict On
Option Explicit On

Imports MiraRex.Utilities.Trees
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.WinForms.RowDuplicatorWizardSteps

Namespace RowDuplicatorWizardSteps
''' <summary>
''' a Booleanpair which can act as a table if you add ".Table" or as 
''' a reference field if you add ".Reference"
''' </summary>
Public Class TableBooleanPair
    Inherits TextBooleanPair

    Public Sub New(ByVal table As Table, ByVal node As Node(Of TextBooleanPair))
        If table Is Nothing Then Throw New ArgumentNullException("table")
        If node Is Nothing Then Throw New ArgumentNullException("node")
        myTable = table
        Text = table.FriendlyName
        Checked = True
        myNode = node
    End Sub
    Public Sub New(ByVal reference As ReferenceField, ByVal node As Node(Of TextBooleanPair))
        If reference Is Nothing Then Throw New ArgumentNullException("reference")
        If node Is Nothing Then Throw New ArgumentNullException("node")
        myTable = reference.Parent
        ' Example: a reference named like its master table, inside table "Order", gives "Order". A
        ' reference named "Billing" gives "Order (Billing)".
        If reference.FriendlyName = reference.MasterTable.FriendlyName Then
            Text = reference.Parent.FriendlyName
        Else
            Text = String.Format("{0} ({1})", reference.Parent.FriendlyName, reference.FriendlyName)
        End If
        myReference = reference
        myNode = node
    End Sub

    Dim myTable As Table
    Public ReadOnly Property Table() As Table
        Get
            Return myTable
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing for items built from a table, which tells the two kinds apart.
    ''' </summary>
    Dim myReference As ReferenceField
    Public ReadOnly Property Reference() As ReferenceField
        Get
            Return myReference
        End Get
    End Property

    Dim myNode As Node(Of TextBooleanPair)
    Public ReadOnly Property Node() As Node(Of TextBooleanPair)
        Get
            Return myNode
        End Get
    End Property
End Class
End Namespace
