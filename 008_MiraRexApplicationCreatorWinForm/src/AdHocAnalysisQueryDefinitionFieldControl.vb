Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.Utilities

''' <summary>
''' Allows editing of a serialized representation of a QueryDefinition.
''' </summary>
Partial Public Class AdHocAnalysisQueryDefinitionFieldControl
    Implements IDataControl, INestedShortcutControl

    ''' <summary>
    ''' Gets or sets the serialized query definition.
    ''' </summary>
    ''' <value>Either DBNull.Value or a <see cref="System.String"/> representation of
    ''' a <see cref="QueryDefinition"/>. If you set this property
    ''' to either a String or a <see cref="QueryDefinition"/>,
    ''' the <see cref="ContentChanged"/> and <see cref="DatabaseValueChanged"/>
    ''' events will be <em>immediately</em> raised with the current end value.</value>
    ''' <exception cref="System.ArgumentException">If you set this property to
    ''' invalid content.</exception> 
  Public Property DatabaseValue() As Object Implements IDataControl.DatabaseValue
        Get
            ' The getter never returns the empty string held while no query is set; callers see
            ' DBNull.Value instead.
            If myQuery Is Nothing Then Return DBNull.Value
            Return mySerializedDatabaseValue
        End Get
        Set(ByVal value As Object)
            ' Setting an equal value returns early, so no buttons are updated and no events are
            ' raised.
            If Field.AreValuesEqual(value, mySerializedDatabaseValue) Then Return
            If Convert.IsDBNull(value) Then
                SetNullQuery()
            ElseIf TypeOf value Is String Then
                ' A string that fails to deserialize is logged and the control falls back to no
                ' query, raising the change events for that empty state; only a value of another
                ' type throws.
                Try
                    myQuery = QueryDefinition.FromSerialized(CStr(value), True)
                    mySerializedDatabaseValue = CStr(value)
                    CContentLabel.Text = myQuery.ToString
                Catch ex As Exception
                    Logging.Log(ex)
                    SetNullQuery()
                End Try
            ElseIf TypeOf value Is QueryDefinition Then
                myQuery = CType(value, QueryDefinition)
                ' The passed instance itself is kept, and its serialized form is taken now, so
                ' changes made to it later are not reflected in the stored string.
                mySerializedDatabaseValue = myQuery.Serialize
                CContentLabel.Text = myQuery.ToString
            Else
                Throw New ArgumentException("DatabaseValue can only accept DBNull.Value, a String or a QueryDefinition.", "DatabaseValue")
            End If
            ' Buttons are updated first, then ContentChanged is raised before
            ' DatabaseValueChanged.
            EnableButtons()
            OnContentChanged()
            OnDatabaseValueChanged()
        End Set
    End Property
    Private mySerializedDatabaseValue As String = String.Empty
    Private myQuery As QueryDefinition = Nothing

    ''' <summary>
    ''' Gets or sets the field <see cref="QueryDefinition"/> belongs to.
    ''' </summary>
  Public Property Field() As Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set(ByVal value As Field)
            myField = value
        End Set
    End Property
    Private myField As Field

    ''' <summary>
    ''' Gets or sets whether the user can edit the content of this field. Defaults to Falses.
    ''' </summary>
  Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return myNoEdit
        End Get
        Set(ByVal value As Boolean)
            ' Raises NoEditChanged only on an actual change.
            If value = Me.NoEdit Then Return
            myNoEdit = value
            EnableButtons()
            OnNoEditChanged()
        End Set
    End Property
    Private myNoEdit As Boolean

    ''' <summary>
    ''' Occurs when the content of this control changes.
    ''' </summary>
    ''' <remarks>
    ''' The <see cref="DatabaseValue"/> property gets or sets the current
    ''' serialized <see cref="QueryDefinition"/> content stored by this control.
    ''' </remarks>
  Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged

    ''' <summary>
    ''' Raises the <see cref="ContentChanged"/> Event.
    ''' </summary>
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub EnableButtons()
        CExecute.Enabled = (myQuery IsNot Nothing)
        ' Edit depends only on NoEdit, since editing without a query starts from a new
        ' QueryDefinition.
        CEdit.Enabled = Not NoEdit
        CLiveLink.Enabled = (myQuery IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Occurs whenever the database value changes.
    ''' </summary>
    ''' <remarks>The <see cref="DatabaseValue"/> property gets or sets the serialized
    ''' representation of the current query definition.</remarks>  
  Public Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged

    ''' <summary>
    ''' Raises the <see cref="DatabaseValueChanged"/> event.
    ''' </summary>
    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Occurs whenever the <see cref="NoEdit"/> property changes its value.
    ''' </summary>  
  Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged

    ''' <summary>
    ''' Raises the <see cref="NoEditChanged"/> Event.
    ''' </summary>
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub EditQuery()
        DefaultObjects.ApplicationDescription.Database.InvalidateDynamicFieldCaches()
        Using f As New AdHocAnalysisQueryDesignerDialog
            ' The designer edits a serialize-and-parse copy, so cancelling leaves the stored query
            ' untouched; OK stores the result through DatabaseValue, raising both events.
            f.QueryDefinition = If(myQuery Is Nothing, New QueryDefinition, QueryDefinition.FromSerialized(myQuery.Serialize, True))
            If f.ShowDialog(Me) = DialogResult.OK Then DatabaseValue = f.QueryDefinition
        End Using
    End Sub

#Region "Button Handlers"

    Private Sub CEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CEdit.Click
        EditQuery()
    End Sub

    ''' <summary>
    ''' This resets state only; callers update the buttons and raise the events.
    ''' </summary>
    Private Sub SetNullQuery()
        mySerializedDatabaseValue = String.Empty
        myQuery = Nothing
        CContentLabel.Text = "Die Abfrage ist noch nicht definiert."
    End Sub


    Private Sub CExecute_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CExecute.Click
        ExecuteQuery()
    End Sub

    Private Sub ExecuteQuery()
        ' Guards direct calls, since the button is disabled while no query is set.
        If myQuery Is Nothing Then Return
        DefaultObjects.ApplicationDescription.Database.InvalidateDynamicFieldCaches()
        ' The execution form receives a clone, not the stored instance.
        AdHocAnalysisQueryExecutionForm.ShowQuery(myQuery.Clone)
    End Sub

    Private Sub CLiveLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CLiveLink.Click
        InvokeLiveLinkWizard()
    End Sub

    Private Sub InvokeLiveLinkWizard()
        If myQuery Is Nothing Then Return
        WizardDialog.InvokeWizard(Me, New AdHocAnalysisLiveLinkWizard(myQuery))
    End Sub

#End Region


    Public Sub RegisterForShortcutGeneration(ByVal sc As ShortcutGenerator) Implements INestedShortcutControl.RegisterForShortcutGeneration
        sc.Add(CExecute)
        sc.Add(CEdit)
        sc.Add(CLiveLink)
    End Sub
End Class
