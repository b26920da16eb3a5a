' Shows the application's general options and user options in one field-entry panel and writes
' edited values back. The public constructor loads both option collections before CreateControls
' runs. CreateControls decides for each collection whether the current user may write it, adds
' every field with that flag, copies the stored values into the panel and sizes the form. The two
' writeable flags computed there later decide which collections SaveOptions updates and saves, and
' OK closes the dialog only after validation succeeds. Shortcut finding starts once the controls
' exist and is aborted when the form closes.
Imports System.Diagnostics.CodeAnalysis
Imports System.Text

'''<summary>
'''  User dialog that displays and supplies access to application options
'''</summary>
Public Class OptionDialog

    ''' <summary>
    ''' Being private, this constructor cannot be called from outside; it neither loads options nor
    ''' builds fields.
    ''' </summary>
    Private Sub New()

        MyBase.New()

        'Diese Anweisung ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Private myApplicationCompleter As ApplicationCompleter

    ''' <summary>
    ''' Set through the ByRef parameter of CreateControls and read by SaveOptions to decide which
    ''' collections are written back.
    ''' </summary>
    Private myGeneralOptionsWriteable As Boolean
    Private myUserOptionsWriteable As Boolean

    Private Sub CreateControls(ByVal options As OptionCollection, ByRef editable As Boolean)

        ' A collection without writing roles is editable by everyone; otherwise the current user
        ' needs at least one of the listed roles.
        If options.WritingRoles.Count = 0 Then
            editable = True
        Else
            editable = False
            Dim myRole As Role
            For Each myRole In options.WritingRoles
                If ApplicationCompleter.RoleMembershipChecker.CurrentUserIsInRole(myRole) Then
                    editable = True
                    Exit For
                End If
            Next
        End If

        Dim myField As Field
        For Each myField In options
            ' General and user fields share one panel, in that order, each carrying its own
            ' collection's editable flag.
            cFieldEntry.EntryFields.Add(myField, editable)
        Next myField
    End Sub

    Private Function PreferredHeight() As Integer
        ' Height is the taller of the button stack (OK top to Cancel bottom) and the field panel,
        ' plus the panel's top margin on both sides and the non-client border; for example,
        ' buttons 60, fields 300, margin 8 and border 30 give 300 + 16 + 30 = 346.
        Return Math.Max(Me.cButtonCancel.Top + Me.cButtonCancel.Height - Me.cButtonOk.Top, _
        cFieldEntry.PreferredHeight()) _
            + 2 * Me.cMainPanel.Top + Me.Height - ClientSize.Height
    End Function

    Private Function PreferredWidth() As Integer
        ' Width covers the field panel, five panel-left margins, the OK button and the non-client
        ' border.
        Return cFieldEntry.PreferredWidth() + 5 * Me.cMainPanel.Left _
                + Me.cButtonOk.Width + Me.Width - ClientSize.Width
    End Function

    Private Sub CreateControls()
        SuspendLayout()

        CreateControls(ApplicationCompleter.ApplicationDescription.GeneralOptions, _
            myGeneralOptionsWriteable)
        CreateControls(ApplicationCompleter.ApplicationDescription.UserOptions, _
            myUserOptionsWriteable)

        cFieldEntry.CreateEntryControls(ControlUsage.UnboundDialog, False, False, False, False)

        SetFieldValues(ApplicationCompleter.ApplicationDescription.GeneralOptions)
        SetFieldValues(ApplicationCompleter.ApplicationDescription.UserOptions)

        ' OK is hidden only when neither collection is both non-empty and writeable; three
        ' writeable general fields with no user fields keep it visible.
        If (ApplicationCompleter.ApplicationDescription.GeneralOptions.Count = 0 _
            Or Not myGeneralOptionsWriteable) _
            And (ApplicationCompleter.ApplicationDescription.UserOptions.Count = 0 _
             Or Not myUserOptionsWriteable) Then
            cButtonOk.Visible = False
            ' Cancel takes OK's place and is relabelled as a close button, since there is nothing
            ' to save.
            cButtonCancel.Location = cButtonOk.Location
            cButtonCancel.Text = "Schließen"
        End If

        Height = PreferredHeight()
        Width = PreferredWidth()
        cFieldEntry.Width = cMainPanel.Width
        cFieldEntry.Height = cMainPanel.Height

        ResumeLayout()

        ' Started only after ResumeLayout, once all entry controls exist.
        cFieldEntry.ShortcutGenerator.StartFindingShortcuts()
    End Sub

    Private Sub SetFieldValues(ByVal options As OptionCollection)
        Dim myField As Field
        For Each myField In options
            ' Values are matched by field name, so each field needs an option of the same name in
            ' its collection.
            cFieldEntry.FieldValue(myField) = options.Value(myField.Name).Value
        Next
    End Sub

    Private Function SaveOptions() As Boolean
        Dim errors As New System.Text.StringBuilder
        Dim myApplicationDescription As ApplicationDescription
        myApplicationDescription = ApplicationCompleter.ApplicationDescription
        ' Invalid input returns False, so the OK handler leaves the dialog open; collections the
        ' user may not write are neither changed nor saved.
        If cFieldEntry.CheckValues(True) Then
            ClearBindings()
            If myGeneralOptionsWriteable Then
                SaveFieldValues(myApplicationCompleter.ApplicationDescription.GeneralOptions)
                myApplicationDescription.GeneralOptions.Save()
            End If
            If myUserOptionsWriteable Then
                SaveFieldValues(myApplicationCompleter.ApplicationDescription.UserOptions)
                myApplicationDescription.UserOptions.Save()
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub SaveFieldValues(ByVal options As OptionCollection)
        Dim myField As Field
        For Each myField In options
            options.Value(myField.Name).Value = Me.cFieldEntry.FieldValue(myField)
        Next
    End Sub

    Private Sub cButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cButtonOk.Click
        If SaveOptions() Then Close()
    End Sub

    Private Sub OptionDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        cFieldEntry.ShortcutGenerator.AbortFindingShortcuts()
    End Sub

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter)
        MyBase.New()
        If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")
        myApplicationCompleter = applicationCompleter
        InitializeComponent()
        ScaleFormToScaleFactor()

        With applicationCompleter.ApplicationDescription
            ' Loading must come before CreateControls, which copies the loaded values into the
            ' fields.
            .GeneralOptions.Load()
            .UserOptions.Load()
        End With

        CreateControls()
    End Sub

    Protected ReadOnly Property ApplicationCompleter() As ApplicationCompleter
        Get
            Return myApplicationCompleter
        End Get
    End Property
End Class
