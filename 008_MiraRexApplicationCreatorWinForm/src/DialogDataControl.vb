' A user control that hosts a generated data-entry control for a field given by table name and
' field name, and passes the IDataControl members and events through to it. In design mode it
' shows only a label reading "Table.Field". At run time, Load looks the table up in the
' application description's database. It then either clones the named field with the IsNullable
' setting, or creates a one-to-many reference field to the table when the field name is empty.
' Each control creator is asked in turn until one yields a control, which is docked and kept as
' myRealControl. The template properties are read only in Load, so they must be set before the
' control loads.
Imports MiraRex.ApplicationCreator


Public Class DialogDataControl
	Inherits System.Windows.Forms.UserControl
	Implements IDataControl

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Private myDesignModeLabel As System.Windows.Forms.Label
	''' <summary>
	''' Only has an effect in design mode, because the label is created nowhere else; for example,
	''' table "Customer" and field "Name" display as "Customer.Name".
	''' </summary>
	Private Sub UpdateDesignModeLabel()
		If Not myDesignModeLabel Is Nothing Then
			myDesignModeLabel.Text = myTemplateTableName & "." & myTemplateFieldName
		End If
	End Sub

	Private Sub DialogDataControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Me.DesignMode = True Then
			myDesignModeLabel = New System.Windows.Forms.Label
			myDesignModeLabel.Dock = System.Windows.Forms.DockStyle.Fill
			Me.Controls.Add(myDesignModeLabel)
			UpdateDesignModeLabel()
			Return
		Else
			' An empty TemplateFieldName picks a reference to the table itself rather than one of
			' its columns.
			Dim templateTable As Table = DefaultObjects.ApplicationDescription.Database.Tables(myTemplateTableName)
			Dim templateField As Field
			If myTemplateFieldName.Length = 0 Then
				templateField = New FieldTypes.ReferenceField(templateTable, myIsNullable, FieldTypes.ReferenceField.ReferenceType.OneToMany, False)
			Else
				templateField = templateTable.Fields(myTemplateFieldName).Clone(myIsNullable)
			End If
			' The current Enabled state is handed to the creators, so NoEdit set before Load
			' reaches the generated control.
			Dim creatorInfo As ControlCreatorInfo = New ControlCreatorInfo(templateField, Me.Enabled, False)
			creatorInfo.Usage = ControlUsage.UnboundDialog
			' The first creator that fills creatorInfo.Control wins and later creators are not
			' asked; if none does, myRealControl stays Nothing and the property fallbacks below
			' apply.
			For Each creator As ControlCreatorBase In ApplicationCompleter.DefaultApplicationCompleter.ControlCreators
				creator.CreateControl(creatorInfo)
				If Not creatorInfo.Control Is Nothing Then
					creatorInfo.Control.Dock = System.Windows.Forms.DockStyle.Fill
					myRealControl = creatorInfo.Control
					Me.Controls.Add(creatorInfo.Control)
					Exit For
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Declared WithEvents so the inner control's events are re-raised with this control as sender.
	''' </summary>
	Private WithEvents myRealControl As IDataControl
	Private Sub myRealControl_ContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myRealControl.ContentChanged
		OnContentChanged(e)
	End Sub

	Private Sub myRealControl_DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myRealControl.DatabaseValueChanged
		OnDatabaseValueChanged(e)
	End Sub

	''' <summary>
	''' The setter maps Nothing to an empty string, so the Length check in Load never meets a null
	''' reference.
	''' </summary>
	Private myTemplateTableName As String = String.Empty
	Public Property TemplateTableName() As String
		Get
			Return (myTemplateTableName)
		End Get
		Set(ByVal Value As String)
			If Value Is Nothing Then
				myTemplateTableName = String.Empty
			Else
				myTemplateTableName = Value
			End If
			UpdateDesignModeLabel()
		End Set
	End Property

	Private myTemplateFieldName As String = String.Empty
	Public Property TemplateFieldName() As String
		Get
			Return (myTemplateFieldName)
		End Get
		Set(ByVal Value As String)
			If Value Is Nothing Then
				myTemplateFieldName = String.Empty
			Else
				myTemplateFieldName = Value
			End If
			UpdateDesignModeLabel()
		End Set
	End Property

	Private myIsNullable As Boolean
	Public Property IsNullable() As Boolean
		Get
			Return (myIsNullable)
		End Get
		Set(ByVal Value As Boolean)
			myIsNullable = Value
		End Set
	End Property

	Public Event ContentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.ContentChanged
	Protected Sub OnContentChanged(ByVal e As System.EventArgs)
		RaiseEvent ContentChanged(Me, e)
	End Sub

	''' <summary>
	''' Before a real control exists, this reads as DBNull.Value and assignments are dropped; Field
	''' behaves the same way with Nothing.
	''' </summary>
	Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
		Get
			If myRealControl Is Nothing Then
				Return (DBNull.Value)
			Else
				Return (myRealControl.DatabaseValue)
			End If
		End Get
		Set(ByVal Value As Object)
			If myRealControl Is Nothing Then
			Else
				myRealControl.DatabaseValue = Value
			End If
		End Set
	End Property

	Public Event DatabaseValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.DatabaseValueChanged
	Protected Sub OnDatabaseValueChanged(ByVal e As System.EventArgs)
		RaiseEvent DatabaseValueChanged(Me, e)
	End Sub

	Public Property Field() As Field Implements IDataControl.Field
		Get
			If myRealControl Is Nothing Then
				Return (Nothing)
			Else
				Return (myRealControl.Field)
			End If
		End Get
		Set(ByVal Value As Field)
			If myRealControl Is Nothing Then
			Else
				myRealControl.Field = Value
			End If
		End Set
	End Property

	''' <summary>
	''' NoEdit is the inverse of Enabled, and the event fires only on an actual flip; for example,
	''' NoEdit=True while Enabled is True disables the control and raises NoEditChanged, while
	''' NoEdit=False while Enabled is True does nothing.
	''' </summary>
	Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
		Get
			Return (Not Me.Enabled)
		End Get
		Set(ByVal Value As Boolean)
			If Me.Enabled = Value Then
				Me.Enabled = Not Value
				OnNoEditChanged()
			End If
		End Set
	End Property

	Public Event NoEditChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IDataControl.NoEditChanged
	Protected Sub OnNoEditChanged()
		RaiseEvent NoEditChanged(Me, System.EventArgs.Empty)
	End Sub


End Class
