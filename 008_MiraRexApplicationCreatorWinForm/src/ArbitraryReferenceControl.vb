' Edits a database value that points to a row in any table, keeping it in serialized form and
' showing its formatted text in the inherited text box. Every change goes through the
' DatabaseValue setter. It turns Nothing into DBNull, serializes ArbitraryReferenceValue objects
' through the field, raises the change events only on a real change, and recomputes whether
' browsing is possible. Search runs a wizard whose choice goes back through that setter, browse
' opens the master form of the referenced table, and clear resets the value to DBNull. The setter
' and the button handlers call into myField, so Field has to be assigned before a value is.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.WinForms.Controls
Imports MiraRex.Utilities

Public Class ArbitraryReferenceControl
    Inherits ReferenceBox
    Implements IDataControl, IFullySelectableControl

    Private myDatabaseValue As Object = DBNull.Value
    Private myField As ArbitraryReferenceField

    Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
    Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged

    Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged

    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

    Private Function TableHasMasterForm(ByVal tableName As String) As Boolean
        ' The checks short-circuit in order, so an empty name or an unknown table is never used as
        ' an index into Tables.
        Return Not String.IsNullOrEmpty(tableName) AndAlso DefaultObjects.ApplicationDescription.Database.Tables.Contains(tableName) AndAlso DefaultObjects.ApplicationDescription.Database.Tables(tableName).MasterForm IsNot Nothing
    End Function

    Private Sub ArbitraryReferenceControl_BrowseClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BrowseClicked
        ' Browsing acts only when the current value deserializes to a reference whose table has a
        ' master form; that form opens at the stored primary key.
        Dim u As ArbitraryReferenceValue = myField.Deserialize(DatabaseValue)
        If u IsNot Nothing AndAlso TableHasMasterForm(u.TableName) Then
            ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(DefaultObjects.ApplicationDescription.Database.Tables(u.TableName).MasterForm, u.PrimaryKey)
        End If
    End Sub

    Private Sub ArbitraryReferenceControl_SearchClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SearchClicked
        ' The wizard starts from the current reference. DatabaseValue changes only if the wizard
        ' is confirmed, so a cancel leaves the value alone and raises no events.
        Dim u As New NewArbitraryReferenceValueWizard(myField, myField.Deserialize(DatabaseValue))
        If WizardDialog.InvokeWizard(Me, u) Then DatabaseValue = u.ChosenValue
    End Sub

    Private Sub ArbitraryReferenceControl_ClearClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ClearClicked
        ' Assigning through the property raises the change events and refreshes the text and the
        ' browse state before focus returns to the text.
        DatabaseValue = DBNull.Value
        SelectFullContent()
    End Sub

    Private Sub ReferenceTextBox_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        ' Keeps the text box as tall as its panel on every resize.
        CtlText.Height = cPanel.Height
    End Sub

    Public Property DatabaseValue As Object Implements IDataControl.DatabaseValue
        Get
            Return myDatabaseValue
        End Get
        Set(ByVal value As Object)
            ' Nothing becomes DBNull, so "empty" has a single form for comparing and storing.
            ' ArbitraryReferenceValue objects are stored serialized. Any other value is kept
            ' exactly as passed.
            If value Is Nothing Then
                value = DBNull.Value
            ElseIf Not (TypeOf (value) Is DBNull) Then
                Dim u As ArbitraryReferenceValue = TryCast(value, ArbitraryReferenceValue)
                If u IsNot Nothing Then value = myField.Serialize(u)
            End If

            ' Assigning an equal value raises no events. On a change, ContentChanged fires before
            ' DatabaseValueChanged, and both fire before the text box is updated.
            If Not Field.AreValuesEqual(value, myDatabaseValue) Then
                myDatabaseValue = value
                OnContentChanged()
                OnDatabaseValueChanged()
                Dim u As String = myField.FormatValue(myDatabaseValue)
                ' The displayed text is cut to MaxLength; with MaxLength 10, a 14-character
                ' formatted value shows only its first 10 characters.
                If u.Length > CtlText.MaxLength Then
                    CtlText.Text = u.Substring(0, CtlText.MaxLength)
                Else
                    CtlText.Text = u
                End If
            End If
            ' Browse availability is recomputed on every assignment, even when the value did not
            ' change. This restores it after setting Field has turned it off.
            Dim r As ArbitraryReferenceValue = If(TypeOf (myDatabaseValue) Is DBNull, Nothing, myField.Deserialize(myDatabaseValue))
            BrowseIsPossible = r IsNot Nothing AndAlso TableHasMasterForm(r.TableName)
        End Set
    End Property

    Public Property Field As Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set(ByVal value As Field)
            ' CType fails for any field that is not an ArbitraryReferenceField. Browsing stays off
            ' until the next value assignment.
            If value Is Nothing Then Throw New PropertyNullException("Field")
            myField = CType(value, ArbitraryReferenceField)
            BrowseIsPossible = False
        End Set
    End Property

    Public Property NoEdit As Boolean Implements IDataControl.NoEdit
        Get
            Return Not SearchEnabled
        End Get
        Set(ByVal value As Boolean)
            ' NoEdit is the inverse of SearchEnabled. NoEditChanged fires only when the state
            ' actually flips, for example NoEdit = True while searching is still enabled.
            If value = SearchEnabled Then
                SearchEnabled = Not value
                OnNoEditChanged()
            Else
                SearchEnabled = Not value
            End If
        End Set
    End Property

    Public Sub SelectFullContent() Implements IFullySelectableControl.SelectFullContent
        CtlText.Focus()
        CtlText.SelectAll()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
End Class
