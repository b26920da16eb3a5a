' Holds text that may contain placeholders of the form {Name}, limited to identifiers given at
' construction. Validation scans brace pairs from left to right and reports the first unclosed or
' unknown placeholder. The FillTemplates methods check the values and the template, then replace
' each {key} textually. The strict variants throw TemplateStringFieldException when a "{" remains
' after replacement, while the tolerant variant leaves it in place. The default-value variant
' first substitutes a default for empty values.
Imports MiraRex.Utilities.Collections
Imports System.Collections.Generic
Imports System.Text

Namespace FieldTypes



  Public Class TemplateStringField
    Inherits StringField

    ''' <summary>
    ''' Each identifier string is wrapped in a TemplateIdentifier. The collection already exists
    ''' because field initializers run right after MyBase.New.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer, ParamArray validTemplateIdentifiers As String())

      MyBase.New(name, isNullable, minLength, maxLength)

      For Each validTemplateIdentifier As String In validTemplateIdentifiers

        myValidTemplateIdentifiers.Add(New TemplateIdentifier(validTemplateIdentifier))
      Next
    End Sub

#Region "GetValueErrorMessage"

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim errorMessage As String

      Dim startIndex As Integer


      errorMessage = MyBase.GetValueErrorMessage(value)


      ' startIndex starts at 0 and moves past each closing brace, so placeholders are checked in
      ' order.
      If ((errorMessage.Length = 0) AndAlso (Not (Convert.IsDBNull(value)))) Then

        Dim stringValue As String


        stringValue = DirectCast(value, String)


        Do

          Dim index As Integer


          index = stringValue.IndexOf("{", startIndex)

          If (index < 0) Then Exit Do

          Dim endIndex As Integer


          ' The closing brace is searched from the opening one on, so "{a{b}" yields the
          ' identifier "a{b". A "}" without a preceding "{" is never reported.
          endIndex = stringValue.IndexOf("}", index)

          If (endIndex < 0) Then
            Return ("Zu jedem { muss auch ein } angegeben werden.")
          End If

          Dim templateIdentifierAsString As String


          ' Text strictly between the braces. "{}" yields "", which must itself be a valid
          ' identifier.
          templateIdentifierAsString = stringValue.Substring(index + 1, endIndex - index - 1)

          If (Not (myValidTemplateIdentifiers.Contains(templateIdentifierAsString))) Then
            Dim result As StringBuilder


            result = New StringBuilder

            Dim foundCount As Boolean = False

            ' For "{Foo}" with identifiers Name and Date, the message names 'Foo' and lists "Name,
            ' Date".
            For Each templateIdentifier As TemplateIdentifier In myValidTemplateIdentifiers
              If (result.Length = 0) Then
                result.Append("Sie haben den Platzhalter '")
                result.Append(templateIdentifierAsString)
                result.Append("' angegeben. Es sind aber nur folgende Platzhalter möglich: ")
              Else
                result.Append(", ")
              End If

              result.Append(templateIdentifier.Name)

              foundCount = True
            Next

            ' With no identifiers defined, the loop appended nothing, so the message says that
            ' none exist.
            If (Not (foundCount)) Then
              result.Append("Für dieses Feld wurden keine Platzhalter definiert")
            End If

            result.Append("."c)

            Return (result.ToString())
          End If

          startIndex = endIndex + 1
        Loop
      End If


      Return (errorMessage)
    End Function

#End Region


    Private myValidTemplateIdentifiers As New TemplateIdentifierCollection(True)


    Public ReadOnly Property ValidTemplateIdentifiers() As TemplateIdentifierCollection

      Get
        Return myValidTemplateIdentifiers
      End Get
    End Property


    ''' <summary>
    ''' Throwing counterpart of the validation scan. The indexer by name returns Nothing for an
    ''' unknown identifier.
    ''' </summary>
    Private Sub CheckForValidTemplateIdentifiers(ByVal template As String)

      Dim index As Integer = template.IndexOf("{")

      Do While (index <> -1)
        Dim endIndex As Integer
        Dim templateName As String


        ' Steps past "{" so that the searches for "}" and for the next "{" start inside the
        ' placeholder.
        index += 1

        endIndex = template.IndexOf("}", index)
        If (endIndex < 0) Then
          Throw (New TemplateStringFieldException("Each { in template must be followed by a }"))
        End If
        templateName = template.Substring(index, endIndex - index).ToString()

        If (myValidTemplateIdentifiers(templateName) Is Nothing) Then
          Throw (New TemplateStringFieldException("Item " & templateName & " is no valid template identifier"))
        End If

        index = template.IndexOf("{", index)
      Loop
    End Sub

    ''' <summary>
    ''' Copies the values, replacing Nothing or empty values with defaultValue. For example, A=""
    ''' and B="x" with default "-" give A="-" and B="x".
    ''' </summary>
    Private Function GetValueDefault(ByVal values As TemplateValueCollection, ByVal defaultValue As String) As TemplateValueCollection
      Dim result As New TemplateValueCollection


      For Each keyValue As KeyValuePair(Of String, String) In values
        If (String.IsNullOrEmpty(keyValue.Value)) Then
          result.Add(keyValue.Key, defaultValue)
        Else
          result.Add(keyValue.Key, keyValue.Value)
        End If
      Next

      Return (result)
    End Function

    Private Function FillTemplates(ByVal template As String, ByVal values As TemplateValueCollection, ByVal ignoreMissingValues As Boolean) As String

      If (template Is Nothing) Then Throw (New ArgumentNullException("template"))
      If (values Is Nothing) Then Throw (New ArgumentNullException("values"))


      ' Every key must be a valid identifier and every value non-Nothing before the template is
      ' touched.
      For Each keyValue As KeyValuePair(Of String, String) In values
        If (myValidTemplateIdentifiers(keyValue.Key) Is Nothing) Then
          Throw (New TemplateStringFieldException("Item " & keyValue.Key & " is no valid template identifier"))
        End If

        If (keyValue.Value Is Nothing) Then
          Throw (New TemplateStringFieldException("Item " & keyValue.Key & " has no value"))
        End If
      Next

      Me.CheckForValidTemplateIdentifiers(template)


      Dim result As String

      result = template

      ' Plain text replacement, applied one key after another.
      For Each keyValue As KeyValuePair(Of String, String) In values
        result = result.Replace("{" & keyValue.Key & "}", keyValue.Value)
      Next


      ' Any "{" left after replacement counts as an unfilled placeholder, including one that came
      ' from a value. Example: "{A}-{B}" with only A="1" throws here in strict mode, while
      ' tolerant mode returns "1-{B}".
      If ((result.IndexOf("{") <> -1) OrElse (result.IndexOf("{") <> -1)) Then
        If (Not (ignoreMissingValues)) Then
          Throw (New TemplateStringFieldException("Not a value for each keys in template"))
        End If
      End If


      Return (result)
    End Function

    Public Function FillTemplatesStrict(ByVal template As String, ByVal values As TemplateValueCollection) As String

      Return (FillTemplates(template, values, False))
    End Function

    ''' <summary>
    ''' Empty values become defaultValue, but keys absent from values still leave their
    ''' placeholders, which makes the strict fill throw.
    ''' </summary>
    Public Function FillTemplatesStrict(ByVal template As String, ByVal values As TemplateValueCollection, ByVal defaultValue As String) As String

      If (defaultValue Is Nothing) Then Throw (New ArgumentNullException("defaultValue"))

      Dim newValues As TemplateValueCollection


      newValues = Me.GetValueDefault(values, defaultValue)

      Return (FillTemplates(template, newValues, False))
    End Function

    Public Function FillTemplatesTolerant(ByVal template As String, ByVal values As TemplateValueCollection) As String

      Return (FillTemplates(template, values, True))
    End Function

  End Class

End Namespace
