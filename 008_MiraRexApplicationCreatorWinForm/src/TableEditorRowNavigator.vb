Imports System.ComponentModel
Imports MiraRex.WinForms.StandardForms

''' <summary>
''' The row navigator to use with <see cref="TableEditor" />, 
''' <see cref="AdvancedTableEditor" /> and <see cref="SubTableEditor" />.
''' Contains a <see cref="TableActionButton" />.
''' </summary>
Partial Public Class TableEditorRowNavigator
    Inherits MiraRex.WinForms.Controls.RowNavigator

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>TableEditorRowNavigator</c>.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Size = New Size(CInt(MyBase.Width * VisualStyleForm.FormScalingFactor),
                           CInt(MyBase.Height * VisualStyleForm.FormScalingFactor))
        VisualStyleForm.ScaleControlToScaleFactor(Me)
        ' ResizeButtons does nothing until this flag is set, so calls that reach it while
        ' sizing and scaling above are skipped. The explicit call below then lays out once,
        ' using the scaled sizes.
        Me.myIsInitialized = True

        Me.ResizeButtons()
    End Sub

#End Region

#Region "Fields"

    ''' <summary>
    ''' The standard with of the Action Button.
    ''' </summary>
    Private myActionButtonWidth As Integer

    ''' <summary>
    ''' The standard with of the ReturnToCallingForm Button.
    ''' </summary>
    Private myReturnToCallingFormButtonWidth As Integer

    ''' <summary>
    ''' A value that indicates whether the initialization
    ''' has completed.
    ''' </summary>
    Private myIsInitialized As Boolean

    ''' <summary>
    ''' A value that indicates whether <see cref="TableAction" />s are
    ''' enabled. If they are not enabled, the 
    ''' <see cref="Windows.Forms.Button" /> to invoke them will never
    ''' be sized bigger than a single column.
    ''' </summary>
    Private myTableActionsEnabled As Boolean

    ''' <summary>
    ''' The reference field return information for returning
    ''' the current record in the form to the form from which it was
    ''' opened.
    ''' </summary>
    Private myReferenceFieldReturnInfo As ReferenceFieldReturnInfo

#End Region

#Region "Properties"

    ''' <summary>
    '''   Gets or sets the <see cref="ReferenceFieldReturnInfo"/> for the contained 
    '''   <see cref="ReturnToCallingForm"/> button.
    ''' </summary>
    Public Property ReferenceFieldReturnInfo() As ReferenceFieldReturnInfo
        Get
            Return Me.myReferenceFieldReturnInfo
        End Get
        Set(ByVal value As ReferenceFieldReturnInfo)
            ' Reference comparison: assigning the same object again does nothing, and no
            ' layout pass runs.
            If Not value Is Me.myReferenceFieldReturnInfo Then
                Me.myReferenceFieldReturnInfo = value
                ' The button is visible only while return info is set. Clearing the info
                ' leaves the old tooltip in place.
                Me.cBtnReturnToCallingForm.Visible = (Not Me.myReferenceFieldReturnInfo Is Nothing)
                If Not Me.myReferenceFieldReturnInfo Is Nothing Then
                    Me.cToolTip.SetToolTip(Me.cBtnReturnToCallingForm, String.Format(
                      "Übernimmt den aktuellen Datensatz ins Feld '{0}' im Formular '{1}'.",
                      Me.myReferenceFieldReturnInfo.ReferenceBox.Field.FriendlyName,
                      Me.myReferenceFieldReturnInfo.ReferenceBox.ParentForm.Text))
                End If
                ' The button's visibility may have changed, so all buttons are laid out again.
                Me.ResizeButtons()
            End If
        End Set
    End Property

#End Region

#Region "Resize"

    ''' <summary>
    ''' Grows <see cref="cBtnReturnToCallingForm" /> if necessary.
    ''' </summary>
    Protected Sub CheckGrowReturnToCallingForm()
        If Not Me.ReferenceFieldReturnInfo Is Nothing AndAlso
           Me.ButtonShouldGrow(Me.cBtnReturnToCallingForm, Me.myReturnToCallingFormButtonWidth) Then
            ' Restores the full text once the standard width fits again.
            Me.SetButtonText(Me.cBtnReturnToCallingForm, "Zurück", Me.myReturnToCallingFormButtonWidth)
        End If
    End Sub

    ''' <summary>
    ''' Grows <see cref="CTableAction" /> if necessary.
    ''' </summary>
    Protected Sub CheckGrowAction()
        ' While table actions are disabled, the button never grows past the minimum set by
        ' CheckSmallSize.
        If Not Me.CTableAction Is Nothing AndAlso Me.myTableActionsEnabled AndAlso
           Me.ButtonShouldGrow(Me.CTableAction, Me.myActionButtonWidth) Then
            Me.SetButtonText(Me.CTableAction, "Extras", Me.myActionButtonWidth)
        End If
    End Sub

    ''' <summary>
    ''' Shrinks <see cref="CTableAction" /> if necessary.
    ''' </summary>
    Protected Sub CheckShrinkAction()
        If Not Me.CTableAction Is Nothing AndAlso Me.myTableActionsEnabled AndAlso
           Me.ButtonMustShrink(Me.CTableAction, Me.myActionButtonWidth) Then
            ' Replaces the text with a single symbol character in the given font when the text
            ' no longer fits.
            Me.SetButtonSymbol(Me.CTableAction, Chr(242), "Wingdings")
        End If
    End Sub

    ''' <summary>
    ''' ShrinksS <see cref="cBtnReturnToCallingForm" /> if necessary.
    ''' </summary>
    Protected Sub CheckShrinkReturnToCallingForm()
        If Not Me.ReferenceFieldReturnInfo Is Nothing AndAlso
           Me.ButtonMustShrink(Me.cBtnReturnToCallingForm, Me.myReturnToCallingFormButtonWidth) Then
            Me.SetButtonSymbol(Me.cBtnReturnToCallingForm, Chr(191), "Symbol")
        End If
    End Sub

    ''' <summary>
    ''' Grows <paramref name="button"/> until it is at least as big as
    ''' the height of the row navigator.
    ''' </summary>
    ''' <param name="button">The button to size.</param>
    Protected Sub CheckSmallSize(button As Windows.Forms.Control)
        ' Keeps each button at least as wide as the navigator is high. With a height of 24, a
        ' button 20 wide becomes 24.
        If button.Width < Me.Height Then
            button.Width = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Resizes the buttons.
    ''' </summary>
    Protected Overrides Sub ResizeButtons()
        If Me.myIsInitialized Then
            MyBase.InitResizeButtons()

            ' Captured only once, at the first layout after initialization, so the standard
            ' width is the already scaled width.
            If Me.myActionButtonWidth = 0 AndAlso Not Me.CTableAction Is Nothing Then
                Me.myActionButtonWidth = CTableAction.Width
            End If

            ' Stays 0 until a layout pass runs while return info is set. The width is then
            ' taken from the button as it is at that moment.
            If Me.myReturnToCallingFormButtonWidth = 0 AndAlso Not Me.ReferenceFieldReturnInfo Is Nothing Then
                Me.myReturnToCallingFormButtonWidth = Me.cBtnReturnToCallingForm.Width
            End If

            ' Minimum widths are applied first. Then the buttons grow in one order and shrink
            ' in the reverse order, so Delete is the first shrink checked and New the last.
            Me.CheckSmallSize(Me.cBtnNew)
            Me.CheckSmallSize(Me.cBtnReturnToCallingForm)
            Me.CheckSmallSize(Me.CTableAction)
            Me.CheckSmallSize(Me.cBtnSearch)
            Me.CheckSmallSize(Me.cBtnDelete)

            MyBase.CheckGrowNew()
            MyBase.CheckGrowSearch()
            Me.CheckGrowReturnToCallingForm()
            Me.CheckGrowAction()
            MyBase.CheckGrowDelete()

            MyBase.CheckShrinkDelete()
            Me.CheckShrinkAction()
            Me.CheckShrinkReturnToCallingForm()
            MyBase.CheckShrinkSearch()
            MyBase.CheckShrinkNew()
        End If
    End Sub

#End Region

#Region "EnableTableActions"

    ''' <summary>
    ''' Enable <see cref="TableAction" />s in this <c>TableEditorRowNavigator</c>.
    ''' This is done by calling <see cref="TableActionButton.SetInfo" />.
    ''' </summary>
    ''' <param name="table">The table associated with this <c>TableEditorRowNavigator</c>.</param>
    ''' <param name="masterForm">The master form connected with <paramref name="form" />, so that
    ''' <see cref="IMasterFormConnected.MasterForm" /> is the same or derived from it.</param>
    ''' <param name="masterEditor">The <see cref="MasterFormEditor" /> connected with this navigator.</param>
    ''' <param name="form">The form class associated with this row navigator.</param>
    ''' <param name="editor">The <see cref="IPositionedTableEditor" /> to which this row navigator belongs.</param>
    Public Sub EnableTableActions(table As Table, masterForm As MasterForm, masterEditor As MasterFormEditor,
                                  form As DataFormBase, editor As IPositionedTableEditor)
        ' The button is shown only if at least one action suits this form. Otherwise it stays
        ' hidden and actions stay disabled. A later call never hides it again.
        If table.TableActions.Where(Function(action) action.IsSuitableForForm(form)).Count() > 0 Then
            Me.CTableAction.SetInfo(table, masterForm, masterEditor, form, editor)
            Me.CTableAction.Visible = True
            Me.myTableActionsEnabled = True
            ' Enabling changes the grow and shrink checks for the action button, so the layout
            ' runs again.
            Me.ResizeButtons()
        End If
    End Sub

#End Region

#Region "ReturnToCallingFormEvent"

    ''' <summary>
    ''' Raised when <see cref="cBtnReturnToCallingForm" /> is clicked.
    ''' </summary>
    Public Event ReturnToCallingForm As EventHandler

    ''' <summary>
    ''' Raises the <see cref="ReturnToCallingForm" /> event.
    ''' </summary>
    Protected Sub OnReturnToCallingForm()
        RaiseEvent ReturnToCallingForm(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Eventhandler"

    ''' <summary>
    ''' Raises the <see cref="ReturnToCallingForm" /> event if <see cref="ReferenceFieldReturnInfo" /> is set.
    ''' </summary>
    Private Sub cBtnReturnToCallingForm_Click(sender As Object, e As EventArgs) _
      Handles cBtnReturnToCallingForm.Click
        ' Clicks while no return info is set raise no event.
        If Not Me.ReferenceFieldReturnInfo Is Nothing Then
            Me.OnReturnToCallingForm()
        End If
    End Sub

#End Region

End Class
