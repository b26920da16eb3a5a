' A date/time editor for a database field that may hold no value, built from a checkbox
' (CHasValue) and a DateTimePicker. myHasValue records whether a value exists, and
' LayoutSubControls derives the visibility of both sub-controls from it and from myIsNullable.
' Each path that changes the value re-lays out the controls, then raises DatabaseValueChanged and
' ContentChanged. The attached DateTimeField sets the display format through Usage, and every date
' read or written is trimmed to that usage. NoEdit maps onto Enabled, so its change event comes
' from EnabledChanged.
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.FieldTypes.DateTimeField

Namespace DataControls
Public Class DataDateTimePicker
    Implements IDataControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub
    Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub
    Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

    Private myField As DateTimeField
    Private myUsage As DateTimeField.DateTimeUsage
    Private myIsNullable As Boolean
    Private myHasValue As Boolean

    ''' <summary>
    ''' The value trimmed to the field's usage; without a field it stays as it is.
    ''' </summary>
    Private Function TrimToFieldUsage(ByVal value As Date) As Date
        If myField Is Nothing Then Return value
        Return myField.TrimToUsage(value)
    End Function

    Private Sub LayoutSubControls()
        Me.SuspendLayout()
        Try
            ' The checkbox shows when the field is nullable or has no value yet, so a non-nullable
            ' control without a value still lets the user switch one on; once such a control has a
            ' value, only the picker is shown.
            If myIsNullable Or Not myHasValue Then
                CHasValue.Visible = True
                If myHasValue Then
                    CHasValue.Checked = True
                    CHasValue.Text = String.Empty
                    CDateTimePicker.Visible = True
                Else
                    CHasValue.Checked = False
                    CHasValue.Text = "(nicht angegeben)"
                    CDateTimePicker.Visible = False
                End If
            Else
                CHasValue.Visible = False
                CDateTimePicker.Visible = True
            End If

            ' The minimum height only ever grows here, to the tallest of the control and its two
            ' children.
            Dim MinHeight As Integer = Math.Max(Me.Height, Math.Max(CHasValue.Height, CDateTimePicker.Height))
            If Me.MinimumSize.Height < MinHeight Then
                Me.MinimumSize = New Drawing.Size(Me.MinimumSize.Width, MinHeight)
            End If
        Finally
            Me.ResumeLayout()
        End Try
    End Sub

    Private Sub CHasValue_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHasValue.CheckedChanged
        myHasValue = CHasValue.Checked
        LayoutSubControls()
        ' Only a check made while the checkbox or this control has focus moves focus to the picker
        ' and fills in the current time; a check made in code keeps the picker's previous date.
        If (CHasValue.Checked AndAlso (CHasValue.Focused OrElse Focused)) Then
            CDateTimePicker.Select()
            ' When the new date differs, this assignment raises the picker's ValueChanged, so the
            ' two events below may fire twice.
            CDateTimePicker.Value = TrimToFieldUsage(Date.Now())
        End If

        OnDatabaseValueChanged()
        OnContentChanged()
    End Sub

    Private Sub CDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CDateTimePicker.ValueChanged
        LayoutSubControls()
        OnDatabaseValueChanged()
        OnContentChanged()
    End Sub

    Private Sub DataDateTimePicker_EnabledChanged(sender As Object, e As EventArgs) Handles MyBase.EnabledChanged
        OnNoEditChanged()
    End Sub

    Public Property Usage As DateTimeField.DateTimeUsage
        Get
            Return myUsage
        End Get
        Set
            myUsage = value
            CDateTimePicker.Format = DateTimePickerFormat.Custom
            ' Format is set to Custom for every usage, but any usage outside these three cases
            ' keeps the previous CustomFormat.
            Select Case myUsage
                Case DateTimeUsage.DateOnly
                    CDateTimePicker.CustomFormat = "dd'.'MM'.'yyyy"
                Case DateTimeUsage.DateAndHourMinute
                    CDateTimePicker.CustomFormat = "dd'.'MM'.'yyyy HH':'mm"
                Case DateTimeUsage.DateAndTime
                    CDateTimePicker.CustomFormat = "dd'.'MM'.'yyyy HH':'mm':'ss"
            End Select
        End Set
    End Property

    Public Property IsNullable As Boolean
        Get
            Return myIsNullable
        End Get
        Set
            myIsNullable = value
            LayoutSubControls()
        End Set
    End Property

    Public Property MinDate As Date
        Get
            Return CDateTimePicker.MinDate
        End Get
        Set
            CDateTimePicker.MinDate = value
        End Set
    End Property

    Public Property MaxDate As Date
        Get
            Return CDateTimePicker.MaxDate
        End Get
        Set
            CDateTimePicker.MaxDate = value
        End Set
    End Property

    Public Property DatabaseValue As Object Implements IDataControl.DatabaseValue
        Get
            ' With no value the getter returns DBNull, and the picker's hidden date is ignored.
            If myHasValue Then
                Return TrimToFieldUsage(CDateTimePicker.Value)
            Else
                Return DBNull.Value
            End If
        End Get
        Set
            ' Nothing is handled exactly like DBNull.
            If Value Is Nothing Then Value = DBNull.Value

            Dim DateTimeValue As Date
            If Not Convert.IsDBNull(Value) Then
                DateTimeValue = TrimToFieldUsage(DirectCast(Value, Date))
            End If

            ' The first test is true when null-ness changes, for example an incoming DBNull while
            ' a value exists. The second is true when both sides have a date that differs after
            ' trimming. For example, with 01.02.2020 shown and the same date arriving, IsDBNull is
            ' False and myHasValue is True, and the comparison gives 0, so nothing is raised.
            If Convert.IsDBNull(Value) = myHasValue OrElse (myHasValue AndAlso (Not Convert.IsDBNull(Value)) AndAlso DateTimeValue.CompareTo(DatabaseValue) <> 0) Then
                If Convert.IsDBNull(Value) Then
                    ' Clearing only hides the picker, and it keeps its last date.
                    myHasValue = False
                Else
                    myHasValue = True
                    ' The picker rejects dates outside MinDate..MaxDate by throwing
                    ' ArgumentOutOfRangeException.
                    CDateTimePicker.Value = DateTimeValue
                End If
                LayoutSubControls()
                OnDatabaseValueChanged()
                OnContentChanged()
            End If
        End Set
    End Property

    Public Property Field As Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set
            ' Only a DateTimeField or Nothing is accepted. With Nothing the format falls back to
            ' DateOnly, and dates pass through untrimmed.
            If (Value Is Nothing) OrElse (TypeOf (Value) Is DateTimeField) Then
                myField = Value
                If Value Is Nothing Then
                    Usage = DateTimeUsage.DateOnly
                Else
                    Usage = myField.Usage
                End If
            Else
                Throw New ArgumentException("Field muss ein DateTimeField enthalten.")
            End If
        End Set
    End Property

    Public Property NoEdit As Boolean Implements IDataControl.NoEdit
        Get
            ' NoEdit is simply the inverse of Enabled, so disabling the control elsewhere also
            ' reports it as not editable.
            Return Not Enabled
        End Get
        Set
            Enabled = Not Value
        End Set
    End Property
End Class
End Namespace
