' Menu items that each carry one application model object (a master form, procedure, arbitrary
' restriction or find-view search template) and show its FriendlyName as their text. The object is
' kept in a read-only property, so a click handler can read it from the item that raised the
' event. The procedure, restriction and search-template items always append "...", while the
' master-form item appends it only when its table expects many rows.
Imports System
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator

Public Class MasterFormToolStripMenuItem
    Inherits ToolStripMenuItem
    Public Sub New(ByVal masterForm As MasterForm)
        MyBase.New()
        If masterForm Is Nothing Then Throw New ArgumentNullException("view")
        myMasterForm = masterForm

        ' The item name is "MasterForm" followed by the form's name, e.g. a form named Orders
        ' gives MasterFormOrders.
        MyBase.Name = "MasterForm" & masterForm.Name
        ' "..." marks master forms whose table is flagged for many rows; other master forms show
        ' the plain friendly name.
        If myMasterForm.Table.ManyRowsExpected Then
            MyBase.Text = myMasterForm.FriendlyName & "..."
        Else
            MyBase.Text = myMasterForm.FriendlyName
        End If

    End Sub
    Private myMasterForm As MasterForm
    Public ReadOnly Property MasterForm() As MasterForm
        Get
            Return myMasterForm
        End Get
    End Property
End Class
Public Class ProcedureToolStripMenuItem
    Inherits ToolStripMenuItem
    Public Sub New(ByVal procedure As Procedure)
        MyBase.New()
        If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
        myProcedure = procedure
        MyBase.Text = procedure.FriendlyName & "..."
    End Sub
    Private myProcedure As Procedure
    Public ReadOnly Property Procedure() As Procedure
        Get
            Return myProcedure
        End Get
    End Property
End Class
Public Class ArbitraryRestrictionToolStripMenuItem
    Inherits ToolStripMenuItem
    Public Sub New(ByVal restriction As ArbitraryRestriction)
        ' The ellipsis is always added to the text passed to the base constructor.
        MyBase.New(String.Concat(restriction.FriendlyName, "..."))
        myRestriction = restriction
    End Sub
    Private myRestriction As ArbitraryRestriction
    Public ReadOnly Property Restriction() As ArbitraryRestriction
        Get
            Return myRestriction
        End Get
    End Property
End Class
Public Class FindViewSearchTemplateToolStripMenuItem
    Inherits ToolStripMenuItem
    Public Sub New(ByVal searchTemplate As FindViewSearchTemplate)
        MyBase.New(String.Concat(searchTemplate.FriendlyName, "..."))
        mySearchTemplate = searchTemplate
    End Sub
    Private mySearchTemplate As FindViewSearchTemplate
    Public ReadOnly Property SearchTemplate() As FindViewSearchTemplate
        Get
            Return mySearchTemplate
        End Get
    End Property
End Class
