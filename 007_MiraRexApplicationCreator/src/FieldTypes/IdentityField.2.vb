Option Strict On
Option Explicit On

Imports MiraRex.Utilities

Namespace FieldTypes
  Public Class IdentityField
    Inherits IntegerField

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new IdentityField.
    ''' </summary>
    ''' <param name="name">The name of the Field</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String)
      ' The range 1..Integer.MaxValue matches the IDENTITY(1, 1) seed and step, so the column is
      ' INTEGER.
      MyBase.New(name, False, 1, Integer.MaxValue)
    End Sub

    ''' <summary>
    ''' The value comes from the server on insert, so no client value is expected.
    ''' </summary>
    Public Overrides ReadOnly Property IsServerDetermined() As Boolean
      Get
        Return True
      End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Checks the specified value and returns an error message if the check fails,
    ''' returns <b>String.Empty</b> otherwise.
    ''' </summary>
    ''' <param name="value">The value to be checked.</param>
    ''' <returns>The error message string.</returns>
    ''' <remarks>
    ''' CAUTION! In the current implementation, IdentityFields are never checked.
    ''' This may change in future versions.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      'Identities are created at the SQL server
      Return String.Empty
    End Function

    ''' <summary>
    ''' No CHECK expression is emitted. The server alone produces the values.
    ''' </summary>
    Public Overloads Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
      'Identities are created at the SQL server
    End Sub

    Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String
      ' Seed 1, step 1: the first row gets 1, the next 2, and so on.
      Return MyBase.GetSqlServerFieldScript(fieldNameFillLength) & " IDENTITY(1, 1)"
    End Function

    ''' <summary>
    ''' Summing or averaging generated identity numbers is not offered.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
      Get
        Return False
      End Get
    End Property

  End Class

End Namespace
