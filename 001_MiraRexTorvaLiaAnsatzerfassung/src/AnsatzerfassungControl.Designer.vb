Imports MiraRex.WinForms.Controls

Partial Class AnsatzerfassungControl
    Inherits System.Windows.Forms.UserControl
    Implements MiraRex.ApplicationCreator.WinForms.IDataDocument

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            If Me.myGridFontsByFontPoints IsNot Nothing Then
                For Each fontSize As Integer In Me.myGridFontsByFontPoints.Keys
                    Me.myGridFontsByFontPoints.Item(fontSize).Dispose()
                Next
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ColumnHaushaltsstelle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnBezeichnung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnAnsatz0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnErgebnis0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnAnsatz1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnErgebnis1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnAnsatz2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnAnsatz3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cMainGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MainView As System.Data.DataView
    Friend WithEvents BaseData As MiraRex.TorvaLia.Ansatzerfassung.AnsatzerfassungDataSet
    Friend WithEvents cTotalsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents cFilterSelection As System.Windows.Forms.GroupBox
    Friend WithEvents cFilterAll As System.Windows.Forms.RadioButton
    Friend WithEvents cFilterChanged As System.Windows.Forms.RadioButton
    Friend WithEvents cFilterOpen As System.Windows.Forms.RadioButton
    Friend WithEvents cRowMarker As MiraRex.WinForms.Controls.RowMarker
    Friend WithEvents cNavigator As MiraRex.WinForms.Controls.RowNavigator
    Friend WithEvents SumData As MiraRex.TorvaLia.Ansatzerfassung.AnsatzerfassungSumDataSet
    Friend WithEvents StyleText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StyleAnsatz0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StyleErgebnis0 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StyleAnsatz1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StyleErgebnis1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StyleAnsatz2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StyleAnsatz3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnBewirtschafter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cAvailableSachbuchteil As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cAvailableGliederung As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cAvailableObjekt As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cAvailableGruppierung As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cAvailableUnterkonto As System.Windows.Forms.Label
    Friend WithEvents cFilterSachbuchteil As RestrictedTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cFilterGliederung As RestrictedTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cFilterObjekt As RestrictedTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cFilterGruppierung As RestrictedTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cFilterUnterkonto As RestrictedTextBox
    Friend WithEvents FullSelectLabel2 As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents cFilterBewirtschafter As System.Windows.Forms.ComboBox
    Friend WithEvents cRechtstraegerBezeichnung As System.Windows.Forms.Label
    Friend WithEvents cPlanvariantenBezeichnungen As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cTotalFilteredOnly As System.Windows.Forms.RadioButton
    Friend WithEvents cTotalAll As System.Windows.Forms.RadioButton
    Friend WithEvents cReconnectToDatabase As System.Windows.Forms.Button
    Friend WithEvents cBrowseHaushaltsstelle As System.Windows.Forms.Button
    Friend WithEvents cTotalsStyle As System.Windows.Forms.GroupBox
    Friend WithEvents CTableLayoutPanelFilter As TableLayoutPanel
    Friend WithEvents Label10 As Label
    Friend WithEvents cAvailableKostenstelle As Label
    Friend WithEvents cFilterKostenstelle As RestrictedTextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents cAvailableOrganisatorischeEinheit As Label
    Friend WithEvents cFilterKostentraeger As RestrictedTextBox
    Friend WithEvents cAvailableKostentraeger As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents CFontSize As ComboBox
    Friend WithEvents CToolTip As ToolTip
    Friend WithEvents CCopy As Button
    Friend WithEvents SumText As DataGridViewTextBoxColumn
    Friend WithEvents SumAnsatz0 As DataGridViewTextBoxColumn
    Friend WithEvents SumErgebnis0 As DataGridViewTextBoxColumn
    Friend WithEvents SumAnsatz1 As DataGridViewTextBoxColumn
    Friend WithEvents SumErgebnis1 As DataGridViewTextBoxColumn
    Friend WithEvents SumAnsatz2 As DataGridViewTextBoxColumn
    Friend WithEvents SumAnsatz3 As DataGridViewTextBoxColumn
    Friend WithEvents cIncludeSubtotalRows As CheckBox
    Friend WithEvents cPrint As Button
    Friend WithEvents CCalculate As Button
    Friend WithEvents cNegativeFilterSachbuchteil As RestrictedTextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents cNegativeFilterGliederung As RestrictedTextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents cNegativeFilterObjekt As RestrictedTextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents cNegativeFilterGruppierung As RestrictedTextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents cNegativeFilterUnterkonto As RestrictedTextBox
    Friend WithEvents cNegativeFilterBewirtschafter As ComboBox
    Friend WithEvents cComments As Button
    Friend WithEvents cFilterVerursachendeOENummer As RestrictedTextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents CCopyValue As Button
    Friend WithEvents cFilterAnsatzSmallerErgebnis As CheckBox
    Friend WithEvents CErlaeuterungenPanel As TableLayoutPanel
    Friend WithEvents ErlaeuterungYear0Label As Label
    Friend WithEvents ErlaeuterungYear1Label As Label
    Friend WithEvents ErlaeuterungYear2Label As Label
    Friend WithEvents ErlaeuterungYear3Label As Label
    Friend WithEvents CErlaeuterung0 As TextBox
    Friend WithEvents CErlaeuterung1 As TextBox
    Friend WithEvents CErlaeuterung2 As TextBox
    Friend WithEvents CErlaeuterung3 As TextBox
    Friend WithEvents CCopyErlaeuterungenCurrent As Button
    Friend WithEvents CShowErlaeuterungen As CheckBox
    Friend WithEvents CGridDataButtons As TableLayoutPanel
    Friend WithEvents CButtonFlowLayoutPanel As FlowLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents CCopyErlaeuterungenAllVisible As Button
    Friend WithEvents HaushaltsstelleNummer As DataGridViewTextBoxColumn
    Friend WithEvents BewirtschafterNummer As DataGridViewTextBoxColumn
    Friend WithEvents VerursachendeOENummer As DataGridViewTextBoxColumn
    Friend WithEvents HaushaltsstelleBezeichnung As DataGridViewTextBoxColumn
    Friend WithEvents HatErlaeuterungen As DataGridViewTextBoxColumn
    Friend WithEvents Ansatz0 As DataGridViewTextBoxColumn
    Friend WithEvents Ergebnis0 As DataGridViewTextBoxColumn
    Friend WithEvents Ansatz1 As DataGridViewTextBoxColumn
    Friend WithEvents Ergebnis1 As DataGridViewTextBoxColumn
    Friend WithEvents Ansatz2 As DataGridViewTextBoxColumn
    Friend WithEvents Ansatz3 As DataGridViewTextBoxColumn
    Friend WithEvents cFilterNullRows As CheckBox

    Private Const FontSizeConfigurationKey As String = "AnsatzerfassungFontSizeIndex"
    Private Const MinFontSize As Integer = 6
    Private Const MaxFontSize As Integer = 24
    Private Const DefaultFontSize As Integer = 8

    Public Event AvailableCommandsChanged As EventHandler Implements MiraRex.ApplicationCreator.WinForms.IDataDocument.AvailableCommandsChanged
    Public Event BrowseHaushaltsstelle As EventHandler(Of BrowseHaushaltsstelleEventArgs)
    Public Event ReconnectToDatabase As EventHandler(Of ReconnectToDatabaseEventArgs)

    Private filteringActivated As Boolean
    Private defaultGroupBoxHeight As Integer
    Private computeTotalsDelayed As Boolean
    Private correctFocusDelayed As Boolean
    Private myGridFontsByFontPoints As New Dictionary(Of Integer, System.Drawing.Font)
    Private myIsRounding As Boolean
    Private myIsSumming As Boolean
    Private myIgnoreColumnChangedEvent As Boolean
End Class
