Imports MiraRex.Utilities.DirectoryServices
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes

Namespace FieldTypes

  ''' <summary>
  ''' 1 to 128 characters. Values are checked in code with IsValidSmtpMailAddress and in SQL Server
  ''' with a coarser LIKE.
  ''' </summary>
  Public Class EmailField
    Inherits StringField


    ''' <summary>
    ''' The base StringField constructor must run first in VB, so FriendlyName is set to
    ''' DefaultFriendlyName only afterwards.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable, 1, 128)

      MyBase.FriendlyName = DefaultFriendlyName
    End Sub

    ''' <summary>
    ''' Behaves like the named constructor, but always uses the column name "EMail".
    ''' </summary>
    Public Sub New(ByVal isNullable As Boolean)

      MyBase.New("EMail", isNullable, 1, 128)

      MyBase.FriendlyName = DefaultFriendlyName
    End Sub


    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim errorMessage As String

      ' The base check runs first. The SMTP check below runs only when the base check returned an
      ' empty message and the value is not DBNull, so empty, length and nullability errors keep
      ' the base wording.
      errorMessage = MyBase.GetValueErrorMessage(value)

      If ((errorMessage.Length = 0) AndAlso (Not (Convert.IsDBNull(value))) AndAlso (Not (Helpers.IsValidSmtpMailAddress(DirectCast(value, String))))) Then
        ' Nullable fields get a message saying the field may also be left empty, while NOT NULL
        ' fields only ask for a valid address.
        If (Me.IsNullable) Then
          errorMessage = String.Format("Das Feld {0} muss frei bleiben oder eine gültige E-Mail-Adresse enthalten.", Me.FriendlyName)
        Else
          errorMessage = String.Format("Das Feld {0} muss eine gültige E-Mail-Adresse enthalten.", Me.FriendlyName)
        End If
      End If

      Return (errorMessage)
    End Function


#Region "AddSqlServerCheckExpression"

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As SqlServer.ConditionBuilder, ByVal serverFieldName As String)

      ' The base constraints are added before the e-mail pattern, so both apply to the column.
      MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

      If (Me.IsNullable) Then
        conditionBuilder.AddExpression(String.Format("{0} IS NULL OR {0} LIKE '_%@_%._%'", serverFieldName))
      Else
        conditionBuilder.AddExpression(String.Format("{0} LIKE '_%@_%._%'", serverFieldName))
      End If
    End Sub

#End Region


    Public Overrides Sub NotifyAddedToTable()

      ' The base notification runs before Parent is read and the rule list is searched.
      MyBase.NotifyAddedToTable()

      ' Adds the post-processing rule only once per field, even if the notification repeats.
      ' Nothing is added while Parent is Nothing.
      If ((Not (Me.Parent Is Nothing)) AndAlso (Me.Parent.FieldBasedBusinessRules.OfType(Of PostProcessEMailField).Where(Function(rule) (rule.WatchedField Is Me)).FirstOrDefault() Is Nothing)) Then
        Me.Parent.FieldBasedBusinessRules.Add(New PostProcessEMailField(Me))
      End If
    End Sub

  End Class

End Namespace
