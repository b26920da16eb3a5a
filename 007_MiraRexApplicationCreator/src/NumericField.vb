' Base for numeric fields that shows values right-aligned with the "N0" format and adds an
' optional rule that forbids zero. ExcludeZero is enforced in three places that must agree: value
' validation, the SQL Server CHECK expression, and the generated property comment text.
Option Explicit On
Option Strict On

Public MustInherit Class NumericField
  Inherits RangeValidatingField

  Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name, isNullable)

    Me.FormatString = "N0"
    Me.Alignment = FieldAlignment.Right
  End Sub

  Public Overrides Function FormatValueForVb(ByVal value As Object) As String
    If value Is Nothing OrElse Convert.IsDBNull(value) Then
      Return String.Empty
    Else
      ' ToString follows the current culture, so a decimal comma is turned into the point that a
      ' VB literal needs: 1.5 shown as "1,5" becomes "1.5".
      Return value.ToString().Replace(",", ".")
    End If
  End Function

#Region "Range"

  Private myExcludeZero As Boolean = False
  Public Property ExcludeZero() As Boolean
    Get
      Return myExcludeZero
    End Get
    Set(ByVal value As Boolean)
      myExcludeZero = value
    End Set
  End Property

#Region "Checks"

  Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
    Dim baseMsg As String = MyBase.GetValueErrorMessage(value)
    ' The zero test runs only after the range and other base checks pass and the value is not
    ' DBNull; with ExcludeZero set, 0 or 0.0 yields the message, while 0.5 passes.
    If baseMsg.Length = 0 AndAlso Not Convert.IsDBNull(value) AndAlso myExcludeZero AndAlso CDbl(value) = 0.0 Then
      Return String.Format("Das Feld {0} darf nicht 0 sein.", Me.FriendlyName)
    Else
      Return baseMsg
    End If
  End Function

  Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
    MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

    If myExcludeZero Then
      If Me.IsNullable Then
        ' For nullable fields NULL must be allowed explicitly, because the CHECK condition would
        ' otherwise reject it.
        conditionBuilder.AddExpression(String.Format("{0} IS NULL OR {0} <> 0", serverFieldName))
      Else
        conditionBuilder.AddExpression(String.Format("{0} <> 0", serverFieldName))
      End If
    End If
  End Sub

#End Region ' Checks

#Region "Conversion to client"

  Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
    ' The base text already contains the default value and range sentences; the zero rule is
    ' appended last.
    Dim result As String = MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse)

    If Me.ExcludeZero Then
      Return result & " Value 0 is not allowed."
    Else
      Return result
    End If
  End Function

#End Region ' Conversion to client

  Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
    Get
      Return True
    End Get
  End Property

#End Region ' Range

End Class
