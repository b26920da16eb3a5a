Partial Class AnsatzerfassungControl
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cMainGrid = New System.Windows.Forms.DataGridView()
        Me.MainView = New System.Data.DataView()
        Me.BaseData = New MiraRex.TorvaLia.Ansatzerfassung.AnsatzerfassungDataSet()
        Me.ColumnHaushaltsstelle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnBewirtschafter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnBezeichnung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAnsatz0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnErgebnis0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAnsatz1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnErgebnis1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAnsatz2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnAnsatz3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cRowMarker = New MiraRex.WinForms.Controls.RowMarker()
        Me.cFilterSelection = New System.Windows.Forms.GroupBox()
        Me.CShowErlaeuterungen = New System.Windows.Forms.CheckBox()
        Me.cFilterAnsatzSmallerErgebnis = New System.Windows.Forms.CheckBox()
        Me.cFilterOpen = New System.Windows.Forms.RadioButton()
        Me.cFilterChanged = New System.Windows.Forms.RadioButton()
        Me.cFilterAll = New System.Windows.Forms.RadioButton()
        Me.cFilterNullRows = New System.Windows.Forms.CheckBox()
        Me.cNavigator = New MiraRex.WinForms.Controls.RowNavigator()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cAvailableSachbuchteil = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cAvailableGliederung = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cAvailableObjekt = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cAvailableGruppierung = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cAvailableUnterkonto = New System.Windows.Forms.Label()
        Me.cFilterSachbuchteil = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cFilterGliederung = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cFilterObjekt = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cFilterGruppierung = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cFilterUnterkonto = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.FullSelectLabel2 = New MiraRex.WinForms.Controls.FullSelectLabel()
        Me.cFilterBewirtschafter = New System.Windows.Forms.ComboBox()
        Me.cRechtstraegerBezeichnung = New System.Windows.Forms.Label()
        Me.cPlanvariantenBezeichnungen = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cTotalsStyle = New System.Windows.Forms.GroupBox()
        Me.cIncludeSubtotalRows = New System.Windows.Forms.CheckBox()
        Me.cTotalFilteredOnly = New System.Windows.Forms.RadioButton()
        Me.cTotalAll = New System.Windows.Forms.RadioButton()
        Me.cReconnectToDatabase = New System.Windows.Forms.Button()
        Me.cBrowseHaushaltsstelle = New System.Windows.Forms.Button()
        Me.CTableLayoutPanelFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.cAvailableKostentraeger = New System.Windows.Forms.Label()
        Me.cAvailableKostenstelle = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cAvailableOrganisatorischeEinheit = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cFilterKostenstelle = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.cFilterKostentraeger = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CFontSize = New System.Windows.Forms.ComboBox()
        Me.cNegativeFilterSachbuchteil = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cNegativeFilterGliederung = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cNegativeFilterObjekt = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cNegativeFilterGruppierung = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cNegativeFilterUnterkonto = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.cNegativeFilterBewirtschafter = New System.Windows.Forms.ComboBox()
        Me.cComments = New System.Windows.Forms.Button()
        Me.cFilterVerursachendeOENummer = New MiraRex.WinForms.Controls.RestrictedTextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.CToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CCopy = New System.Windows.Forms.Button()
        Me.cPrint = New System.Windows.Forms.Button()
        Me.CCalculate = New System.Windows.Forms.Button()
        Me.CCopyValue = New System.Windows.Forms.Button()
        Me.CCopyErlaeuterungenCurrent = New System.Windows.Forms.Button()
        Me.CCopyErlaeuterungenAllVisible = New System.Windows.Forms.Button()
        Me.cTotalsGrid = New System.Windows.Forms.DataGridView()
        Me.SumText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumAnsatz0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumErgebnis0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumAnsatz1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumErgebnis1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumAnsatz2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumAnsatz3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SumData = New MiraRex.TorvaLia.Ansatzerfassung.AnsatzerfassungSumDataSet()
        Me.StyleText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StyleAnsatz0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StyleErgebnis0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StyleAnsatz1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StyleErgebnis1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StyleAnsatz2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StyleAnsatz3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CErlaeuterungenPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ErlaeuterungYear0Label = New System.Windows.Forms.Label()
        Me.ErlaeuterungYear1Label = New System.Windows.Forms.Label()
        Me.ErlaeuterungYear2Label = New System.Windows.Forms.Label()
        Me.ErlaeuterungYear3Label = New System.Windows.Forms.Label()
        Me.CErlaeuterung0 = New System.Windows.Forms.TextBox()
        Me.CErlaeuterung1 = New System.Windows.Forms.TextBox()
        Me.CErlaeuterung2 = New System.Windows.Forms.TextBox()
        Me.CErlaeuterung3 = New System.Windows.Forms.TextBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.CGridDataButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.CButtonFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.HaushaltsstelleNummer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BewirtschafterNummer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VerursachendeOENummer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HaushaltsstelleBezeichnung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HatErlaeuterungen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ansatz0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ergebnis0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ansatz1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ergebnis1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ansatz2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ansatz3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.cMainGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MainView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BaseData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cFilterSelection.SuspendLayout()
        Me.cTotalsStyle.SuspendLayout()
        Me.CTableLayoutPanelFilter.SuspendLayout()
        CType(Me.cTotalsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SumData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CErlaeuterungenPanel.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.CGridDataButtons.SuspendLayout()
        Me.CButtonFlowLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cMainGrid
        '
        Me.cMainGrid.AllowUserToAddRows = False
        Me.cMainGrid.AllowUserToDeleteRows = False
        Me.cMainGrid.AllowUserToResizeColumns = False
        Me.cMainGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.cMainGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.cMainGrid.AutoGenerateColumns = False
        Me.cMainGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.cMainGrid.BackgroundColor = System.Drawing.SystemColors.Control
        Me.cMainGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cMainGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.cMainGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.cMainGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.cMainGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.HaushaltsstelleNummer, Me.BewirtschafterNummer, Me.VerursachendeOENummer, Me.HaushaltsstelleBezeichnung, Me.HatErlaeuterungen, Me.Ansatz0, Me.Ergebnis0, Me.Ansatz1, Me.Ergebnis1, Me.Ansatz2, Me.Ansatz3})
        Me.cMainGrid.DataSource = Me.MainView
        Me.cMainGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cMainGrid.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cMainGrid.Location = New System.Drawing.Point(3, 3)
        Me.cMainGrid.MultiSelect = False
        Me.cMainGrid.Name = "cMainGrid"
        Me.cMainGrid.RowTemplate.Height = 24
        Me.cMainGrid.ShowRowErrors = False
        Me.cMainGrid.Size = New System.Drawing.Size(885, 211)
        Me.cMainGrid.TabIndex = 0
        '
        'HaushaltsstelleNummer
        '
        Me.HaushaltsstelleNummer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.HaushaltsstelleNummer.DataPropertyName = "HaushaltsstelleNummer"
        Me.HaushaltsstelleNummer.Frozen = True
        Me.HaushaltsstelleNummer.HeaderText = "Haushaltsstelle"
        Me.HaushaltsstelleNummer.Name = "HaushaltsstelleNummer"
        Me.HaushaltsstelleNummer.ReadOnly = True
        Me.HaushaltsstelleNummer.Width = 103
        '
        'BewirtschafterNummer
        '
        Me.BewirtschafterNummer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.BewirtschafterNummer.DataPropertyName = "BewirtschafterNummer"
        Me.BewirtschafterNummer.HeaderText = "BEW"
        Me.BewirtschafterNummer.Name = "BewirtschafterNummer"
        Me.BewirtschafterNummer.ReadOnly = True
        Me.BewirtschafterNummer.Width = 57
        '
        'VerursachendeOENummer
        '
        Me.VerursachendeOENummer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.VerursachendeOENummer.DataPropertyName = "VerursachendeOENummer"
        Me.VerursachendeOENummer.HeaderText = "V. OE"
        Me.VerursachendeOENummer.Name = "VerursachendeOENummer"
        Me.VerursachendeOENummer.ReadOnly = True
        Me.VerursachendeOENummer.ToolTipText = "Verursachende Organisationseinheit"
        Me.VerursachendeOENummer.Width = 60
        '
        'HaushaltsstelleBezeichnung
        '
        Me.HaushaltsstelleBezeichnung.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.HaushaltsstelleBezeichnung.DataPropertyName = "HaushaltsstelleBezeichnung"
        Me.HaushaltsstelleBezeichnung.HeaderText = "Bezeichnung"
        Me.HaushaltsstelleBezeichnung.Name = "HaushaltsstelleBezeichnung"
        Me.HaushaltsstelleBezeichnung.ReadOnly = True
        '
        'HatErlaeuterungen
        '
        Me.HatErlaeuterungen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.HatErlaeuterungen.DataPropertyName = "HatErlaeuterungen"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.HatErlaeuterungen.DefaultCellStyle = DataGridViewCellStyle10
        Me.HatErlaeuterungen.HeaderText = "Erl."
        Me.HatErlaeuterungen.Name = "HatErlaeuterungen"
        Me.HatErlaeuterungen.ReadOnly = True
        Me.HatErlaeuterungen.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.HatErlaeuterungen.ToolTipText = "● zeigt Haushaltsstellen mit Erläuterungen an"
        Me.HatErlaeuterungen.Width = 47
        '
        'Ansatz0
        '
        Me.Ansatz0.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Ansatz0.DataPropertyName = "Ansatz0"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "N0"
        Me.Ansatz0.DefaultCellStyle = DataGridViewCellStyle11
        Me.Ansatz0.HeaderText = "Ansatz0"
        Me.Ansatz0.Name = "Ansatz0"
        Me.Ansatz0.ReadOnly = True
        Me.Ansatz0.Width = 70
        '
        'Ergebnis0
        '
        Me.Ergebnis0.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Ergebnis0.DataPropertyName = "Ergebnis0"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.Format = "N2"
        Me.Ergebnis0.DefaultCellStyle = DataGridViewCellStyle12
        Me.Ergebnis0.HeaderText = "Ergebnis0"
        Me.Ergebnis0.Name = "Ergebnis0"
        Me.Ergebnis0.ReadOnly = True
        Me.Ergebnis0.Width = 79
        '
        'Ansatz1
        '
        Me.Ansatz1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Ansatz1.DataPropertyName = "Ansatz1"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.Format = "N0"
        Me.Ansatz1.DefaultCellStyle = DataGridViewCellStyle13
        Me.Ansatz1.HeaderText = "Ansatz1"
        Me.Ansatz1.Name = "Ansatz1"
        Me.Ansatz1.ReadOnly = True
        Me.Ansatz1.Width = 70
        '
        'Ergebnis1
        '
        Me.Ergebnis1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Ergebnis1.DataPropertyName = "Ergebnis1"
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle14.Format = "N2"
        Me.Ergebnis1.DefaultCellStyle = DataGridViewCellStyle14
        Me.Ergebnis1.HeaderText = "Ergebnis1"
        Me.Ergebnis1.Name = "Ergebnis1"
        Me.Ergebnis1.ReadOnly = True
        Me.Ergebnis1.Width = 79
        '
        'Ansatz2
        '
        Me.Ansatz2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Ansatz2.DataPropertyName = "Ansatz2"
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle15.Format = "N0"
        Me.Ansatz2.DefaultCellStyle = DataGridViewCellStyle15
        Me.Ansatz2.HeaderText = "Ansatz2"
        Me.Ansatz2.Name = "Ansatz2"
        Me.Ansatz2.Width = 70
        '
        'Ansatz3
        '
        Me.Ansatz3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Ansatz3.DataPropertyName = "Ansatz3"
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle16.Format = "N0"
        Me.Ansatz3.DefaultCellStyle = DataGridViewCellStyle16
        Me.Ansatz3.HeaderText = "Ansatz3"
        Me.Ansatz3.Name = "Ansatz3"
        Me.Ansatz3.Width = 70
        '
        'MainView
        '
        Me.MainView.AllowDelete = False
        Me.MainView.AllowNew = False
        Me.MainView.Table = Me.BaseData.AnsatzerfassungSelect
        '
        'BaseData
        '
        Me.BaseData.DataSetName = "AnsatzerfassungDataSet"
        Me.BaseData.Locale = New System.Globalization.CultureInfo("en-US")
        Me.BaseData.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'ColumnHaushaltsstelle
        '
        Me.ColumnHaushaltsstelle.DataPropertyName = "HaushaltsstelleNummer"
        Me.ColumnHaushaltsstelle.HeaderText = "Haushaltsstelle"
        Me.ColumnHaushaltsstelle.Name = "ColumnHaushaltsstelle"
        Me.ColumnHaushaltsstelle.ReadOnly = True
        Me.ColumnHaushaltsstelle.Width = 75
        '
        'ColumnBewirtschafter
        '
        Me.ColumnBewirtschafter.DataPropertyName = "BewirtschafterNummer"
        Me.ColumnBewirtschafter.HeaderText = "BEW"
        Me.ColumnBewirtschafter.Name = "ColumnBewirtschafter"
        Me.ColumnBewirtschafter.ReadOnly = True
        Me.ColumnBewirtschafter.Width = 75
        '
        'ColumnBezeichnung
        '
        Me.ColumnBezeichnung.DataPropertyName = "HaushaltsstelleBezeichnung"
        Me.ColumnBezeichnung.HeaderText = "Bezeichnung"
        Me.ColumnBezeichnung.Name = "ColumnBezeichnung"
        Me.ColumnBezeichnung.ReadOnly = True
        Me.ColumnBezeichnung.Width = 75
        '
        'ColumnAnsatz0
        '
        Me.ColumnAnsatz0.DataPropertyName = "Ansatz0"
        Me.ColumnAnsatz0.HeaderText = "Ansatz0"
        Me.ColumnAnsatz0.Name = "ColumnAnsatz0"
        Me.ColumnAnsatz0.ReadOnly = True
        Me.ColumnAnsatz0.Width = 75
        '
        'ColumnErgebnis0
        '
        Me.ColumnErgebnis0.DataPropertyName = "Ergebnis0"
        Me.ColumnErgebnis0.HeaderText = "Ergebnis0"
        Me.ColumnErgebnis0.Name = "ColumnErgebnis0"
        Me.ColumnErgebnis0.ReadOnly = True
        Me.ColumnErgebnis0.Width = 75
        '
        'ColumnAnsatz1
        '
        Me.ColumnAnsatz1.DataPropertyName = "Ansatz1"
        Me.ColumnAnsatz1.HeaderText = "Ansatz1"
        Me.ColumnAnsatz1.Name = "ColumnAnsatz1"
        Me.ColumnAnsatz1.ReadOnly = True
        Me.ColumnAnsatz1.Width = 75
        '
        'ColumnErgebnis1
        '
        Me.ColumnErgebnis1.DataPropertyName = "Ergebnis1"
        Me.ColumnErgebnis1.HeaderText = "Ergebnis1"
        Me.ColumnErgebnis1.Name = "ColumnErgebnis1"
        Me.ColumnErgebnis1.ReadOnly = True
        Me.ColumnErgebnis1.Width = 75
        '
        'ColumnAnsatz2
        '
        Me.ColumnAnsatz2.DataPropertyName = "Ansatz2"
        Me.ColumnAnsatz2.HeaderText = "Ansatz2"
        Me.ColumnAnsatz2.Name = "ColumnAnsatz2"
        Me.ColumnAnsatz2.Width = 75
        '
        'ColumnAnsatz3
        '
        Me.ColumnAnsatz3.DataPropertyName = "Ansatz3"
        Me.ColumnAnsatz3.HeaderText = "Ansatz3"
        Me.ColumnAnsatz3.Name = "ColumnAnsatz3"
        Me.ColumnAnsatz3.Width = 75
        '
        'cRowMarker
        '
        Me.cRowMarker.Dock = System.Windows.Forms.DockStyle.Left
        Me.cRowMarker.FormHasFocus = False
        Me.cRowMarker.Location = New System.Drawing.Point(0, 0)
        Me.cRowMarker.Name = "cRowMarker"
        Me.cRowMarker.Size = New System.Drawing.Size(24, 640)
        Me.cRowMarker.State = MiraRex.WinForms.Controls.RowMarker.RowMarkerState.Marked
        Me.cRowMarker.TabIndex = 5
        Me.cRowMarker.Text = "cRowMarker"
        '
        'cFilterSelection
        '
        Me.cFilterSelection.AutoSize = True
        Me.cFilterSelection.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cFilterSelection.Controls.Add(Me.CShowErlaeuterungen)
        Me.cFilterSelection.Controls.Add(Me.cFilterAnsatzSmallerErgebnis)
        Me.cFilterSelection.Controls.Add(Me.cFilterOpen)
        Me.cFilterSelection.Controls.Add(Me.cFilterChanged)
        Me.cFilterSelection.Controls.Add(Me.cFilterAll)
        Me.cFilterSelection.Controls.Add(Me.cFilterNullRows)
        Me.cFilterSelection.Location = New System.Drawing.Point(784, 3)
        Me.cFilterSelection.Name = "cFilterSelection"
        Me.CTableLayoutPanelFilter.SetRowSpan(Me.cFilterSelection, 6)
        Me.cFilterSelection.Size = New System.Drawing.Size(127, 173)
        Me.cFilterSelection.TabIndex = 48
        Me.cFilterSelection.TabStop = False
        Me.cFilterSelection.Text = "Anzeigen"
        '
        'CShowErlaeuterungen
        '
        Me.CShowErlaeuterungen.AutoSize = True
        Me.CShowErlaeuterungen.Checked = True
        Me.CShowErlaeuterungen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CShowErlaeuterungen.Location = New System.Drawing.Point(16, 137)
        Me.CShowErlaeuterungen.Name = "CShowErlaeuterungen"
        Me.CShowErlaeuterungen.Size = New System.Drawing.Size(92, 17)
        Me.CShowErlaeuterungen.TabIndex = 5
        Me.CShowErlaeuterungen.Text = "Erläuterungen"
        Me.CShowErlaeuterungen.UseVisualStyleBackColor = True
        '
        'cFilterAnsatzSmallerErgebnis
        '
        Me.cFilterAnsatzSmallerErgebnis.AutoSize = True
        Me.cFilterAnsatzSmallerErgebnis.Location = New System.Drawing.Point(16, 114)
        Me.cFilterAnsatzSmallerErgebnis.Name = "cFilterAnsatzSmallerErgebnis"
        Me.cFilterAnsatzSmallerErgebnis.Size = New System.Drawing.Size(105, 17)
        Me.cFilterAnsatzSmallerErgebnis.TabIndex = 4
        Me.cFilterAnsatzSmallerErgebnis.Text = "Kleinere Ansätze"
        Me.CToolTip.SetToolTip(Me.cFilterAnsatzSmallerErgebnis, "Zeigt nur noch solche Haushaltsstellen, bei denen einer der zu planenden Ansätze" &
        " kleiner als  eines der Ergebnisse ist")
        Me.cFilterAnsatzSmallerErgebnis.UseVisualStyleBackColor = True
        '
        'cFilterOpen
        '
        Me.cFilterOpen.AutoSize = True
        Me.cFilterOpen.Location = New System.Drawing.Point(16, 64)
        Me.cFilterOpen.Name = "cFilterOpen"
        Me.cFilterOpen.Size = New System.Drawing.Size(73, 17)
        Me.cFilterOpen.TabIndex = 2
        Me.cFilterOpen.Text = "nur &offene"
        '
        'cFilterChanged
        '
        Me.cFilterChanged.AutoSize = True
        Me.cFilterChanged.Location = New System.Drawing.Point(16, 40)
        Me.cFilterChanged.Name = "cFilterChanged"
        Me.cFilterChanged.Size = New System.Drawing.Size(91, 17)
        Me.cFilterChanged.TabIndex = 1
        Me.cFilterChanged.Text = "nur &geänderte"
        '
        'cFilterAll
        '
        Me.cFilterAll.AutoSize = True
        Me.cFilterAll.Checked = True
        Me.cFilterAll.Location = New System.Drawing.Point(16, 16)
        Me.cFilterAll.Name = "cFilterAll"
        Me.cFilterAll.Size = New System.Drawing.Size(41, 17)
        Me.cFilterAll.TabIndex = 0
        Me.cFilterAll.TabStop = True
        Me.cFilterAll.Text = "&alle"
        '
        'cFilterNullRows
        '
        Me.cFilterNullRows.AutoSize = True
        Me.cFilterNullRows.Checked = True
        Me.cFilterNullRows.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cFilterNullRows.Location = New System.Drawing.Point(16, 91)
        Me.cFilterNullRows.Name = "cFilterNullRows"
        Me.cFilterNullRows.Size = New System.Drawing.Size(76, 17)
        Me.cFilterNullRows.TabIndex = 3
        Me.cFilterNullRows.Text = "Null-&Zeilen"
        '
        'cNavigator
        '
        Me.cNavigator.BackColor = System.Drawing.SystemColors.Control
        Me.cNavigator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cNavigator.EnableDelete = False
        Me.cNavigator.EnableFind = False
        Me.cNavigator.EnableNew = False
        Me.cNavigator.Location = New System.Drawing.Point(24, 616)
        Me.cNavigator.Name = "cNavigator"
        Me.cNavigator.RowCount = 0
        Me.cNavigator.RowNumber = -1
        Me.cNavigator.Size = New System.Drawing.Size(927, 24)
        Me.cNavigator.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Verfügbar:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cAvailableSachbuchteil
        '
        Me.cAvailableSachbuchteil.AutoSize = True
        Me.cAvailableSachbuchteil.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableSachbuchteil.Location = New System.Drawing.Point(127, 16)
        Me.cAvailableSachbuchteil.Name = "cAvailableSachbuchteil"
        Me.cAvailableSachbuchteil.Size = New System.Drawing.Size(34, 13)
        Me.cAvailableSachbuchteil.TabIndex = 2
        Me.cAvailableSachbuchteil.Text = "??;??"
        Me.cAvailableSachbuchteil.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(167, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(10, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cAvailableGliederung
        '
        Me.cAvailableGliederung.AutoSize = True
        Me.cAvailableGliederung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableGliederung.Location = New System.Drawing.Point(183, 16)
        Me.cAvailableGliederung.Name = "cAvailableGliederung"
        Me.cAvailableGliederung.Size = New System.Drawing.Size(58, 13)
        Me.cAvailableGliederung.TabIndex = 4
        Me.cAvailableGliederung.Text = "????;????"
        Me.cAvailableGliederung.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(247, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(10, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cAvailableObjekt
        '
        Me.cAvailableObjekt.AutoSize = True
        Me.cAvailableObjekt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableObjekt.Location = New System.Drawing.Point(263, 16)
        Me.cAvailableObjekt.Name = "cAvailableObjekt"
        Me.cAvailableObjekt.Size = New System.Drawing.Size(125, 13)
        Me.cAvailableObjekt.TabIndex = 6
        Me.cAvailableObjekt.Text = "??;??"
        Me.cAvailableObjekt.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(394, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(10, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cAvailableGruppierung
        '
        Me.cAvailableGruppierung.AutoSize = True
        Me.cAvailableGruppierung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableGruppierung.Location = New System.Drawing.Point(410, 16)
        Me.cAvailableGruppierung.Name = "cAvailableGruppierung"
        Me.cAvailableGruppierung.Size = New System.Drawing.Size(146, 13)
        Me.cAvailableGruppierung.TabIndex = 8
        Me.cAvailableGruppierung.Text = "????;????"
        Me.cAvailableGruppierung.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Location = New System.Drawing.Point(562, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(10, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cAvailableUnterkonto
        '
        Me.cAvailableUnterkonto.AutoSize = True
        Me.cAvailableUnterkonto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableUnterkonto.Location = New System.Drawing.Point(578, 16)
        Me.cAvailableUnterkonto.Name = "cAvailableUnterkonto"
        Me.cAvailableUnterkonto.Size = New System.Drawing.Size(82, 13)
        Me.cAvailableUnterkonto.TabIndex = 10
        Me.cAvailableUnterkonto.Text = "??????;??????"
        Me.cAvailableUnterkonto.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cFilterSachbuchteil
        '
        Me.cFilterSachbuchteil.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterSachbuchteil.Location = New System.Drawing.Point(127, 32)
        Me.cFilterSachbuchteil.MaxLength = 30
        Me.cFilterSachbuchteil.Name = "cFilterSachbuchteil"
        Me.cFilterSachbuchteil.Size = New System.Drawing.Size(32, 20)
        Me.cFilterSachbuchteil.TabIndex = 13
        Me.cFilterSachbuchteil.Text = "??"
        Me.cFilterSachbuchteil.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterSachbuchteil, "nach mehreren Nummern filtern mit ;")
        Me.cFilterSachbuchteil.ValidCharacters = "0123456789?;"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Location = New System.Drawing.Point(167, 29)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(10, 27)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cFilterGliederung
        '
        Me.cFilterGliederung.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterGliederung.Location = New System.Drawing.Point(183, 32)
        Me.cFilterGliederung.MaxLength = 30
        Me.cFilterGliederung.Name = "cFilterGliederung"
        Me.cFilterGliederung.Size = New System.Drawing.Size(48, 20)
        Me.cFilterGliederung.TabIndex = 15
        Me.cFilterGliederung.Text = "????"
        Me.cFilterGliederung.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterGliederung, "nach mehreren Nummern filtern mit ;")
        Me.cFilterGliederung.ValidCharacters = "0123456789?;"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(247, 29)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(10, 27)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "."
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cFilterObjekt
        '
        Me.cFilterObjekt.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterObjekt.Location = New System.Drawing.Point(263, 32)
        Me.cFilterObjekt.MaxLength = 30
        Me.cFilterObjekt.Name = "cFilterObjekt"
        Me.cFilterObjekt.Size = New System.Drawing.Size(32, 20)
        Me.cFilterObjekt.TabIndex = 17
        Me.cFilterObjekt.Text = "??"
        Me.cFilterObjekt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterObjekt, "nach mehreren Nummern filtern mit ;")
        Me.cFilterObjekt.ValidCharacters = "0123456789?;"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(394, 29)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(10, 27)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cFilterGruppierung
        '
        Me.cFilterGruppierung.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterGruppierung.Location = New System.Drawing.Point(410, 32)
        Me.cFilterGruppierung.MaxLength = 30
        Me.cFilterGruppierung.Name = "cFilterGruppierung"
        Me.cFilterGruppierung.Size = New System.Drawing.Size(48, 20)
        Me.cFilterGruppierung.TabIndex = 19
        Me.cFilterGruppierung.Text = "????"
        Me.cFilterGruppierung.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterGruppierung, "nach mehreren Nummern filtern mit ;")
        Me.cFilterGruppierung.ValidCharacters = "0123456789?;"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label9.Location = New System.Drawing.Point(562, 29)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(10, 27)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "."
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cFilterUnterkonto
        '
        Me.cFilterUnterkonto.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterUnterkonto.Location = New System.Drawing.Point(578, 32)
        Me.cFilterUnterkonto.MaxLength = 30
        Me.cFilterUnterkonto.Name = "cFilterUnterkonto"
        Me.cFilterUnterkonto.Size = New System.Drawing.Size(64, 20)
        Me.cFilterUnterkonto.TabIndex = 21
        Me.cFilterUnterkonto.Text = "??????"
        Me.cFilterUnterkonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterUnterkonto, "nach mehreren Nummern filtern mit ;")
        Me.cFilterUnterkonto.ValidCharacters = "0123456789?;"
        '
        'FullSelectLabel2
        '
        Me.FullSelectLabel2.AutoSize = True
        Me.FullSelectLabel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FullSelectLabel2.FilledWithPoints = False
        Me.FullSelectLabel2.FixedTargetControl = Nothing
        Me.FullSelectLabel2.Location = New System.Drawing.Point(666, 16)
        Me.FullSelectLabel2.Name = "FullSelectLabel2"
        Me.FullSelectLabel2.Size = New System.Drawing.Size(112, 13)
        Me.FullSelectLabel2.TabIndex = 11
        Me.FullSelectLabel2.Text = "&Bewirtschafter:"
        Me.FullSelectLabel2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'cFilterBewirtschafter
        '
        Me.cFilterBewirtschafter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cFilterBewirtschafter.Location = New System.Drawing.Point(666, 32)
        Me.cFilterBewirtschafter.Name = "cFilterBewirtschafter"
        Me.cFilterBewirtschafter.Size = New System.Drawing.Size(112, 21)
        Me.cFilterBewirtschafter.TabIndex = 22
        '
        'cRechtstraegerBezeichnung
        '
        Me.cRechtstraegerBezeichnung.AutoSize = True
        Me.CTableLayoutPanelFilter.SetColumnSpan(Me.cRechtstraegerBezeichnung, 11)
        Me.cRechtstraegerBezeichnung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cRechtstraegerBezeichnung.Location = New System.Drawing.Point(3, 3)
        Me.cRechtstraegerBezeichnung.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.cRechtstraegerBezeichnung.Name = "cRechtstraegerBezeichnung"
        Me.cRechtstraegerBezeichnung.Size = New System.Drawing.Size(775, 13)
        Me.cRechtstraegerBezeichnung.TabIndex = 0
        Me.cRechtstraegerBezeichnung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cPlanvariantenBezeichnungen
        '
        Me.cPlanvariantenBezeichnungen.AutoSize = True
        Me.CTableLayoutPanelFilter.SetColumnSpan(Me.cPlanvariantenBezeichnungen, 11)
        Me.cPlanvariantenBezeichnungen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cPlanvariantenBezeichnungen.Location = New System.Drawing.Point(3, 179)
        Me.cPlanvariantenBezeichnungen.Name = "cPlanvariantenBezeichnungen"
        Me.cPlanvariantenBezeichnungen.Size = New System.Drawing.Size(775, 20)
        Me.cPlanvariantenBezeichnungen.TabIndex = 51
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.Location = New System.Drawing.Point(3, 29)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(118, 27)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "&Davon anzeigen:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cTotalsStyle
        '
        Me.cTotalsStyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cTotalsStyle.AutoSize = True
        Me.cTotalsStyle.Controls.Add(Me.cIncludeSubtotalRows)
        Me.cTotalsStyle.Controls.Add(Me.cTotalFilteredOnly)
        Me.cTotalsStyle.Controls.Add(Me.cTotalAll)
        Me.cTotalsStyle.Location = New System.Drawing.Point(917, 3)
        Me.cTotalsStyle.Name = "cTotalsStyle"
        Me.CTableLayoutPanelFilter.SetRowSpan(Me.cTotalsStyle, 5)
        Me.cTotalsStyle.Size = New System.Drawing.Size(140, 103)
        Me.cTotalsStyle.TabIndex = 49
        Me.cTotalsStyle.TabStop = False
        Me.cTotalsStyle.Text = "Summieren"
        '
        'cIncludeSubtotalRows
        '
        Me.cIncludeSubtotalRows.AutoSize = True
        Me.cIncludeSubtotalRows.Location = New System.Drawing.Point(16, 67)
        Me.cIncludeSubtotalRows.Name = "cIncludeSubtotalRows"
        Me.cIncludeSubtotalRows.Size = New System.Drawing.Size(111, 17)
        Me.cIncludeSubtotalRows.TabIndex = 2
        Me.cIncludeSubtotalRows.Text = "Z&wischensummen"
        Me.cIncludeSubtotalRows.UseVisualStyleBackColor = True
        '
        'cTotalFilteredOnly
        '
        Me.cTotalFilteredOnly.AutoSize = True
        Me.cTotalFilteredOnly.Checked = True
        Me.cTotalFilteredOnly.Location = New System.Drawing.Point(16, 16)
        Me.cTotalFilteredOnly.Name = "cTotalFilteredOnly"
        Me.cTotalFilteredOnly.Size = New System.Drawing.Size(118, 17)
        Me.cTotalFilteredOnly.TabIndex = 0
        Me.cTotalFilteredOnly.TabStop = True
        Me.cTotalFilteredOnly.Text = "&nur die angezeigten"
        '
        'cTotalAll
        '
        Me.cTotalAll.AutoSize = True
        Me.cTotalAll.Location = New System.Drawing.Point(16, 40)
        Me.cTotalAll.Name = "cTotalAll"
        Me.cTotalAll.Size = New System.Drawing.Size(101, 17)
        Me.cTotalAll.TabIndex = 1
        Me.cTotalAll.Text = "alle &verfügbaren"
        '
        'cReconnectToDatabase
        '
        Me.cReconnectToDatabase.AutoSize = True
        Me.cReconnectToDatabase.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cReconnectToDatabase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cReconnectToDatabase.Location = New System.Drawing.Point(917, 112)
        Me.cReconnectToDatabase.Name = "cReconnectToDatabase"
        Me.cReconnectToDatabase.Size = New System.Drawing.Size(140, 64)
        Me.cReconnectToDatabase.TabIndex = 50
        Me.cReconnectToDatabase.Text = "On&line verbinden..."
        '
        'cBrowseHaushaltsstelle
        '
        Me.cBrowseHaushaltsstelle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cBrowseHaushaltsstelle.Location = New System.Drawing.Point(3, 3)
        Me.cBrowseHaushaltsstelle.Name = "cBrowseHaushaltsstelle"
        Me.cBrowseHaushaltsstelle.Size = New System.Drawing.Size(24, 24)
        Me.cBrowseHaushaltsstelle.TabIndex = 0
        Me.cBrowseHaushaltsstelle.Text = "..."
        Me.CToolTip.SetToolTip(Me.cBrowseHaushaltsstelle, "Haushaltsstelle aufrufen")
        '
        'CTableLayoutPanelFilter
        '
        Me.CTableLayoutPanelFilter.AutoSize = True
        Me.CTableLayoutPanelFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CTableLayoutPanelFilter.ColumnCount = 14
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableKostentraeger, 7, 4)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableKostenstelle, 5, 4)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cTotalsStyle, 12, 0)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label1, 0, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cPlanvariantenBezeichnungen, 0, 6)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterSelection, 11, 0)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableSachbuchteil, 1, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterSachbuchteil, 1, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label2, 2, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label6, 2, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableGliederung, 3, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cRechtstraegerBezeichnung, 0, 0)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterBewirtschafter, 10, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterGliederung, 3, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.FullSelectLabel2, 10, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label3, 4, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterUnterkonto, 9, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label7, 4, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableUnterkonto, 9, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label9, 8, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableObjekt, 5, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterGruppierung, 7, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label5, 8, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterObjekt, 5, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label8, 6, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label4, 6, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableGruppierung, 7, 1)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label11, 0, 2)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label10, 0, 4)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label13, 4, 4)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cAvailableOrganisatorischeEinheit, 1, 4)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label16, 6, 4)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label17, 6, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cReconnectToDatabase, 12, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterKostenstelle, 5, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterKostentraeger, 7, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label12, 9, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.CFontSize, 10, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cNegativeFilterSachbuchteil, 1, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label14, 0, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label15, 2, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cNegativeFilterGliederung, 3, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label18, 4, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cNegativeFilterObjekt, 5, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label19, 6, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cNegativeFilterGruppierung, 7, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label20, 8, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cNegativeFilterUnterkonto, 9, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cNegativeFilterBewirtschafter, 10, 3)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cComments, 0, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.cFilterVerursachendeOENummer, 3, 5)
        Me.CTableLayoutPanelFilter.Controls.Add(Me.Label21, 1, 5)
        Me.CTableLayoutPanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.CTableLayoutPanelFilter.Location = New System.Drawing.Point(24, 0)
        Me.CTableLayoutPanelFilter.Name = "CTableLayoutPanelFilter"
        Me.CTableLayoutPanelFilter.RowCount = 7
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.CTableLayoutPanelFilter.Size = New System.Drawing.Size(927, 199)
        Me.CTableLayoutPanelFilter.TabIndex = 0
        '
        'cAvailableKostentraeger
        '
        Me.cAvailableKostentraeger.AutoSize = True
        Me.cAvailableKostentraeger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableKostentraeger.Location = New System.Drawing.Point(410, 83)
        Me.cAvailableKostentraeger.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.cAvailableKostentraeger.Name = "cAvailableKostentraeger"
        Me.cAvailableKostentraeger.Size = New System.Drawing.Size(146, 18)
        Me.cAvailableKostentraeger.TabIndex = 39
        Me.cAvailableKostentraeger.Text = "????"
        Me.cAvailableKostentraeger.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cAvailableKostenstelle
        '
        Me.cAvailableKostenstelle.AutoSize = True
        Me.cAvailableKostenstelle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableKostenstelle.Location = New System.Drawing.Point(263, 83)
        Me.cAvailableKostenstelle.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.cAvailableKostenstelle.Name = "cAvailableKostenstelle"
        Me.cAvailableKostenstelle.Size = New System.Drawing.Size(125, 18)
        Me.cAvailableKostenstelle.TabIndex = 37
        Me.cAvailableKostenstelle.Text = "??"
        Me.cAvailableKostenstelle.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Location = New System.Drawing.Point(3, 83)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(118, 18)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "OE-Kst-Ktr:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(247, 83)
        Me.Label13.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(10, 18)
        Me.Label13.TabIndex = 36
        Me.Label13.Text = "-"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cAvailableOrganisatorischeEinheit
        '
        Me.cAvailableOrganisatorischeEinheit.AutoSize = True
        Me.CTableLayoutPanelFilter.SetColumnSpan(Me.cAvailableOrganisatorischeEinheit, 3)
        Me.cAvailableOrganisatorischeEinheit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cAvailableOrganisatorischeEinheit.Location = New System.Drawing.Point(127, 83)
        Me.cAvailableOrganisatorischeEinheit.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.cAvailableOrganisatorischeEinheit.Name = "cAvailableOrganisatorischeEinheit"
        Me.cAvailableOrganisatorischeEinheit.Size = New System.Drawing.Size(114, 18)
        Me.cAvailableOrganisatorischeEinheit.TabIndex = 35
        Me.cAvailableOrganisatorischeEinheit.Text = "*"
        Me.cAvailableOrganisatorischeEinheit.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label16.Location = New System.Drawing.Point(394, 83)
        Me.Label16.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(10, 18)
        Me.Label16.TabIndex = 38
        Me.Label16.Text = "-"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(394, 109)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(10, 70)
        Me.Label17.TabIndex = 44
        Me.Label17.Text = "-"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cFilterKostenstelle
        '
        Me.cFilterKostenstelle.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterKostenstelle.Location = New System.Drawing.Point(263, 112)
        Me.cFilterKostenstelle.MaxLength = 30
        Me.cFilterKostenstelle.Name = "cFilterKostenstelle"
        Me.cFilterKostenstelle.Size = New System.Drawing.Size(32, 20)
        Me.cFilterKostenstelle.TabIndex = 43
        Me.cFilterKostenstelle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterKostenstelle, "nach mehreren Nummern filtern mit ;")
        Me.cFilterKostenstelle.ValidCharacters = "0123456789?;"
        '
        'cFilterKostentraeger
        '
        Me.cFilterKostentraeger.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterKostentraeger.Location = New System.Drawing.Point(410, 112)
        Me.cFilterKostentraeger.MaxLength = 30
        Me.cFilterKostentraeger.Name = "cFilterKostentraeger"
        Me.cFilterKostentraeger.Size = New System.Drawing.Size(48, 20)
        Me.cFilterKostentraeger.TabIndex = 45
        Me.cFilterKostentraeger.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cFilterKostentraeger, "nach mehreren Nummern filtern mit ;")
        Me.cFilterKostentraeger.ValidCharacters = "0123456789?;"
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(620, 116)
        Me.Label12.Margin = New System.Windows.Forms.Padding(3, 7, 3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(40, 13)
        Me.Label12.TabIndex = 46
        Me.Label12.Text = "Schrift:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CFontSize
        '
        Me.CFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CFontSize.FormattingEnabled = True
        Me.CFontSize.Location = New System.Drawing.Point(666, 112)
        Me.CFontSize.Name = "CFontSize"
        Me.CFontSize.Size = New System.Drawing.Size(64, 21)
        Me.CFontSize.TabIndex = 47
        '
        'cNegativeFilterSachbuchteil
        '
        Me.cNegativeFilterSachbuchteil.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cNegativeFilterSachbuchteil.Location = New System.Drawing.Point(127, 59)
        Me.cNegativeFilterSachbuchteil.MaxLength = 30
        Me.cNegativeFilterSachbuchteil.Name = "cNegativeFilterSachbuchteil"
        Me.cNegativeFilterSachbuchteil.Size = New System.Drawing.Size(32, 20)
        Me.cNegativeFilterSachbuchteil.TabIndex = 24
        Me.cNegativeFilterSachbuchteil.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cNegativeFilterSachbuchteil, "nach mehreren Nummern filtern mit ;")
        Me.cNegativeFilterSachbuchteil.ValidCharacters = "0123456789?;"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(3, 56)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(118, 27)
        Me.Label14.TabIndex = 23
        Me.Label14.Text = "Außer:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label15.Location = New System.Drawing.Point(167, 56)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(10, 27)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "."
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cNegativeFilterGliederung
        '
        Me.cNegativeFilterGliederung.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cNegativeFilterGliederung.Location = New System.Drawing.Point(183, 59)
        Me.cNegativeFilterGliederung.MaxLength = 30
        Me.cNegativeFilterGliederung.Name = "cNegativeFilterGliederung"
        Me.cNegativeFilterGliederung.Size = New System.Drawing.Size(48, 20)
        Me.cNegativeFilterGliederung.TabIndex = 26
        Me.cNegativeFilterGliederung.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cNegativeFilterGliederung, "nach mehreren Nummern filtern mit ;")
        Me.cNegativeFilterGliederung.ValidCharacters = "0123456789?;"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label18.Location = New System.Drawing.Point(247, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(10, 27)
        Me.Label18.TabIndex = 27
        Me.Label18.Text = "."
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cNegativeFilterObjekt
        '
        Me.cNegativeFilterObjekt.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cNegativeFilterObjekt.Location = New System.Drawing.Point(263, 59)
        Me.cNegativeFilterObjekt.MaxLength = 30
        Me.cNegativeFilterObjekt.Name = "cNegativeFilterObjekt"
        Me.cNegativeFilterObjekt.Size = New System.Drawing.Size(32, 20)
        Me.cNegativeFilterObjekt.TabIndex = 28
        Me.cNegativeFilterObjekt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cNegativeFilterObjekt, "nach mehreren Nummern filtern mit ;")
        Me.cNegativeFilterObjekt.ValidCharacters = "0123456789?;"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label19.Location = New System.Drawing.Point(394, 56)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(10, 27)
        Me.Label19.TabIndex = 29
        Me.Label19.Text = "."
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cNegativeFilterGruppierung
        '
        Me.cNegativeFilterGruppierung.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cNegativeFilterGruppierung.Location = New System.Drawing.Point(410, 59)
        Me.cNegativeFilterGruppierung.MaxLength = 30
        Me.cNegativeFilterGruppierung.Name = "cNegativeFilterGruppierung"
        Me.cNegativeFilterGruppierung.Size = New System.Drawing.Size(48, 20)
        Me.cNegativeFilterGruppierung.TabIndex = 30
        Me.cNegativeFilterGruppierung.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cNegativeFilterGruppierung, "nach mehreren Nummern filtern mit ;")
        Me.cNegativeFilterGruppierung.ValidCharacters = "0123456789?;"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Location = New System.Drawing.Point(562, 56)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(10, 27)
        Me.Label20.TabIndex = 31
        Me.Label20.Text = "."
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cNegativeFilterUnterkonto
        '
        Me.cNegativeFilterUnterkonto.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cNegativeFilterUnterkonto.Location = New System.Drawing.Point(578, 59)
        Me.cNegativeFilterUnterkonto.MaxLength = 30
        Me.cNegativeFilterUnterkonto.Name = "cNegativeFilterUnterkonto"
        Me.cNegativeFilterUnterkonto.Size = New System.Drawing.Size(64, 20)
        Me.cNegativeFilterUnterkonto.TabIndex = 32
        Me.cNegativeFilterUnterkonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CToolTip.SetToolTip(Me.cNegativeFilterUnterkonto, "nach mehreren Nummern filtern mit ;")
        Me.cNegativeFilterUnterkonto.ValidCharacters = "0123456789?;"
        '
        'cNegativeFilterBewirtschafter
        '
        Me.cNegativeFilterBewirtschafter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cNegativeFilterBewirtschafter.Location = New System.Drawing.Point(666, 59)
        Me.cNegativeFilterBewirtschafter.Name = "cNegativeFilterBewirtschafter"
        Me.cNegativeFilterBewirtschafter.Size = New System.Drawing.Size(112, 21)
        Me.cNegativeFilterBewirtschafter.TabIndex = 33
        '
        'cComments
        '
        Me.cComments.AutoSize = True
        Me.cComments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cComments.Location = New System.Drawing.Point(3, 112)
        Me.cComments.Name = "cComments"
        Me.cComments.Size = New System.Drawing.Size(118, 64)
        Me.cComments.TabIndex = 40
        Me.cComments.Text = "Hinweise..."
        Me.cComments.UseVisualStyleBackColor = True
        '
        'cFilterVerursachendeOENummer
        '
        Me.cFilterVerursachendeOENummer.FillCharacter = Global.Microsoft.VisualBasic.ChrW(0)
        Me.cFilterVerursachendeOENummer.Location = New System.Drawing.Point(183, 112)
        Me.cFilterVerursachendeOENummer.Name = "cFilterVerursachendeOENummer"
        Me.cFilterVerursachendeOENummer.Size = New System.Drawing.Size(48, 20)
        Me.cFilterVerursachendeOENummer.TabIndex = 42
        Me.cFilterVerursachendeOENummer.ValidCharacters = "0123456789."
        '
        'Label21
        '
        Me.Label21.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label21.AutoSize = True
        Me.CTableLayoutPanelFilter.SetColumnSpan(Me.Label21, 2)
        Me.Label21.Location = New System.Drawing.Point(139, 116)
        Me.Label21.Margin = New System.Windows.Forms.Padding(3, 7, 3, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(38, 13)
        Me.Label21.TabIndex = 41
        Me.Label21.Text = "V. OE:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CCopy
        '
        Me.CCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCopy.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CCopy.Location = New System.Drawing.Point(3, 33)
        Me.CCopy.Name = "CCopy"
        Me.CCopy.Size = New System.Drawing.Size(24, 24)
        Me.CCopy.TabIndex = 1
        Me.CCopy.Text = Global.Microsoft.VisualBasic.ChrW(&HF034)
        Me.CToolTip.SetToolTip(Me.CCopy, "Alle Daten in die Zwischenablage kopieren")
        Me.CCopy.UseVisualStyleBackColor = True
        '
        'cPrint
        '
        Me.cPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cPrint.Font = New System.Drawing.Font("Wingdings 2", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.cPrint.Location = New System.Drawing.Point(3, 63)
        Me.cPrint.Name = "cPrint"
        Me.cPrint.Size = New System.Drawing.Size(24, 24)
        Me.cPrint.TabIndex = 2
        Me.cPrint.Text = Global.Microsoft.VisualBasic.ChrW(&HF02F)
        Me.CToolTip.SetToolTip(Me.cPrint, "Druckvorschau")
        Me.cPrint.UseVisualStyleBackColor = True
        '
        'CCalculate
        '
        Me.CCalculate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCalculate.Location = New System.Drawing.Point(3, 123)
        Me.CCalculate.Name = "CCalculate"
        Me.CCalculate.Size = New System.Drawing.Size(24, 24)
        Me.CCalculate.TabIndex = 4
        Me.CCalculate.Text = "%"
        Me.CToolTip.SetToolTip(Me.CCalculate, "Ansätze prozentual erhöhen")
        Me.CCalculate.UseVisualStyleBackColor = True
        '
        'CCopyValue
        '
        Me.CCopyValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCopyValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CCopyValue.Location = New System.Drawing.Point(3, 93)
        Me.CCopyValue.Name = "CCopyValue"
        Me.CCopyValue.Size = New System.Drawing.Size(24, 24)
        Me.CCopyValue.TabIndex = 3
        Me.CCopyValue.Text = "→ _ _ _ _ &k"
        Me.CCopyValue.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CToolTip.SetToolTip(Me.CCopyValue, "Ansatz vom ersten aufs zweite zu planende Jahre kopieren (Alt+k)")
        Me.CCopyValue.UseVisualStyleBackColor = True
        '
        'CCopyErlaeuterungenCurrent
        '
        Me.CCopyErlaeuterungenCurrent.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCopyErlaeuterungenCurrent.AutoSize = True
        Me.CCopyErlaeuterungenCurrent.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CCopyErlaeuterungenCurrent.Location = New System.Drawing.Point(3, 3)
        Me.CCopyErlaeuterungenCurrent.Name = "CCopyErlaeuterungenCurrent"
        Me.CCopyErlaeuterungenCurrent.Size = New System.Drawing.Size(29, 23)
        Me.CCopyErlaeuterungenCurrent.TabIndex = 0
        Me.CCopyErlaeuterungenCurrent.Text = ">"
        Me.CToolTip.SetToolTip(Me.CCopyErlaeuterungenCurrent, "Kopiert die jüngsten Erläuterungen der aktuellen Haushaltsstelle ins erste Planun" &
        "gsjahr")
        Me.CCopyErlaeuterungenCurrent.UseVisualStyleBackColor = True
        '
        'CCopyErlaeuterungenAllVisible
        '
        Me.CCopyErlaeuterungenAllVisible.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCopyErlaeuterungenAllVisible.AutoSize = True
        Me.CCopyErlaeuterungenAllVisible.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CCopyErlaeuterungenAllVisible.Location = New System.Drawing.Point(3, 32)
        Me.CCopyErlaeuterungenAllVisible.Name = "CCopyErlaeuterungenAllVisible"
        Me.CCopyErlaeuterungenAllVisible.Size = New System.Drawing.Size(29, 23)
        Me.CCopyErlaeuterungenAllVisible.TabIndex = 1
        Me.CCopyErlaeuterungenAllVisible.Text = ">>"
        Me.CToolTip.SetToolTip(Me.CCopyErlaeuterungenAllVisible, "Kopiert die jüngsten Erläuterungen aller gefiltert sichtbaren Haushaltsstellen in" &
        "s erste Planungsjahr")
        Me.CCopyErlaeuterungenAllVisible.UseVisualStyleBackColor = True
        '
        'cTotalsGrid
        '
        Me.cTotalsGrid.AllowUserToAddRows = False
        Me.cTotalsGrid.AllowUserToDeleteRows = False
        Me.cTotalsGrid.AllowUserToResizeColumns = False
        Me.cTotalsGrid.AllowUserToResizeRows = False
        Me.cTotalsGrid.AutoGenerateColumns = False
        Me.cTotalsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.cTotalsGrid.BackgroundColor = System.Drawing.SystemColors.Control
        Me.cTotalsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.cTotalsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.cTotalsGrid.ColumnHeadersVisible = False
        Me.cTotalsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SumText, Me.SumAnsatz0, Me.SumErgebnis0, Me.SumAnsatz1, Me.SumErgebnis1, Me.SumAnsatz2, Me.SumAnsatz3})
        Me.cTotalsGrid.DataMember = "Total"
        Me.cTotalsGrid.DataSource = Me.SumData
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.cTotalsGrid.DefaultCellStyle = DataGridViewCellStyle3
        Me.cTotalsGrid.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cTotalsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.cTotalsGrid.Enabled = False
        Me.cTotalsGrid.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cTotalsGrid.Location = New System.Drawing.Point(24, 516)
        Me.cTotalsGrid.MultiSelect = False
        Me.cTotalsGrid.Name = "cTotalsGrid"
        Me.cTotalsGrid.ReadOnly = True
        Me.cTotalsGrid.RowTemplate.Height = 24
        Me.cTotalsGrid.ShowRowErrors = False
        Me.cTotalsGrid.Size = New System.Drawing.Size(927, 100)
        Me.cTotalsGrid.TabIndex = 3
        '
        'SumText
        '
        Me.SumText.DataPropertyName = "Text"
        Me.SumText.HeaderText = "Text"
        Me.SumText.Name = "SumText"
        Me.SumText.ReadOnly = True
        '
        'SumAnsatz0
        '
        Me.SumAnsatz0.DataPropertyName = "Ansatz0"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "N0"
        Me.SumAnsatz0.DefaultCellStyle = DataGridViewCellStyle4
        Me.SumAnsatz0.HeaderText = "Ansatz0"
        Me.SumAnsatz0.Name = "SumAnsatz0"
        Me.SumAnsatz0.ReadOnly = True
        '
        'SumErgebnis0
        '
        Me.SumErgebnis0.DataPropertyName = "Ergebnis0"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.Format = "N2"
        Me.SumErgebnis0.DefaultCellStyle = DataGridViewCellStyle5
        Me.SumErgebnis0.HeaderText = "Ergebnis0"
        Me.SumErgebnis0.Name = "SumErgebnis0"
        Me.SumErgebnis0.ReadOnly = True
        '
        'SumAnsatz1
        '
        Me.SumAnsatz1.DataPropertyName = "Ansatz1"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N0"
        Me.SumAnsatz1.DefaultCellStyle = DataGridViewCellStyle6
        Me.SumAnsatz1.HeaderText = "Ansatz1"
        Me.SumAnsatz1.Name = "SumAnsatz1"
        Me.SumAnsatz1.ReadOnly = True
        '
        'SumErgebnis1
        '
        Me.SumErgebnis1.DataPropertyName = "Ergebnis1"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Format = "N2"
        Me.SumErgebnis1.DefaultCellStyle = DataGridViewCellStyle7
        Me.SumErgebnis1.HeaderText = "Ergebnis1"
        Me.SumErgebnis1.Name = "SumErgebnis1"
        Me.SumErgebnis1.ReadOnly = True
        '
        'SumAnsatz2
        '
        Me.SumAnsatz2.DataPropertyName = "Ansatz2"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "N0"
        Me.SumAnsatz2.DefaultCellStyle = DataGridViewCellStyle8
        Me.SumAnsatz2.HeaderText = "Ansatz2"
        Me.SumAnsatz2.Name = "SumAnsatz2"
        Me.SumAnsatz2.ReadOnly = True
        '
        'SumAnsatz3
        '
        Me.SumAnsatz3.DataPropertyName = "Ansatz3"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N0"
        Me.SumAnsatz3.DefaultCellStyle = DataGridViewCellStyle9
        Me.SumAnsatz3.HeaderText = "Ansatz3"
        Me.SumAnsatz3.Name = "SumAnsatz3"
        Me.SumAnsatz3.ReadOnly = True
        '
        'SumData
        '
        Me.SumData.DataSetName = "AnsatzerfassungSumDataSet"
        Me.SumData.Locale = New System.Globalization.CultureInfo("en-US")
        Me.SumData.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'StyleText
        '
        Me.StyleText.DataPropertyName = "Text"
        Me.StyleText.Name = "StyleText"
        Me.StyleText.Width = 75
        '
        'StyleAnsatz0
        '
        Me.StyleAnsatz0.DataPropertyName = "Ansatz0"
        Me.StyleAnsatz0.Name = "StyleAnsatz0"
        Me.StyleAnsatz0.Width = 75
        '
        'StyleErgebnis0
        '
        Me.StyleErgebnis0.DataPropertyName = "Ergebnis0"
        Me.StyleErgebnis0.Name = "StyleErgebnis0"
        Me.StyleErgebnis0.Width = 75
        '
        'StyleAnsatz1
        '
        Me.StyleAnsatz1.DataPropertyName = "Ansatz1"
        Me.StyleAnsatz1.Name = "StyleAnsatz1"
        Me.StyleAnsatz1.Width = 75
        '
        'StyleErgebnis1
        '
        Me.StyleErgebnis1.DataPropertyName = "Ergebnis1"
        Me.StyleErgebnis1.Name = "StyleErgebnis1"
        Me.StyleErgebnis1.Width = 75
        '
        'StyleAnsatz2
        '
        Me.StyleAnsatz2.DataPropertyName = "Ansatz2"
        Me.StyleAnsatz2.Name = "StyleAnsatz2"
        Me.StyleAnsatz2.Width = 75
        '
        'StyleAnsatz3
        '
        Me.StyleAnsatz3.DataPropertyName = "Ansatz3"
        Me.StyleAnsatz3.Name = "StyleAnsatz3"
        Me.StyleAnsatz3.Width = 75
        '
        'CErlaeuterungenPanel
        '
        Me.CErlaeuterungenPanel.ColumnCount = 5
        Me.CErlaeuterungenPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.CErlaeuterungenPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.CErlaeuterungenPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CErlaeuterungenPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.CErlaeuterungenPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.CErlaeuterungenPanel.Controls.Add(Me.ErlaeuterungYear0Label, 0, 0)
        Me.CErlaeuterungenPanel.Controls.Add(Me.ErlaeuterungYear1Label, 1, 0)
        Me.CErlaeuterungenPanel.Controls.Add(Me.ErlaeuterungYear2Label, 3, 0)
        Me.CErlaeuterungenPanel.Controls.Add(Me.ErlaeuterungYear3Label, 4, 0)
        Me.CErlaeuterungenPanel.Controls.Add(Me.CErlaeuterung0, 0, 1)
        Me.CErlaeuterungenPanel.Controls.Add(Me.CErlaeuterung1, 1, 1)
        Me.CErlaeuterungenPanel.Controls.Add(Me.CErlaeuterung2, 3, 1)
        Me.CErlaeuterungenPanel.Controls.Add(Me.CErlaeuterung3, 4, 1)
        Me.CErlaeuterungenPanel.Controls.Add(Me.FlowLayoutPanel1, 2, 1)
        Me.CErlaeuterungenPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CErlaeuterungenPanel.Location = New System.Drawing.Point(24, 416)
        Me.CErlaeuterungenPanel.Name = "CErlaeuterungenPanel"
        Me.CErlaeuterungenPanel.RowCount = 2
        Me.CErlaeuterungenPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CErlaeuterungenPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CErlaeuterungenPanel.Size = New System.Drawing.Size(927, 100)
        Me.CErlaeuterungenPanel.TabIndex = 2
        '
        'ErlaeuterungYear0Label
        '
        Me.ErlaeuterungYear0Label.AutoSize = True
        Me.ErlaeuterungYear0Label.Location = New System.Drawing.Point(3, 8)
        Me.ErlaeuterungYear0Label.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.ErlaeuterungYear0Label.Name = "ErlaeuterungYear0Label"
        Me.ErlaeuterungYear0Label.Size = New System.Drawing.Size(34, 13)
        Me.ErlaeuterungYear0Label.TabIndex = 0
        Me.ErlaeuterungYear0Label.Text = "0000:"
        '
        'ErlaeuterungYear1Label
        '
        Me.ErlaeuterungYear1Label.AutoSize = True
        Me.ErlaeuterungYear1Label.Location = New System.Drawing.Point(224, 8)
        Me.ErlaeuterungYear1Label.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.ErlaeuterungYear1Label.Name = "ErlaeuterungYear1Label"
        Me.ErlaeuterungYear1Label.Size = New System.Drawing.Size(34, 13)
        Me.ErlaeuterungYear1Label.TabIndex = 2
        Me.ErlaeuterungYear1Label.Text = "0001:"
        '
        'ErlaeuterungYear2Label
        '
        Me.ErlaeuterungYear2Label.AutoSize = True
        Me.ErlaeuterungYear2Label.Location = New System.Drawing.Point(486, 8)
        Me.ErlaeuterungYear2Label.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.ErlaeuterungYear2Label.Name = "ErlaeuterungYear2Label"
        Me.ErlaeuterungYear2Label.Size = New System.Drawing.Size(34, 13)
        Me.ErlaeuterungYear2Label.TabIndex = 5
        Me.ErlaeuterungYear2Label.Text = "0002:"
        '
        'ErlaeuterungYear3Label
        '
        Me.ErlaeuterungYear3Label.AutoSize = True
        Me.ErlaeuterungYear3Label.Location = New System.Drawing.Point(707, 8)
        Me.ErlaeuterungYear3Label.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.ErlaeuterungYear3Label.Name = "ErlaeuterungYear3Label"
        Me.ErlaeuterungYear3Label.Size = New System.Drawing.Size(34, 13)
        Me.ErlaeuterungYear3Label.TabIndex = 7
        Me.ErlaeuterungYear3Label.Text = "0003:"
        '
        'CErlaeuterung0
        '
        Me.CErlaeuterung0.AcceptsReturn = True
        Me.CErlaeuterung0.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MainView, "Erlaeuterung0", True))
        Me.CErlaeuterung0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CErlaeuterung0.Location = New System.Drawing.Point(3, 24)
        Me.CErlaeuterung0.Multiline = True
        Me.CErlaeuterung0.Name = "CErlaeuterung0"
        Me.CErlaeuterung0.ReadOnly = True
        Me.CErlaeuterung0.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CErlaeuterung0.Size = New System.Drawing.Size(215, 73)
        Me.CErlaeuterung0.TabIndex = 1
        '
        'CErlaeuterung1
        '
        Me.CErlaeuterung1.AcceptsReturn = True
        Me.CErlaeuterung1.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MainView, "Erlaeuterung1", True))
        Me.CErlaeuterung1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CErlaeuterung1.Location = New System.Drawing.Point(224, 24)
        Me.CErlaeuterung1.Multiline = True
        Me.CErlaeuterung1.Name = "CErlaeuterung1"
        Me.CErlaeuterung1.ReadOnly = True
        Me.CErlaeuterung1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CErlaeuterung1.Size = New System.Drawing.Size(215, 73)
        Me.CErlaeuterung1.TabIndex = 3
        '
        'CErlaeuterung2
        '
        Me.CErlaeuterung2.AcceptsReturn = True
        Me.CErlaeuterung2.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MainView, "Erlaeuterung2", True))
        Me.CErlaeuterung2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CErlaeuterung2.Location = New System.Drawing.Point(486, 24)
        Me.CErlaeuterung2.Multiline = True
        Me.CErlaeuterung2.Name = "CErlaeuterung2"
        Me.CErlaeuterung2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CErlaeuterung2.Size = New System.Drawing.Size(215, 73)
        Me.CErlaeuterung2.TabIndex = 6
        '
        'CErlaeuterung3
        '
        Me.CErlaeuterung3.AcceptsReturn = True
        Me.CErlaeuterung3.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.MainView, "Erlaeuterung3", True))
        Me.CErlaeuterung3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CErlaeuterung3.Location = New System.Drawing.Point(707, 24)
        Me.CErlaeuterung3.Multiline = True
        Me.CErlaeuterung3.Name = "CErlaeuterung3"
        Me.CErlaeuterung3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CErlaeuterung3.Size = New System.Drawing.Size(217, 73)
        Me.CErlaeuterung3.TabIndex = 8
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.CCopyErlaeuterungenCurrent)
        Me.FlowLayoutPanel1.Controls.Add(Me.CCopyErlaeuterungenAllVisible)
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(445, 31)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(35, 58)
        Me.FlowLayoutPanel1.TabIndex = 4
        '
        'CGridDataButtons
        '
        Me.CGridDataButtons.ColumnCount = 2
        Me.CGridDataButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CGridDataButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CGridDataButtons.Controls.Add(Me.cMainGrid, 0, 0)
        Me.CGridDataButtons.Controls.Add(Me.CButtonFlowLayoutPanel, 1, 0)
        Me.CGridDataButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CGridDataButtons.Location = New System.Drawing.Point(24, 199)
        Me.CGridDataButtons.Name = "CGridDataButtons"
        Me.CGridDataButtons.RowCount = 1
        Me.CGridDataButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CGridDataButtons.Size = New System.Drawing.Size(927, 217)
        Me.CGridDataButtons.TabIndex = 1
        '
        'CButtonFlowLayoutPanel
        '
        Me.CButtonFlowLayoutPanel.AutoSize = True
        Me.CButtonFlowLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CButtonFlowLayoutPanel.Controls.Add(Me.cBrowseHaushaltsstelle)
        Me.CButtonFlowLayoutPanel.Controls.Add(Me.CCopy)
        Me.CButtonFlowLayoutPanel.Controls.Add(Me.cPrint)
        Me.CButtonFlowLayoutPanel.Controls.Add(Me.CCopyValue)
        Me.CButtonFlowLayoutPanel.Controls.Add(Me.CCalculate)
        Me.CButtonFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CButtonFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.CButtonFlowLayoutPanel.Location = New System.Drawing.Point(894, 3)
        Me.CButtonFlowLayoutPanel.Name = "CButtonFlowLayoutPanel"
        Me.CButtonFlowLayoutPanel.Size = New System.Drawing.Size(30, 211)
        Me.CButtonFlowLayoutPanel.TabIndex = 1
        '
        'AnsatzerfassungControl
        '
        Me.Controls.Add(Me.CGridDataButtons)
        Me.Controls.Add(Me.CTableLayoutPanelFilter)
        Me.Controls.Add(Me.CErlaeuterungenPanel)
        Me.Controls.Add(Me.cTotalsGrid)
        Me.Controls.Add(Me.cNavigator)
        Me.Controls.Add(Me.cRowMarker)
        Me.Name = "AnsatzerfassungControl"
        Me.Size = New System.Drawing.Size(951, 640)
        CType(Me.cMainGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MainView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BaseData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cFilterSelection.ResumeLayout(False)
        Me.cFilterSelection.PerformLayout()
        Me.cTotalsStyle.ResumeLayout(False)
        Me.cTotalsStyle.PerformLayout()
        Me.CTableLayoutPanelFilter.ResumeLayout(False)
        Me.CTableLayoutPanelFilter.PerformLayout()
        CType(Me.cTotalsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SumData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CErlaeuterungenPanel.ResumeLayout(False)
        Me.CErlaeuterungenPanel.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.CGridDataButtons.ResumeLayout(False)
        Me.CGridDataButtons.PerformLayout()
        Me.CButtonFlowLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
