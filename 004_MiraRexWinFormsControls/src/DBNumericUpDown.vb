''' <summary>
''' A NumericUpDown whose value may be DBNull: an empty box stands for DBNull, and the number is
''' shown in FormatString.
''' </summary>
Public Class DBNumericUpDown
    Inherits NumericUpDown

    Public Event DBValueChanged As EventHandler
    Protected Sub OnDBValueChanged()
        RaiseEvent DBValueChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Raised once for every change of DBValue, whether from code or from the user.</summary>
    Protected Overridable Sub RaiseChangeEvents()
        OnDBValueChanged()
    End Sub

    Private myIsNull As Boolean
    Private myFormatString As String

    Public Property DBValue() As Object
        Get
            If UserEdit Then ValidateEditText()
            If myIsNull Then Return DBNull.Value
            Return Value
        End Get
        Set(ByVal value As Object)
            Dim wasNull As Boolean = myIsNull
            myIsNull = Convert.IsDBNull(value)
            If myIsNull Then
                UpdateEditText()
                If Not wasNull Then RaiseChangeEvents()
            ElseIf wasNull AndAlso Convert.ToDecimal(value) = Me.Value Then
                ' The number stays, so ValueChanged does not report the change.
                UpdateEditText()
                RaiseChangeEvents()
            Else
                Me.Value = Convert.ToDecimal(value)
            End If
        End Set
    End Property

    ''' <summary>A .NET number format such as "N0"; empty shows the plain number.</summary>
    Public Property FormatString() As String
        Get
            Return myFormatString
        End Get
        Set(ByVal value As String)
            myFormatString = value
            UpdateEditText()
        End Set
    End Property

    Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
        MyBase.OnValueChanged(e)
        RaiseChangeEvents()
    End Sub

    Protected Overrides Sub ValidateEditText()
        If Text.Trim.Length = 0 Then
            DBValue = DBNull.Value
        ElseIf myIsNull Then
            ' Value validates a pending edit itself, so it is read with UserEdit off.
            UserEdit = False
            Dim oldValue As Decimal = Value
            UserEdit = True
            myIsNull = False
            MyBase.ValidateEditText()
            If Value = oldValue Then RaiseChangeEvents()
        Else
            MyBase.ValidateEditText()
        End If
    End Sub

    Protected Overrides Sub UpdateEditText()
        If myIsNull Then
            ' The user's edit is taken as settled, or the text change would validate it again.
            UserEdit = False
            ' An unchanged text raises no TextChanged, which would leave ChangingText set.
            If Text.Length > 0 Then
                ChangingText = True
                Text = String.Empty
            End If
        ElseIf String.IsNullOrEmpty(myFormatString) Then
            MyBase.UpdateEditText()
        Else
            If UserEdit Then ParseEditText()
            ChangingText = True
            Text = Value.ToString(myFormatString)
        End If
    End Sub

End Class
