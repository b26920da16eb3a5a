' Collects supplemental field definitions by pairing each Field with a SQL expression. Each
' definition is appended to a select-list fragment, and its Field is kept in a list in the same
' order. SqlText and GetFields therefore stay aligned with the sequence of AddDefinition calls.
Option Strict On
Option Explicit On

Imports System.Text


Public Class AutoCreateSupplementalFieldsArgs
   Private mySqlBuilder As StringBuilder
   Private mySupplementalFields As List(Of Field)


   Public Sub New()
      mySqlBuilder = New StringBuilder()
      mySupplementalFields = New List(Of Field)()
   End Sub

   Public Sub AddDefinition(ByVal field As Field, ByVal sqlExpression As String)
      If field Is Nothing Then
         Throw New ArgumentNullException("field")
      End If
      If String.IsNullOrEmpty(sqlExpression) Then
         Throw New ArgumentNullException("sqlExpression")
      End If
      ' Every entry starts with its own comma, so expression "A+B" for field X appends ",", a
      ' newline, nine spaces and "A+B AS X". The text can therefore follow an existing column
      ' list, and it stays empty when nothing was added.
      mySqlBuilder.Append(","c)
      mySqlBuilder.Append(Environment.NewLine)
      mySqlBuilder.Append("         ")
      mySqlBuilder.Append(sqlExpression)
      mySqlBuilder.Append(" AS ")
      mySqlBuilder.Append(field.Name)

      mySupplementalFields.Add(field)
   End Sub

   Public Sub AddDefinition(ByVal field As Field, ByVal sqlFormat As String, ByVal ParamArray sqlFormatArgs As Object())
      If field Is Nothing Then
         Throw New ArgumentNullException("field")
      End If
      If String.IsNullOrEmpty(sqlFormat) Then
         Throw New ArgumentNullException("sqlFormat")
      End If
      ' Formats with the current culture and then delegates, so the same checks and appends happen
      ' as for a literal expression.
      Me.AddDefinition(field, String.Format(sqlFormat, sqlFormatArgs))
   End Sub

   Public ReadOnly Property SqlText() As String
      Get
         Return mySqlBuilder.ToString()
      End Get
   End Property

   Public Function GetFields() As Field()
      Return mySupplementalFields.ToArray()
   End Function
End Class
