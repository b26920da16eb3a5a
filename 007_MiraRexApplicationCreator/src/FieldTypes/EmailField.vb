Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes

Namespace FieldTypes
    ''' <summary>
    ''' E-mail address of 1 to 128 characters. The application checks it with
    ''' IsValidSmtpMailAddress, the database with a coarser LIKE.
    ''' </summary>
    Public Class EmailField
        Inherits StringField
        ''' <summary>
        ''' Layers e-mail rules onto the base string field: constructors fix the same length bounds
        ''' and German display name, value checks run only after the base check passes, the SQL
        ''' check extends the base conditions, and joining a table registers a post-processing rule
        ''' for this field.
        ''' </summary>
        Public Const DefaultFriendlyName As String = "E-Mail-Adresse"

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable, 1, 128)
            MyBase.FriendlyName = DefaultFriendlyName
        End Sub

        ''' <summary>
        ''' Falls back to the column name EMail.
        ''' </summary>
        Public Sub New(ByVal isNullable As Boolean)
            MyBase.New("EMail", isNullable, 1, 128)
            MyBase.FriendlyName = DefaultFriendlyName
        End Sub

        Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
            Dim check As String = MyBase.GetValueErrorMessage(value)
            ' An empty message means the base check passed; DBNull skips the address test, so a
            ' null value keeps the base result.
            If check.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
                If Not Utilities.DirectoryServices.Helpers.IsValidSmtpMailAddress(CStr(value)) Then
                    ' Nullable fields get wording that also allows leaving the field empty.
                    If IsNullable Then
                        check = String.Format("Das Feld {0} muss frei bleiben oder eine gültige E-Mail-Adresse enthalten.", FriendlyName)
                    Else
                        check = String.Format("Das Feld {0} muss eine gültige E-Mail-Adresse enthalten.", FriendlyName)
                    End If
                End If
            End If
            Return check
        End Function

        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
            MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

            If IsNullable Then
                conditionBuilder.AddExpression(String.Format("{0} IS NULL OR {0} LIKE '_%@_%._%'", serverFieldName))
            Else
                conditionBuilder.AddExpression(String.Format("{0} LIKE '_%@_%._%'", serverFieldName))
            End If
        End Sub

        ''' <summary>
        ''' With no Parent, no rule is added.
        ''' </summary>
        Public Overrides Sub NotifyAddedToTable()
            MyBase.NotifyAddedToTable()

            ' Adds the PostProcessEMailField rule only when none already watches this field, so
            ' repeated notifications add no duplicates.
            If Parent IsNot Nothing AndAlso (From rule In Parent.FieldBasedBusinessRules.OfType(Of PostProcessEMailField)()
                   Where rule.WatchedField Is Me).FirstOrDefault() Is Nothing Then
                Parent.FieldBasedBusinessRules.Add(New PostProcessEMailField(Me))
            End If
        End Sub
    End Class
End Namespace
