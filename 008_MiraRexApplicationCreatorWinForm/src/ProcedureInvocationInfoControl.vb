' Displays a stored procedure invocation without offering edits. The database value is a
' serialized string that the field turns into a procedure name, parameter values and an optional
' file name. These are shown as a name label and a grid of name/value rows. Setting DatabaseValue
' stores the string, raises ContentChanged and then DatabaseValueChanged, and redraws through
' DisplayValue. Nothing is raised or redrawn when the value is unchanged. Field must be assigned
' before a ProcedureInvocationInfo object is set, because the setter serializes it through that
' field.
Imports MiraRex.ApplicationCreator.FieldTypes

Public Class ProcedureInvocationInfoControl
    Implements IDataControl

    Private myField As ProcedureInvocationInfoField
    Private myNoEdit As Boolean
    ''' <summary>
    ''' An empty string stands for "no value"; the DatabaseValue getter reports it as DBNull.
    ''' </summary>
    Private myDatabaseValue As String = String.Empty

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Public Event ContentChanged(ByVal Sender As Object, ByVal e As EventArgs) Implements IDataControl.ContentChanged
    Protected Sub OnContentChanged()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Event DatabaseValueChanged(ByVal Sender As Object, ByVal e As EventArgs) Implements IDataControl.DatabaseValueChanged
    Protected Sub OnDatabaseValueChanged()
        RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
    End Sub

    Public Event NoEditChanged(ByVal Sender As Object, ByVal e As EventArgs) Implements IDataControl.NoEditChanged
    Protected Sub OnNoEditChanged()
        RaiseEvent NoEditChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub DisplayValue()
        ' The grid is cleared first so each call rebuilds every row from scratch, including when
        ' the value has just become empty.
        CParameterValues.Rows.Clear()

        If myDatabaseValue.Length = 0 Or myField Is Nothing Then
            CProcedureName.Text = String.Empty
        Else
            Dim invocationInfo As ProcedureInvocationInfo = myField.Deserialize(myDatabaseValue)
            ' The procedure is looked up by name in the collection two parents above the field; a
            ' name that is not found shows a message naming it instead, with no parameter rows.
            Dim procedure As Procedure = myField.Parent.Parent.Procedures(invocationInfo.ProcedureName)
            If procedure Is Nothing Then
                CProcedureName.Text = "(Prozedur " & invocationInfo.ProcedureName & " existiert nicht.)"
            Else
                CProcedureName.Text = procedure.FriendlyName
                For Each idValuePair As IdentifierNameValuePair In invocationInfo.ParameterValues
                    ' Stored values whose parameter no longer exists on the procedure are skipped
                    ' without any message.
                    If procedure.Parameters.Contains(idValuePair.IdentifierName) Then
                        Dim parameter As ProcedureParameter = procedure.Parameters(idValuePair.IdentifierName)
                        ' A restriction input parameter holding DBNull gets no row; every other
                        ' parameter gets a row even when its value is DBNull, formatted by its own
                        ' template.
                        If Not parameter.IsArbitraryRestrictionInputParameter OrElse Not Convert.IsDBNull(idValuePair.Value) Then
                            CParameterValues.Rows.Add(New Object() {
                                parameter.FriendlyName,
                                parameter.Template.FormatValue(idValuePair.Value)})
                        End If
                        parameter = Nothing
                    End If
                Next
                ' The file name row is appended after all parameter rows, and only when a file
                ' name is present.
                If invocationInfo.FileName.Length > 0 Then
                    CParameterValues.Rows.Add(New Object() {
                        "Dateiname",
                        invocationInfo.FileName})
                End If
            End If
        End If
    End Sub

    Public Property DatabaseValue() Implements IDataControl.DatabaseValue
        Get
            ' For example, after DBNull has been set the stored string is empty, so reading
            ' returns DBNull.Value again rather than an empty string.
            If myDatabaseValue.Length = 0 Then
                Return DBNull.Value
            Else
                Return myDatabaseValue
            End If
        End Get
        Set(value As Object)
            ' Nothing is rejected outright, while DBNull means "clear the value".
            If value Is Nothing Then Throw New ArgumentNullException("DatabaseValue")
            If Convert.IsDBNull(value) Then
                ' Clearing a value that is already empty raises no events and does not redraw.
                If myDatabaseValue.Length > 0 Then
                    myDatabaseValue = String.Empty
                    OnContentChanged()
                    OnDatabaseValueChanged()

                    DisplayValue()
                End If
            Else
                Dim databaseValue As String
                ' A ProcedureInvocationInfo is serialized through the field; anything else is cast
                ' to String, so other types throw here.
                If TypeOf value Is ProcedureInvocationInfo Then
                    databaseValue = myField.Serialize(CType(value, ProcedureInvocationInfo))
                Else
                    databaseValue = CType(value, String)
                End If

                ' Strings are compared so that setting an equal value again raises no events.
                If myDatabaseValue <> databaseValue Then
                    myDatabaseValue = databaseValue
                    OnContentChanged()
                    OnDatabaseValueChanged()

                    DisplayValue()
                End If
            End If
        End Set
    End Property

    Public Property Field() As Field Implements IDataControl.Field
        Get
            Return myField
        End Get
        Set(value As Field)
            myField = value
        End Set
    End Property

    Public Property NoEdit() As Boolean Implements IDataControl.NoEdit
        Get
            Return myNoEdit
        End Get
        Set(value As Boolean)
            ' NoEditChanged is raised only on an actual change of the flag.
            If value <> myNoEdit Then
                myNoEdit = value
                OnNoEditChanged()
            End If
        End Set
    End Property

End Class
