' Builds a modal dialog from a Procedure definition and either runs that procedure or, in
' query-only mode, hands back the values the user entered. The constructor calls CreateControls,
' which walks the parameters, lets the first control factory that accepts each field build a
' control, and places label/control rows with AddLabel and AddControl using the running
' coordinates currentX/currentY and the extents maxX/maxY. The constructor then sizes the form
' from those extents. editableControlsByParameter is the shared map that validation, settings,
' clearing, output display and the OK handler all read. When the form becomes visible it applies
' template defaults and then RestoreSettings. The OK click validates, gathers one value per
' parameter and dispatches to query return, special action, report preview or a DataAccessor run
' or export, and FormClosed saves settings only after a confirmed OK.
#Const CODE_ANALYSIS = True

Imports MiraRex.Configuration
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.HintTypes
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports System.Text

Public Class ProcedureDialog

#Region "Declarations"
  ''' <summary>
  ''' Key for the export file name inside the settings collection, stored next to entries keyed by
  ''' parameter name; SettingsEntryCollection.Value returns the first entry whose name matches.
  ''' </summary>
  Private Const FileNameControlSettingName As String = "FileName_Setting"

  ''' <summary>
  ''' Set only by the public constructor; the parameterless constructor leaves it Nothing.
  ''' </summary>
  Private myProcedure As Procedure
#End Region

#Region "Layout constants"
  ''' <summary>
  ''' Base spacing in pixels: 8 scaled by the form scaling factor, so a factor of 1.25 gives
  ''' CInt(10.0) = 10. It is the gap between rows, the trailing margin in maxX/maxY and the offset
  ''' of editable controls from the label column.
  ''' </summary>
  Private myDistance As Integer = CInt(8.0! * MiraRex.WinForms.StandardForms.VisualStyleForm.FormScalingFactor)
#End Region

#Region "Variables for control placement"
  ' current and maximum coordinates
  Private currentX As Integer = 0
  ''' <summary>
  ''' currentY is the top of the next control and never decreases. currentX stays 0, so every
  ''' control starts at the left edge until the constructor shifts editable controls right of the
  ''' labels.
  ''' </summary>
  Private currentY As Integer = 0
  ''' <summary>
  ''' Right and bottom extents of the content, each including a trailing myDistance, consumed by
  ''' PreferredWidth and PreferredHeight after layout.
  ''' </summary>
  Private maxX, maxY As Integer

  ' prevent vertical space between label/field pairs
  Private addVerticalSpace As Boolean = False
#End Region




#Region "Collections to keep track of editable controls"
  ''' <summary>
  ''' ErrorProvider per focusable control that supplies one; ParametersValid looks each one up by
  ''' the control of every parameter it checks.
  ''' </summary>
  Private errorProvidersByEditableControl As New Dictionary(Of Windows.Forms.Control, ErrorProvider)
  ''' <summary>
  ''' Parameter-to-control map. The export file control is also registered here under a newly
  ''' created ProcedureParameter that is not in myProcedure.Parameters, so loops over the
  ''' procedure's parameters never reach it, while the loop over Values in the constructor does.
  ''' </summary>
  Private editableControlsByParameter As New Dictionary(Of ProcedureParameter, IDataControl)
  ''' <summary>
  ''' These get their final width in the constructor, once the label column width is known.
  ''' </summary>
  Private maximumWidthControls As New List(Of Windows.Forms.Control)

  ''' <summary>
  ''' Widest label text measured so far; after CreateControls all labels are set to this width and
  ''' editable controls start just right of it.
  ''' </summary>
  Private minWidthForLabels As Integer
  Private labels As New List(Of FullSelectLabel)

  ''' <summary>
  ''' Non-Nothing only when the chosen exporter writes files; its presence alone makes
  ''' IsRememberPossible return True.
  ''' </summary>
  Private fileNameControl As DataControls.DataFileNameBox
  Private exporter As IDataExporter
#End Region

#Region "Collections to keep track of special behavior"
  ' arbitrary restrictions whose masters are among the parameters
  Private arbitraryRestricitonsByParameter As New Dictionary(Of ProcedureParameter, ArbitraryRestriction)
#End Region

  ' is the dialog closing because the procedure has been executed successfully?
  Private saveSettingsOnClose As Boolean

#Region "Construction and destruction"
  ''' <summary>
  ''' Leaves myProcedure unset, so no controls are built; the public constructor taking a procedure
  ''' is the one that lays out the dialog.
  ''' </summary>
  Private Sub New()
    MyBase.New()

    InitializeComponent()
  End Sub
#End Region

#Region "Control creation"
  ''' <summary>
  ''' Places ctrl at (currentX, currentY) with the given size, advances currentY except for labels,
  ''' grows maxX/maxY, adds ctrl to the panel and, for focusable controls, registers an error
  ''' provider and the parameter mapping. Because labels do not advance currentY, the field added
  ''' after a label lands on the same row.
  ''' </summary>
  <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Private Sub AddControl( _
    ByVal ctrl As System.Windows.Forms.Control, _
    ByVal anchorRight As Boolean, _
    ByVal addShortcut As Boolean, _
    ByVal neededWidth As Integer, _
    ByVal neededHeight As Integer, ByVal isFocusable As Boolean, ByVal para As ProcedureParameter, ByVal errorProvidingControl As Windows.Forms.Control)
    With ctrl
      ' always add a vertical space between label/field pairs
      If addVerticalSpace Then
        ' A gap is added only when a previous call set the flag; AddLabel clears it, so the field
        ' following a label gets no gap and shares the label's top.
        Me.currentY += myDistance
      Else
        addVerticalSpace = True
      End If

      ' position control
      .Left = currentX
      .Top = currentY
      .Width = neededWidth
      .Height = neededHeight

      ' increment y coordinate for next position
      If (Not TypeOf ctrl Is FullSelectLabel) Then
        ' One extra pixel between rows: a control at Top 40 with Height 20 puts the next row at
        ' 61, plus myDistance if a gap applies.
        currentY += (.Height() + 1)
      End If

      ' update total size of control area
      Dim maxUsedX As Integer = .Left + neededWidth + myDistance
      If (maxUsedX > Me.maxX) Then
        Me.maxX = maxUsedX
      End If
      Dim maxUsedY As Integer = .Top + .Height + myDistance
      If (maxUsedY > Me.maxY) Then
        maxY = maxUsedY
      End If

    End With

    ' Add control to dialog
    With ctrl
      .Parent = Me
    End With

    If anchorRight Then
      ctrl.Anchor = (ctrl.Anchor Or AnchorStyles.Right)
    End If

    ' Adding to the panel's Controls collection makes the panel the parent, so positions are
    ' relative to cMainPanel.
    Me.cMainPanel.Controls.Add(ctrl)

    ' add shortcut
    If addShortcut Then
      ShortcutGenerator.Add(ctrl)
    End If

    ' Labels, the description and grouping headers pass False, so they get no error provider and
    ' no parameter mapping, even when AddGrouping passes a parameter.
    If isFocusable Then
      ' add Error Provider
      If Not (errorProvidingControl Is Nothing) Then
        Dim provider As New ErrorProvider(Me)
        provider.SetIconAlignment(errorProvidingControl, ErrorIconAlignment.MiddleLeft)
        ' Dictionary.Add throws on a duplicate key. Each control is added once, because
        ' CreateControls leaves the factory loop after the first control it gets.
        Me.errorProvidersByEditableControl.Add(ctrl, provider)
      End If

      ' add field to editable controls by parameter dictionary
      If (Not para Is Nothing) Then
        ' Focusable controls with a parameter must implement IDataControl, otherwise this cast
        ' throws.
        Me.editableControlsByParameter.Add(para, CType(ctrl, IDataControl))
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds a label to the dialog.
  ''' </summary>
  ''' <param name="o">The object whose FriendlyName is displayed as the label text.</param>
  ''' <param name="addShortcut">Whether the label should be included in keyboard shortcut assignment.</param>
  <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Private Function AddLabel(ByVal o As NamedObject, ByVal addShortcut As Boolean) As Label
    ' Doubles every ampersand so it shows literally instead of marking a mnemonic: "A&B" becomes
    ' "A&&B".
    Dim label As New FullSelectLabel
    VisualStyleForm.ScaleControlToScaleFactor(label)
    Dim text As String = o.FriendlyName.Replace("&", "&&")
    label.Text = text
    label.Name = o.FriendlyName & "Label"

    ' measure text control width
    Dim textWidth As Integer = ControlCreatorBase.TextControlWidth(text)
    If textWidth > minWidthForLabels Then
      minWidthForLabels = textWidth
    End If

    ' add the label to the central collection
    labels.Add(label)

    ' add to form
    AddControl(label, False, addShortcut, label.Width, label.Height, False, Nothing, Nothing)
    ' Clears the flag AddControl just set, so the control added next gets no gap and sits level
    ' with this label.
    addVerticalSpace = False

    Return label
  End Function

  <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Private Sub CreateDescription()
    ' The description sits at the top and spans the panel width, anchored right.
    Dim label As New Label
    VisualStyleForm.ScaleControlToScaleFactor(label)
    label.Name = "LabelComment"
    label.Text = myProcedure.Description
    label.AutoSize = True
    ' Estimates the wrapped height from the number of panel widths the text needs: preferred width
    ' 900 in a 400-wide panel gives 900 \ 400 + 1 = 3 lines, three times the single-line height.
    If (label.PreferredWidth() > Me.cMainPanel.Width()) Then
      Dim desiredHeight As Integer = label.Height * (label.PreferredWidth() \ Me.cMainPanel.Width() + 1)
      label.AutoSize = False
      label.Width = Me.cMainPanel.Width()
      label.Height = desiredHeight
    End If
    AddControl(label, True, False, label.Width, label.Height, False, Nothing, Nothing)
    ' Forces a gap between the description and the first parameter row.
    addVerticalSpace = True
  End Sub

  ''' <summary>
  '''   If the procedure returns result rows by definition, adds the controls
  '''   to be used to export these rows.
  ''' </summary>
  <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Private Sub CreateExportFields()
    '######################
    '## Select file path ##
    '######################
    Dim hint As ProcedureHint
    ' Without a ProcedureHint the rows are exported with a CsvExporter; otherwise the hint's
    ' exporter is used.
    hint = ProcedureHint.Find(myProcedure.Hints)
    If hint Is Nothing Then
      exporter = New CsvExporter
    Else
      exporter = hint.Exporter
    End If

    ' The file name row exists only for file-writing exporters; for others fileNameControl stays
    ' Nothing, which also hides the remember and clear options unless some input parameter is
    ' shown.
    If TypeOf exporter Is IFileDataExporter Then
      ' create dummy field for the file open dialog
      Dim dummy As FieldTypes.FileNameField
      If hint Is Nothing OrElse hint.FileNameSpecifications.Count = 0 Then
        ' Without hint specifications the save dialog offers a single "*.txt" filter; otherwise
        ' every specification from the hint is copied over.
        dummy = New FieldTypes.FileNameField("Dateiname", False, "*.txt", "Textdatei", True)
      Else
        dummy = New FieldTypes.FileNameField("Dateiname", False, False)
        For Each s As FileNameSpecification In hint.FileNameSpecifications
          dummy.FileNameSpecifications.Add(s)
        Next s
      End If
      ' Puts the file box in save mode.
      dummy.Hints.Add(New FileNameFieldModeHint(FileNameBox.FileMode.Save))

      ' create control using factory method
      Dim ctli As New ControlCreatorInfo(dummy, True, False)
      ctli.Usage = ControlUsage.UnboundDialog
      ' The factory result is cast directly, so the registered creators must yield a
      ' DataFileNameBox for this field.
      fileNameControl = CType(ApplicationCompleter.DefaultApplicationCompleter.ControlCreators.CreateControl(ctli), DataControls.DataFileNameBox)

      ' add controls
      AddLabel(dummy, True)
      maximumWidthControls.Add(fileNameControl)
      ' The box spans the panel minus both margins and serves as its own error-providing control.
      ' It is registered under a fresh parameter so it joins horizontal alignment, while
      ' validation and settings treat it separately through fileNameControl.
      AddControl(fileNameControl, True, False, cMainPanel.Width() - 2 * myDistance, fileNameControl.Height, True, New ProcedureParameter(New FieldTypes.StringField("Dateiname", False, 1, 255), ParameterDirection.Input), fileNameControl)
    End If
  End Sub

  <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Private Sub AddGrouping(ByVal para As ProcedureParameter)
    ' Adds a header label before the parameter's row when the parameter has a FieldGroupingHint;
    ' nothing is added otherwise.
    Dim grouping As FieldGroupingHint = para.Hints.FindFirst(Of FieldGroupingHint)()
    If Not grouping Is Nothing Then
      Dim label As New Label
      VisualStyleForm.ScaleControlToScaleFactor(label)
      label.Text = grouping.Text
      ' Only headers with text get a background colour, chosen by whether visual styles are in
      ' use; an empty header is just a spacer.
      If (grouping.Text.Length > 0) Then
        If (MiraRex.WinForms.StandardForms.EnvironmentChecker.UseVisualStyles) Then
          label.BackColor = SystemColors.ActiveBorder
        Else
          label.BackColor = SystemColors.ControlDark
        End If
      End If
      label.TextAlign = ContentAlignment.MiddleCenter
      ' The header spans the panel minus one margin and is 2 pixels shorter than the label's
      ' default height. Passing the parameter has no effect, since the control is not focusable.
      AddControl(label, True, False, Me.cMainPanel.Width - myDistance, label.Height - 2, False, para, Nothing)
    End If
  End Sub

  ''' <summary>
  ''' For each parameter this decides whether it gets a control, clones its template under the
  ''' parameter's name, and offers the clone to each registered factory in order until one sets
  ''' controlInfo.Control. Parameters that get no control are later filled from restrictions,
  ''' defaults or DBNull in the OK handler.
  ''' </summary>
  Private Sub CreateControls()
    ' description label
    If myProcedure.Description.Length > 0 Then
      CreateDescription()
    End If

    ' input/output fields
    Dim controlInfo As ControlCreatorInfo
    Dim ctrl As Windows.Forms.Control
    Dim neededWidth, neededHeight As Integer
    Dim workingField As Field
    Dim isInputParameter As Boolean
    For Each para As ProcedureParameter In myProcedure.Parameters
      isInputParameter = True

      ' special treatment for hidden and reference fields
      If para.Template.UserInterface = Field.UserInterfaceOption.Hidden Then
        isInputParameter = False
      ElseIf TypeOf para.Template Is MiraRex.ApplicationCreator.FieldTypes.ReferenceField Then
        Dim refField As MiraRex.ApplicationCreator.FieldTypes.ReferenceField = CType(para.Template, MiraRex.ApplicationCreator.FieldTypes.ReferenceField)
        ' The reference field's master table is looked up among the parent's arbitrary
        ' restrictions, and only the first match counts. The restriction is recorded in every
        ' case, so the OK handler takes this parameter's value from it; a control is still shown
        ' only for Output parameters.
        If refField.SuppressDisplayForArbitraryRestrictions Then
          For Each restriction As ArbitraryRestriction In Me.myProcedure.Parent.ArbitraryRestrictions
            If restriction.Table Is refField.MasterTable Then
              isInputParameter = (para.Direction = ParameterDirection.Output)
              arbitraryRestricitonsByParameter.Add(para, restriction)
              Exit For
            End If
          Next restriction
        End If
        ' Without SelectFromAllTables permission on the master table's edit view, the reference
        ' parameter is never shown, even as output. A restriction recorded above still supplies
        ' its value.
        If refField.MasterTable.EditView.GetCurrentUserPermissions().IsGranted(Operations.SelectFromAllTables) = False Then
          isInputParameter = False
        End If
      End If

      If isInputParameter Then
        ' clone field for modification
        workingField = CType(para.Template.Clone, Field)
        workingField.Name = para.Name
        workingField.FriendlyName = para.FriendlyName

        ' fill controls collection
        For Each fac As ControlCreatorBase In ApplicationCompleter.DefaultApplicationCompleter.ControlCreators
          ' The control is editable only for Input or InputOutput parameters whose field is marked
          ' Editable; Output parameters get read-only display controls.
          controlInfo = New ControlCreatorInfo(workingField, (para.Direction = ParameterDirection.Input Or para.Direction = ParameterDirection.InputOutput) And workingField.UserInterface() = Field.UserInterfaceOption.Editable, False)
          controlInfo.Usage = ControlUsage.UnboundDialog
          ' A factory that declines leaves controlInfo.Control Nothing, and the next factory is
          ' tried.
          fac.CreateControl(controlInfo)

          If (controlInfo.Control IsNot Nothing) Then
            ' The grouping header is placed above this parameter's label and control.
            AddGrouping(para)

            Dim toolTipText As String = para.Description
            ' The tooltip falls back to the template's full description; when both are empty, no
            ' tooltip is set on the control or the label.
            If (toolTipText.Length = 0) Then
              toolTipText = para.Template.GetFullDescription()
            End If
            If (toolTipText.Length > 0) Then
              CtlToolTip.SetToolTip(controlInfo.Control, toolTipText)
            End If
            If controlInfo.AddLabel Then
              Dim lbl As Label = AddLabel(para, True)
              If (toolTipText.Length > 0) Then
                CtlToolTip.SetToolTip(lbl, toolTipText)
              End If
            End If

            ctrl = controlInfo.Control

            ' Maximum-width controls get a provisional width here; the constructor resizes them to
            ' the space right of the label column.
            Select Case controlInfo.WidthStyle
              Case ControlCreatorInfo.SizeStyle.Control
                neededWidth = controlInfo.Control.Width
              Case ControlCreatorInfo.SizeStyle.Explicit
                neededWidth = controlInfo.ExplicitWidth
              Case ControlCreatorInfo.SizeStyle.Maximum
                neededWidth = cMainPanel.Width - 2 * myDistance
                maximumWidthControls.Add(controlInfo.Control)
            End Select

            Select Case controlInfo.HeightStyle
              Case ControlCreatorInfo.SizeStyle.Control
                neededHeight = controlInfo.Control.Height
              Case ControlCreatorInfo.SizeStyle.Explicit
                neededHeight = controlInfo.ExplicitHeight
              Case ControlCreatorInfo.SizeStyle.Maximum
                neededHeight = cMainPanel.Height - 2 * myDistance
                ' Maximum-height controls fill the panel height minus both margins and are
                ' anchored to the bottom so they grow with the form.
                controlInfo.Control.Anchor = controlInfo.Control.Anchor Or AnchorStyles.Bottom
            End Select

            ' add default value
            If TypeOf workingField Is DefaultableField Then
              Dim defaultableField As DefaultableField = CType(workingField, DefaultableField)
              ' The default is shown immediately. ProcedureDialog_VisibleChanged applies it again
              ' later, and RestoreSettings may then replace it.
              If defaultableField.HasDefault Then
                CType(controlInfo.Control, IDataControl).DatabaseValue = defaultableField.UntypedDefaultValue
              End If
            End If

            ' add control
            AddControl(controlInfo.Control, controlInfo.AnchorRight, controlInfo.AddShortcut, neededWidth, neededHeight, True, para, ctrl)

            ' Inner controls receive shortcuts only when the control is editable and the factory
            ' asks for them.
            If controlInfo.Editable And controlInfo.AddSubControlShortcuts Then
              Me.AddSubcontrolsToShortcutGenerator(controlInfo.Control)
            End If

            ' break out of the loop once the first matching factory is found
            Exit For
          End If
        Next
      End If
    Next

    ' export fields if applicable
    If myProcedure.ReturnsRows And Not myProcedure.Usage = ProcedureUsage.Report And myProcedure.SpecialAction Is Nothing Then
      CreateExportFields()
    End If
  End Sub

  ''' <summary>
  ''' Walks the whole subtree depth first, registering each descendant before its own children.
  ''' </summary>
  Private Sub AddSubcontrolsToShortcutGenerator(ByVal control As Windows.Forms.Control)
    For Each subcontrol As Windows.Forms.Control In control.Controls
      ShortcutGenerator.Add(subcontrol)
      AddSubcontrolsToShortcutGenerator(subcontrol)
    Next
  End Sub
#End Region

  ''' <summary>
  ''' True when the parent defines an invocation group procedure and this dialog's procedure is not
  ''' that procedure itself.
  ''' </summary>
  Private Function IsProcedureInvocationPossible() As Boolean
    Return Me.myProcedure.Parent.ExecuteProcedureInvocationGroupProcedure IsNot Nothing AndAlso Me.myProcedure IsNot Me.myProcedure.Parent.ExecuteProcedureInvocationGroupProcedure
  End Function

#Region "Control sizing/positioning"
  ''' <summary>
  ''' Calculates the preferred dialog height based on existing content.
  ''' </summary>
  Private Function PreferredHeight() As Integer
    ' calculate maxY
    Dim lowestButton As Windows.Forms.Control
    ' The lowest button depends on which buttons are shown. Making maxY reach at least its bottom
    ' keeps the button column inside the form even when there are few parameter rows.
    If Me.IsRememberPossible() Then
      If Me.IsProcedureInvocationPossible Then
        lowestButton = CLaunchWizard

      Else
        lowestButton = CRemember

      End If

    Else
      lowestButton = cButtonCancel

    End If
    Dim lowestButtonBottom As Integer = lowestButton.Top + lowestButton.Height
    If (maxY < lowestButtonBottom) Then
      maxY = lowestButtonBottom
    End If

    ' Adds twice the panel's top offset and the non-client height: maxY 300, panel Top 8, Height
    ' 400 and client height 370 give 300 + 16 + 30 = 346.
    Return maxY + 2 * cMainPanel.Top + MyBase.Height() - MyBase.ClientSize.Height
  End Function

  ''' <summary>
  ''' Calculates the preferred form width based on existing content.
  ''' </summary>
  Private Function PreferredWidth() As Integer
    ' Content extent, five panel-left margins, the OK button's width and the non-client width:
    ' maxX 400, Left 8, button 75 and border 16 give 400 + 40 + 75 + 16 = 531.
    Return Me.maxX + 5 * Me.cMainPanel.Left + cButtonOk.width + Me.Width() - Me.ClientSize.Width()
  End Function
#End Region

#Region "Validation of parameter values"
  ''' <summary>
  '''   Checks whether all parameters fulfill their template's requirements.
  ''' </summary>
  ''' <returns>
  '''   <B>true</B> if all parameters fulfill their requirements, <B>false</B> otherwise.
  ''' </returns>
  ''' <remarks>
  '''   If an invalid parameter is found, its control receives the focus.
  ''' </remarks>
  Private Function ParametersValid() As Boolean
    ' Validates each mapped parameter in procedure order with a renamed template clone, so
    ' messages carry the parameter's names. It sets or clears each error icon, focuses only the
    ' first failing control and shows its message. The file name is checked only when all
    ' parameters pass.
    Dim errorProvider As ErrorProvider
    Dim ctl As IDataControl
    Dim f As Field
    Dim message As String
    Dim firstBadFieldMessage As String = String.Empty
    Dim isValid As Boolean = True

    ' check all editable parameters
    For Each para As ProcedureParameter In Me.myProcedure.Parameters
      If editableControlsByParameter.ContainsKey(para) Then
        ctl = editableControlsByParameter(para)

        ' clone template to allow change of name and friendly name
        f = CType(para.Template.Clone(), Field)
        f.Name = para.Name
        f.FriendlyName = para.FriendlyName

        ' validate, display current error message
        message = f.GetValueErrorMessage(ctl.DatabaseValue())
        errorProvider = Me.errorProvidersByEditableControl(CType(ctl, Windows.Forms.Control))
        ' An empty message clears the icon, so fields fixed since the last attempt lose their
        ' marker.
        errorProvider.SetError(CType(ctl, Windows.Forms.Control), message.Replace("&", "&&"))

        ' evaluate message to find out which field to focus
        If message.Length > 0 And isValid Then
          firstBadFieldMessage = message
          CType(ctl, Windows.Forms.Control).Focus()
          isValid = False
        End If
      End If
    Next

    ' check file field if present
    If isValid AndAlso (Not fileNameControl Is Nothing) AndAlso fileNameControl.FileName.Length = 0 Then
      firstBadFieldMessage = "Bitte geben Sie einen Dateinamen an."
      Me.errorProvidersByEditableControl(fileNameControl).SetError(fileNameControl, firstBadFieldMessage.Replace("&", "&&"))
      fileNameControl.Focus()
      isValid = False
    End If

    ' empty editable parameter found
    If Not isValid Then
      MessageBox.Show(Me, firstBadFieldMessage, Me.Text(), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If

    Return isValid
  End Function
#End Region

#Region "Persistent settings"
  ''' <summary>
  '''   Checks whether the given procedure has arbitrary
  '''   restrictions that are specified by an editable parameter
  '''   or produced by a foreign key parameter.
  ''' </summary>
  ''' <returns>
  '''   The name under which the procedure's settings should
  '''   be stored
  ''' </returns>
  ''' <remarks>
  '''   Access to the configuration manager is currently not
  '''   sensitive to a potential change of the procedure's
  '''   name or friendly name.
  ''' </remarks>
  Private Function SettingsName() As String
    ' Builds the settings key from the procedure name, "_Settings" and, for each reference
    ' parameter, "_name=value" for every restriction with a value on its master table. Procedure
    ' "P" with restriction "Client" set to 5 gives "P_Settings_Client=5", so remembered values are
    ' kept apart per restriction value.
    Dim result As New System.Text.StringBuilder

    ' initialize with name
    result.Append(Me.myProcedure.Name())

    ' add arbitrary restriction information
    result.Append("_Settings")
    For Each para As ProcedureParameter In Me.myProcedure.Parameters
      If TypeOf para.Template Is FieldTypes.ReferenceField Then
        For Each restriction As ArbitraryRestriction In Me.myProcedure.Parent.ArbitraryRestrictions
          If restriction.Table Is CType(para.Template, FieldTypes.ReferenceField).MasterTable AndAlso restriction.HasValue Then
            result.Append("_"c)
            result.Append(restriction.Name)
            result.Append("="c)
            result.Append(restriction.Value.ToString())
          End If
        Next
      End If
    Next

    Return result.ToString()
  End Function

  ''' <summary>
  ''' Name/value pair persisted through ConfigurationManager; both setters reject an empty name or a
  ''' Nothing value with ArgumentNullException, but the parameterless constructor leaves both at
  ''' their initial values.
  ''' </summary>
  <Serializable()> _
  Private Class SettingsEntry
    Private myName As String = String.Empty
    Private myValue As Object

    Private Sub SetNameInternal(ByVal name As String)
      If String.IsNullOrEmpty(name) Then
        Throw New ArgumentNullException("name")
      End If
      myName = name
    End Sub

    Public Sub SetValueInternal(ByVal value As Object)
      If value Is Nothing Then
        Throw New ArgumentNullException("Value")
      End If
      myValue = value
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal value As Object)
      SetNameInternal(name)
      SetValueInternal(value)
    End Sub

    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Property Name() As String
      Get
        Return myName
      End Get
      Set(ByVal value As String)
        SetNameInternal(value)
      End Set
    End Property

    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Property Value() As Object
      Get
        Return myValue
      End Get
      Set(ByVal value As Object)
        SetValueInternal(value)
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Ordered list of entries with lookup by name. Add does not check for existing names, so
  ''' duplicates are possible, and Value always finds the earliest one.
  ''' </summary>
  <Serializable()> _
  Private Class SettingsEntryCollection
    Inherits CollectionBase

    Public Sub New()
    End Sub

    Public Function Add(ByVal item As SettingsEntry) As Integer
      If item Is Nothing Then
        Throw New ArgumentNullException("item")
      End If

      Return Me.List.Add(item)
    End Function

    Public Function Add(ByVal name As String, ByVal value As Object) As Integer
      Return Me.Add(New SettingsEntry(name, value))
    End Function

    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
      Get
        ' The entry is cast to SettingsEntry but returned as Object, and an index outside the list
        ' throws.
        Return CType(List(index), SettingsEntry)
      End Get
    End Property

    ''' <summary>
    ''' Linear search by exact name. The getter returns Nothing when no entry matches, and the
    ''' setter updates the first match or appends a new entry.
    ''' </summary>
    Public Property Value(ByVal key As String) As Object
      Get
        For Each se As SettingsEntry In Me
          If se.Name() = key Then
            Return se.Value()
          End If
        Next
        Return Nothing
      End Get
      Set(ByVal value As Object)
        For Each se As SettingsEntry In Me
          If se.Name = key Then
            se.Value = value
            Exit Property
          End If
        Next
        Me.Add(key, value)
      End Set
    End Property
  End Class
#End Region

#Region "Maintenance of persistent settings"
  ''' <summary>
  ''' Saves only when the dialog can remember values. With the box checked it stores every editable
  ''' control's value and the file name. Unchecked, Nothing is written under the same key, which
  ''' RestoreSettings reads as nothing to restore and shows as an unchecked box.
  ''' </summary>
  Private Sub SaveSettings()
    Dim dict As SettingsEntryCollection = Nothing

    ' does the procedure support remembering of values?
    If Me.IsRememberPossible() Then

      ' save the values only if desired
      If Me.CRemember.Checked Then
        dict = New SettingsEntryCollection
        For Each para As ProcedureParameter In Me.myProcedure.Parameters
          If Me.editableControlsByParameter.ContainsKey(para) Then
            Dim control As IDataControl = Me.editableControlsByParameter(para)
            ' Controls flagged NoEdit are not stored.
            If Not control.NoEdit Then
              dict.Add(para.Name, control.DatabaseValue)
            End If
          End If
        Next
        If Not Me.fileNameControl Is Nothing Then
          dict.Add(FileNameControlSettingName, Me.fileNameControl.DatabaseValue)
        End If
      End If
      ' The key includes the restriction values current at save time, so values saved under one
      ' restriction value are not loaded under another.
      ConfigurationManager.Item(Me.SettingsName, OptionScope.User) = dict

    End If
  End Sub

  ''' <summary>
  '''   Loads previously stored control values.
  ''' </summary>
  ''' <remarks>
  '''   This method honors default values set at
  '''   an earlier point in time.
  ''' </remarks>
  <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub RestoreSettings()
    ' Restores values only when the dialog can remember them. A positional preset value wins over
    ' a stored value, and DBNull or values the template rejects are not applied, so defaults set
    ' earlier stay. A failing value is logged and skipped, and any other failure, such as a stored
    ' object of another type, ends the restore and is logged.
    If Me.IsRememberPossible() Then
      Try
        ' load values
        Dim dict As SettingsEntryCollection = CType(ConfigurationManager.Item(SettingsName, OptionScope.User), SettingsEntryCollection)
        ' The checkbox mirrors whether anything was stored under the current key.
        Me.CRemember.Checked = (Not dict Is Nothing)
        Dim i As Integer
        For Each para As ProcedureParameter In Me.myProcedure.Parameters
          If Me.editableControlsByParameter.ContainsKey(para) Then
            Dim control As IDataControl = Me.editableControlsByParameter(para)
            If Not control.NoEdit Then
              ' extract value
              Dim value As Object = Nothing

              ' initialize with preset value if it exists
              If i < myPresetParameterValues.Length AndAlso myPresetParameterValues(i) IsNot Nothing Then
                value = myPresetParameterValues(i)
              ElseIf Not dict Is Nothing Then
                value = dict.Value(para.Name)
              End If

              ' check value
              If (Not value Is Nothing) Then

                ' attempt to set the extracted value and check for remaining errors
                Try
                  If Not Convert.IsDBNull(value) Then
                    ' The value is checked against the parameter's own template before it is
                    ' assigned.
                    If Me.myProcedure.Parameters(i).Template.GetValueErrorMessage(value).Length = 0 Then
                      control.DatabaseValue = value
                    End If
                  End If

                Catch ex As Exception
                  Logging.Log(ex)

                End Try

              End If
            End If
          End If
          i += 1
        Next

        ' The file name is restored only when settings exist, the file row is present and the
        ' stored value is a String.
        If Not (dict Is Nothing OrElse Me.fileNameControl Is Nothing) Then
          Dim value As Object = dict.Value(FileNameControlSettingName)
          If Not value Is Nothing AndAlso TypeOf value Is String Then
            Me.fileNameControl.DatabaseValue = value
          End If
        End If

      Catch ex As Exception
        Logging.Log(ex)

      End Try
    End If
  End Sub

  ''' <summary>
  ''' Checks whether the return parameter values of a query procedure
  ''' can be stored in an input control.
  ''' </summary>
  ''' <returns>
  ''' <para>
  ''' <b>true</b> if there is an input control for any of the query
  ''' procedure's parameters or if the procedure will return its
  ''' parameters through a file; 
  ''' </para>
  ''' <para>
  ''' <b>false</b> otherwise.
  ''' </para>
  ''' </returns>
  Private Function IsRememberPossible() As Boolean
    ' True when there is an export file row or a shown Input or InputOutput parameter; shown
    ' output-only parameters alone do not count.
    If Not Me.fileNameControl Is Nothing Then
      Return True
    End If
    For Each pp As ProcedureParameter In Me.myProcedure.Parameters
      If (pp.Direction = ParameterDirection.Input Or pp.Direction = ParameterDirection.InputOutput) AndAlso _
          editableControlsByParameter.ContainsKey(pp) Then
        Return True
      End If
    Next

    Return False
  End Function
#End Region

#Region "Procedure execution"

  ''' <summary>
  ''' Seeds the invocation wizard with the current value of each shown parameter, keyed by its
  ''' template. The pair collection is disposed after the wizard returns.
  ''' </summary>
  Private Sub LaunchWizard()
    ' assemble defaults for the wizard
    Using fieldValuePairs As New FieldValuePairCollection

      ' add field parameters
      For Each pp As ProcedureParameter In Me.myProcedure.Parameters
        If Me.editableControlsByParameter.ContainsKey(pp) Then
          fieldValuePairs.Add(pp.Template, Me.editableControlsByParameter(pp).DatabaseValue())
        End If
      Next

      ' instantiate the wizard
      Dim wizard As New ApplicationCreator.Wizards.ProcedureInvocationDefinitionWizard(Me.myProcedure, fieldValuePairs)

      wizard.EnumerationFieldHint = New EnumerationFieldLayoutHint(EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical)

      ' Display the wizard and go to the invocation form if requested to do so. Otherwise,
      ' if anything was changed, change the button setup to indicate that only closing is possible.
      If (WizardDialog.InvokeWizard(Me, wizard)) Then
        If wizard.GoToInvocationGroup Then
          Me.Close()
          ApplicationCreator.WinForms.ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable.MasterForm, wizard.GroupId)

        Else
          Me.cButtonCancel.Text = "Schließen"

        End If
      End If

    End Using
  End Sub

  ''' <summary>
  ''' parameters must follow the order of myProcedure.Parameters, because i advances for every
  ''' parameter, shown or not. Each shown non-Input parameter gets its returned value, and each
  ''' shown control is disabled unless the procedure keeps the dialog open.
  ''' </summary>
  Private Sub DisplayOutputParameterValues(ByVal parameters As Object())
    Dim i As Integer
    For Each cur As ProcedureParameter In Me.myProcedure.Parameters
      If Me.editableControlsByParameter.ContainsKey(cur) Then
        ' display output parameter values
        If cur.Direction <> ParameterDirection.Input Then
          Me.editableControlsByParameter(cur).DatabaseValue = parameters(i)
        End If

        ' disable input controls if procedure will not be called again
        If Not Me.myProcedure.KeepDialogOpen Then
          CType(Me.editableControlsByParameter(cur), Windows.Forms.Control).Enabled = False
        End If

      End If
      i += 1
    Next
  End Sub

  ''' <summary>
  ''' Positional preset values aligned with myProcedure.Parameters; a Nothing entry means no preset
  ''' for that position.
  ''' </summary>
  Dim myPresetParameterValues As Object()

  ''' <summary>
  ''' When True, OK returns the collected values instead of running anything, and the wizard button
  ''' stays hidden.
  ''' </summary>
  Private myQueryParametersOnly As Boolean

  ''' <summary>
  ''' Filled by the OK handler in query-only mode and returned by QueryProcedureArguments.
  ''' </summary>
  Private myReturnedParameterValues As Object()
#End Region

#Region "Construction"
  ''' <summary>
  ''' Creates a new procedure dialog.
  ''' </summary>
  Public Sub New(ByVal procedure As Procedure, ByVal queryParametersOnly As Boolean, ByVal ParamArray presetParameterValues As Object())
    MyBase.New()

    ' argument validation
    If procedure Is Nothing Then
      Throw New ArgumentNullException("procedure")
    End If
    ' With no preset arguments the ParamArray is an empty array, which passes this check.
    If presetParameterValues.Length > procedure.Parameters.Count Then
      Throw New ArgumentException("presetParameterValues cannot contain more elements than the procedure has parameters.")
    End If

    ' store settings
    Me.myProcedure = procedure
    Me.myPresetParameterValues = presetParameterValues
    Me.myQueryParametersOnly = queryParametersOnly

    ' initialize components
    Me.InitializeComponent()

    ' set up for query-only operation if required
    If Me.myQueryParametersOnly Then
      Me.CLaunchWizard.Visible = False
    Else
      ' Otherwise the wizard button shows whenever an invocation group procedure exists and this
      ' is not that procedure.
      Me.CLaunchWizard.Visible = IsProcedureInvocationPossible()
    End If

    ' set form title
    Me.Text = Me.myProcedure.FriendlyName()

    ' build child controls
    Me.SuspendLayout()
    ' Scaling comes before CreateControls because myDistance and the label measurements are
    ' already in scaled units.
    Me.ScaleFormToScaleFactor()
    Me.CreateControls()
    ' Controls were laid out at Left 0, so the label column width is added to the right extent to
    ' match the shift applied below.
    Me.maxX += Me.minWidthForLabels

    ' scale labels
    For Each lbl As FullSelectLabel In labels
      ' All labels get the width of the widest one.
      lbl.Width = Me.minWidthForLabels
      lbl.FilledWithPoints = True
    Next

    ' align editable controls horizontally
    For Each ctrl As Windows.Forms.Control In Me.editableControlsByParameter.Values()
      ' Every mapped control, including the file box, starts one spacing right of the label
      ' column: labels 120 wide and spacing 8 give Left 128.
      ctrl.Left = myDistance + Me.minWidthForLabels
    Next ctrl

    ' adjust form and panel size
    MyBase.Width = Me.PreferredWidth
    ' The panel fills the client width minus three panel-left margins and the OK button, leaving a
    ' column for the buttons.
    cMainPanel.Width = MyBase.ClientSize.Width - 3 * cMainPanel.Left - cButtonOk.Width

    ' update maximum width controls
    Dim totalWidth As Integer = cMainPanel.Width - 2 * myDistance - Me.minWidthForLabels
    For Each ctrl As Windows.Forms.Control In Me.maximumWidthControls
      ctrl.Width = totalWidth
      ctrl.Anchor = ctrl.Anchor Or AnchorStyles.Right
    Next ctrl
    ' The height is computed last because PreferredHeight reads the final button positions and the
    ' completed control maps.
    MyBase.Height = Me.PreferredHeight()

    ' disable editing for controls if the user does not have rights to change the underlying table
    If Not myProcedure.Permissions.GetCurrentUserPermissions().IsGranted(Operations.SelectFromAllTables) Then
      cButtonOk.Visible = False
      cButtonCancel.Location = cButtonOk.Location
      cButtonCancel.Text = "Schließen"
    End If

    ' set remember box visibility and enabled state
    If Me.IsRememberPossible Then
      CRemember.Visible = True
      ShortcutGenerator.Add(Me.CRemember)
      CClear.Visible = True
      ShortcutGenerator.Add(Me.CClear)
      ShortcutGenerator.Add(Me.CLaunchWizard)
    Else
      CRemember.Visible = False
      CClear.Visible = False
    End If
    Me.ResumeLayout()

    ' Shortcut assignment starts only after every control, label and button has been registered.
    ShortcutGenerator.StartFindingShortcuts()
  End Sub
#End Region

#Region "static use"
  ''' <summary>
  ''' Runs the dialog in full mode without presets and disposes it when it closes.
  ''' </summary>
  Public Shared Sub ShowProcedureDialog(ByVal procedure As Procedure, ByVal owner As IWin32Window)
    Using dlg As New ProcedureDialog(procedure, False)
      dlg.ShowDialog(owner)
    End Using
  End Sub

  Public Shared Sub ShowProcedureDialog(ByVal procedureName As String, ByVal owner As IWin32Window)
    ' Looks the procedure up by name in the default database's procedure collection.
    ShowProcedureDialog(DefaultObjects.ApplicationDescription.Database.Procedures(procedureName), owner)
  End Sub

  ''' <summary>
  ''' Returns one value per parameter in procedure order after OK, or Nothing when the dialog is
  ''' closed any other way.
  ''' </summary>
  Public Shared Function QueryProcedureArguments(ByVal procedure As Procedure, ByVal owner As IWin32Window, ByVal ParamArray presetParameterValues As Object()) As Object()
    Using dlg As New ProcedureDialog(procedure, True, presetParameterValues)
      If dlg.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
        Return dlg.myReturnedParameterValues
      End If
    End Using
    Return Nothing
  End Function
#End Region

#Region "Button event handlers"
  ''' <summary>
  ''' The OK handler dispatches in this order: query-only return, special action, report preview,
  ''' then a DataAccessor run or export. isClosed keeps each branch from calling Close a second
  ''' time.
  ''' </summary>
  <SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification:="Calls to Close() are shielded by checks of variable isClosed.")> _
  Private Sub cButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonOk.Click
    ' validate parameters and request confirmation from the user
    If Not Me.ParametersValid Then
      Return
    End If

    Dim goAheadAfterConfirm As Boolean
    Dim isClosed As Boolean = False
    If myProcedure.InteractiveWarning.Length = 0 Then
      goAheadAfterConfirm = True
    Else
      goAheadAfterConfirm = (MessageBox.Show(Me, myProcedure.InteractiveWarning, Me.Text(), MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.OK)
    End If

    If goAheadAfterConfirm Then
      ' Set as soon as the user confirms, before anything runs, so a later close saves the entered
      ' values.
      saveSettingsOnClose = True

      Me.Cursor = Cursors.WaitCursor
      Try
        ' collect the parameter values
        Dim retparas(Me.myProcedure.Parameters.Count - 1) As Object
        Dim needToDisplayOutputParameters As Boolean = False
        Dim i As Integer = 0
        For Each para As ProcedureParameter In Me.myProcedure.Parameters
          ' Source order per parameter: a recorded arbitrary restriction, then the shown control,
          ' then the template default, and finally DBNull.
          If Me.arbitraryRestricitonsByParameter.ContainsKey(para) Then
            ' determine value for a parameter that corresponds to an arbitrary restriction
            Dim restriction As ArbitraryRestriction = Me.arbitraryRestricitonsByParameter(para)
            restriction.Demand(False)
            retparas(i) = restriction.Value()
            restriction = Nothing

          ElseIf Me.editableControlsByParameter.ContainsKey(para) Then
            ' determine value for a parameter that corresponds to an editable control
            retparas(i) = Me.editableControlsByParameter(para).DatabaseValue

          Else
            ' determine value for a parameter that is used only internally

            Dim defaultableField As DefaultableField = TryCast(para.Template, DefaultableField)
            If defaultableField IsNot Nothing AndAlso defaultableField.HasDefault Then
              retparas(i) = defaultableField.UntypedDefaultValue()
            Else
              retparas(i) = DBNull.Value
            End If

          End If
          ' Any non-Input parameter makes the dialog show returned values afterwards.
          If para.Direction <> ParameterDirection.Input Then
            needToDisplayOutputParameters = True
          End If
          i += 1
        Next

        If Me.myQueryParametersOnly Then
          ' collection of return parameters, and closure

          Me.myReturnedParameterValues = retparas
          ' Setting DialogResult on a modal form closes it.
          Me.DialogResult = Windows.Forms.DialogResult.OK

        ElseIf Not Me.myProcedure.SpecialAction Is Nothing Then
          ' execute special action for the procedure
          Dim args As New SpecialProcedureWinFormsArguments(Me.myProcedure, Me, retparas)
          Me.myProcedure.SpecialAction.Execute(args)

          ' The special action decides whether to close; if it does not, the values it leaves in
          ' args.Parameters are displayed.
          If args.CloseDialog AndAlso Not isClosed Then
            MyBase.Close()
            isClosed = True

          Else
            ' display output parameter values
            Me.DisplayOutputParameterValues(args.Parameters.GetValueArray)

            Me.cButtonCancel.Text = "Schließen"

          End If

        ElseIf Me.myProcedure.Usage = ProcedureUsage.Report Then
          ' special case: Reporting Services report
          If ApplicationCreator.DefaultObjects.ApplicationDescription.ReportingServicesExecutionMethod = ApplicationDescription.ReportExecutionMethod.WebBrowser AndAlso Not isClosed Then
            MyBase.Close()
            isClosed = True
          End If
          ApplicationCompleter.DefaultApplicationCompleter.ShowReportPreview(Me.myProcedure, retparas)
          If Me.myProcedure.KeepDialogOpen Then
            Me.cButtonCancel.Text = "Schließen"
          ElseIf Not isClosed Then
            MyBase.Close()
            isClosed = True
          End If

        Else
          ' create data accessor
          Dim da As New DataAccessor(ApplicationCreator.DefaultObjects.DBFactory, Me.myProcedure)
          Dim recordsExported As Integer
          ' Row-returning procedures go through the exporter and report how many records were
          ' exported; all others are just executed.
          If Me.myProcedure.ReturnsRows Then
            ' Synchronization of the file name should not be necessary, but proved to be
            ' when pressing the OK button when the focus is still in the textbox.
            If TypeOf exporter Is IFileDataExporter Then
              CType(exporter, IFileDataExporter).FileName = fileNameControl.FileName
            End If
            recordsExported = exporter.ExportData(da, retparas)
          Else
            ' execute procedure
            da.ExecuteProcedure(retparas)
          End If

          ' display return values
          If needToDisplayOutputParameters Then
            ' Shows the values held in retparas after the call and, unless the dialog stays open,
            ' disables OK so the procedure cannot be run again.
            DisplayOutputParameterValues(retparas)

            If Not Me.myProcedure.KeepDialogOpen Then
              Me.cButtonOk.Enabled = False
              cButtonCancel.Focus()
            End If

          End If

          Me.Cursor = Cursors.Default

          ' After an export the user is told the record count and file name. If the file exists,
          ' Explorer can be opened with it selected through its /select switch.
          If Me.myProcedure.ReturnsRows AndAlso Me.fileNameControl IsNot Nothing Then
            Dim resultFileName As String = Me.fileNameControl.FileName()
            If IO.File.Exists(resultFileName) Then
              If MessageBox.Show(Me, String.Format("{0:N0} Datensätze wurden in die Datei {1} geschrieben. Möchten Sie sie sehen?", recordsExported, resultFileName), Me.Text(), MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                Process.Start("explorer.exe", "/select,""" & resultFileName & """")
              End If
            Else
              MessageBox.Show(Me, String.Format("{0:N0} Datensätze wurden in die Datei {1} geschrieben.", recordsExported, resultFileName), Me.Text(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
          Else
            MessageBox.Show(Me, Me.myProcedure.FriendlyName & " erfolgreich abgeschlossen.", Me.Text(), MessageBoxButtons.OK, MessageBoxIcon.Information)
          End If

          ' The dialog stays open when results are on screen or the procedure asks for it;
          ' otherwise it closes.
          If needToDisplayOutputParameters Or Me.myProcedure.KeepDialogOpen Then
            Me.cButtonCancel.Text = "Schließen"
          ElseIf Not isClosed Then
            MyBase.Close()
            isClosed = True
          End If

        End If

        ' flush the reference data cache
        ReferenceDataCache.Flush()

      Finally
        ' The default cursor is restored even when execution throws.
        Me.Cursor = Cursors.Default

      End Try
    End If

  End Sub

  ''' <summary>
  ''' Resets each shown parameter control to its template default, or DBNull when there is none,
  ''' then clears the file box. Focus goes to the last parameter control reset, or to the file box
  ''' when no parameter control exists.
  ''' </summary>
  Private Sub CClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CClear.Click
    Dim ctrl As Windows.Forms.Control = Nothing

    For Each para As ProcedureParameter In Me.myProcedure.Parameters
      If Me.editableControlsByParameter.ContainsKey(para) Then
        Dim ctl As IDataControl = Me.editableControlsByParameter(para)

        ' set default values wherever defined
        If TypeOf para.Template Is DefaultableField Then
          Dim supp As DefaultableField = TryCast(para.Template, DefaultableField)
          If Not supp Is Nothing AndAlso supp.HasDefault Then
            ctl.DatabaseValue = supp.UntypedDefaultValue()
          Else
            ctl.DatabaseValue = DBNull.Value
          End If
        Else
          ctl.DatabaseValue = DBNull.Value
        End If

        ctrl = CType(ctl, Windows.Forms.Control)

      End If
    Next

    ' also clear file field
    If Not Me.fileNameControl Is Nothing Then
      fileNameControl.DatabaseValue = System.DBNull.Value
      If ctrl Is Nothing Then
        ctrl = fileNameControl
      End If
    End If

    If Not ctrl Is Nothing Then
      ctrl.Focus()
    End If

  End Sub

  Private Sub CLaunchWizard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CLaunchWizard.Click
    LaunchWizard()
  End Sub
#End Region

  ''' <summary>
  ''' Settings are saved only after a confirmed OK. Cancelling without running leaves the stored
  ''' values untouched.
  ''' </summary>
  Private Sub ProcedureDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' save setting on close if necessary
    If Me.saveSettingsOnClose Then
      Me.SaveSettings()
    End If
  End Sub

  ''' <summary>
  ''' Applies template defaults before RestoreSettings, so preset and stored values override them.
  ''' Parameters fed by an arbitrary restriction get no default here.
  ''' </summary>
  Private Sub ProcedureDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
    ' set defaults
    For Each para As ProcedureParameter In Me.myProcedure.Parameters
      If Me.editableControlsByParameter.ContainsKey(para) AndAlso TypeOf para.Template Is DefaultableField AndAlso Not Me.arbitraryRestricitonsByParameter.ContainsKey(para) Then
        Dim defaultableField As DefaultableField = CType(para.Template, DefaultableField)
        If defaultableField.HasDefault Then
          Me.editableControlsByParameter(para).DatabaseValue = defaultableField.UntypedDefaultValue
        End If
      End If
    Next para

    ' load settings
    Me.RestoreSettings()
  End Sub

End Class
