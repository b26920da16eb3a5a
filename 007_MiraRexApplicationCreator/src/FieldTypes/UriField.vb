Imports MiraRex.Utilities.StringHandling.StringExtensions
Imports System.Data.SqlClient
Imports MiraRex.Utilities.Collections

Namespace FieldTypes

Public Class UriField
  Inherits StringField
  Implements IDataGateRichTyped(Of String, Uri)


  Public Class UriSchemeCollection
    Inherits UniqueReferenceItemsCollection(Of String)


    ''' <summary>
    ''' The base rule runs first and a False from it rejects the item; beyond that, an empty name or
    ''' any character outside a-z throws, so "HTTP" or "svn+ssh" cannot be added.
    ''' </summary>
    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As String) As Boolean
      If Not MyBase.Validate(targetIndex, item) Then Return False
      If String.IsNullOrEmpty(item) Then Throw New InvalidOperationException("The scheme passed must not be empty.")
      For curIdx As Integer = 0 To item.Length - 1
        Dim curChar As Char = item.Chars(curIdx)
        If Asc(curChar) < Asc("a"c) OrElse Asc(curChar) > Asc("z"c) _
        Then
          Throw New InvalidOperationException("The scheme passed must contain lower-case letters only.")
        End If
      Next curIdx
      Return True
    End Function 'Validate

  End Class

  Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal maxLength As Integer)
    MyBase.New(name, isNullable, 1, maxLength)
    ' An empty scheme list means any scheme passes validation.
    myValidSchemes = New UriSchemeCollection()
  End Sub 'New


  Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal maxLength As Integer, ByVal httpHttpsOnly As Boolean)
    MyBase.New(name, isNullable, 1, maxLength)
    myValidSchemes = New UriSchemeCollection()
    If httpHttpsOnly Then
      With myValidSchemes
        .Add("http")
        .Add("https")
      End With 'myValidSchemes
    End If 'httpHttpsOnly
  End Sub 'New


  Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal maxLength As Integer, ByVal ParamArray validSchemes As String())
    MyBase.New(name, isNullable, 1, maxLength)
    myValidSchemes = New UriSchemeCollection()
    For Each curScheme As String In validSchemes
      ' Each name goes through UriSchemeCollection.Validate, so an invalid name makes the
      ' constructor throw.
      myValidSchemes.Add(curScheme)
    Next curScheme
  End Sub 'New


  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
  Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
#Disable Warning CA1031 ' DoNotCatchGeneralExceptionTypes
    GetValueErrorMessage = MyBase.GetValueErrorMessage(value)
    If GetValueErrorMessage.Length = 0 _
    AndAlso Not Convert.IsDBNull(value) Then
      Try
        Dim stringValue As String = DirectCast(value, String)
        ' Surrounding blanks are rejected rather than trimmed, so the stored text is exactly what
        ' gets validated.
        If stringValue <> stringValue.Trim Then
          GetValueErrorMessage = "Die URI darf keine führenden oder nachfolgenden Leerschritte haben."
        Else
          ' The text is parsed after ReplaceUmlautsAndDiacritics, so letters such as umlauts do
          ' not by themselves fail the well-formedness test.
          Dim uriValue As New Uri(stringValue.ReplaceUmlautsAndDiacritics())
          If Not uriValue.IsWellFormedOriginalString() _
          Then
            GetValueErrorMessage = "Dies ist keine gültige URI."
          Else
            If myValidSchemes.Count = 0 Then
              ' Without a scheme list, the text needs at least one character before and after
              ' "://".
              If stringValue Like "?*://?*" = False Then GetValueErrorMessage = "Dies ist keine gültige URI."
            Else
              uriValue = New Uri(stringValue)
              ' System.Uri reports the scheme in lower case, which matches the lower-case names in
              ' the collection.
              If myValidSchemes.Contains(uriValue.Scheme) = False Then
                GetValueErrorMessage = "Das Schema " & uriValue.Scheme & " ist für dieses Feld nicht zugelassen."
              Else
                ' Both sides are upper-cased so the Like prefix test ignores case; a text whose
                ' allowed scheme is not followed by "://" and at least one character is still
                ' rejected.
                stringValue = stringValue.ToUpper()
                If myValidSchemes.Where(Function(scheme)
                                          Return stringValue Like scheme.ToUpper() & "://?*"
                                        End Function) _
                   .FirstOrDefault() Is Nothing _
                Then
                  GetValueErrorMessage = "Dies ist keine gültige URI."
                End If
              End If
            End If
          End If
        End If
      Catch ex As Exception
        ' Any exception, such as a UriFormatException from the Uri constructor, becomes the
        ' message, and the example address is then appended to it as to every other error.
        GetValueErrorMessage = ex.Message
      End Try
      If GetValueErrorMessage.Length > 0 _
      Then
        GetValueErrorMessage = GetValueErrorMessage & " Gültig wäre eine Eingabe wie beispielsweise: " _
                               & "https://www.beispieladresse.example"
      End If
    End If 'GetValueErrorMessage is ok And value is not DBNull
#Enable Warning CA1031 ' DoNotCatchGeneralExceptionTypes
  End Function 'GetValueErrorMessage


  Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
    MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
    Dim conditionBuilder2 As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
    If Me.IsNullable Then
      conditionBuilder2.AddExpression(serverFieldName & " IS NULL")
    End If 'IsNullable
    If myValidSchemes.Count = 0 Then
      ' In SQL LIKE, _% means at least one character, which mirrors the "?*://?*" test in
      ' GetValueErrorMessage.
      conditionBuilder2.AddExpression(serverFieldName & " LIKE N'_%://_%'")
    Else
      For Each scheme As String In myValidSchemes
        ' Scheme names are lower-case letters only, so they are placed in the literal without
        ' escaping.
        conditionBuilder2.AddExpression(String.Format("{0} LIKE N'{1}://_%'", serverFieldName, scheme))
      Next scheme
    End If
    conditionBuilder.AddExpression(conditionBuilder2.ToString())
  End Sub 'AddSqlServerCheckExpression


  Public ReadOnly Property ValidSchemes As UriSchemeCollection
    Get
      Return myValidSchemes
    End Get
  End Property


  ''' <summary>
  '''   Discloses the System.Uri type name of the rich type to the datagate designer and runtime.
  ''' </summary>
  ''' <value>The text "System.Uri".</value>
  Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
    Get
      Return "System.Uri"
    End Get
  End Property 'DataGateRichTypeFullName


  Public Function ConvertToPoor(ByVal value As Uri) As String Implements IDataGateRichTyped(Of String, Uri).ConvertToPoor
    If value Is Nothing OrElse value.ToString().Length = 0 _
    Then
      Return String.Empty
    Else
      ' OriginalString keeps the text as entered rather than the normalized form.
      Return value.OriginalString
    End If
  End Function 'ConvertToPoor


  Public Function ConvertToRich(ByVal value As String) As Uri Implements IDataGateRichTyped(Of String, Uri).ConvertToRich
    If String.IsNullOrEmpty(value) Then
      Return Nothing
    Else
      ' The Uri constructor throws on text that is not a valid absolute URI.
      Return New Uri(value)
    End If
  End Function 'ConvertToRich


  Private ReadOnly myValidSchemes As UriSchemeCollection
End Class 'UriField

End Namespace 'MiraRex.ApplicationCreator.FieldTypes
