' Validates a text column that holds an absolute URI, optionally limited to a set of schemes. The
' constructors fill a UriSchemeCollection whose Validate accepts only lowercase ASCII letters, and
' an empty collection accepts any scheme. GetValueErrorMessage applies the rules with Uri parsing
' and VB Like patterns. AddSqlServerCheckExpression expresses the same scheme and "://" shape with
' SQL LIKE, and both read ValidSchemes. The rich type is System.Uri, built from the stored text
' and written back as its original string.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Imports MiraRex.ApplicationCreator.Tables
Imports MiraRex.Configuration
Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities.StringHandling

Namespace FieldTypes
    Partial Public Class UriField
        Inherits StringField
        Implements IDataGateRichTyped(Of String, Uri)

        Public Sub New(name As String, isNullable As Boolean, maxLength As Integer)
            MyBase.New(name, isNullable, 1, maxLength)
            myValidSchemes = New UriSchemeCollection()
        End Sub

        ''' <summary>
        ''' With httpHttpsOnly False the collection stays empty, which accepts every scheme rather
        ''' than none.
        ''' </summary>
        Public Sub New(name As String, isNullable As Boolean, maxLength As Integer, httpHttpsOnly As Boolean)
            MyBase.New(name, isNullable, 1, maxLength)
            myValidSchemes = New UriSchemeCollection()
            If httpHttpsOnly Then
                With myValidSchemes
                    .Add("http")
                    .Add("https")
                End With
            End If
        End Sub

        ''' <summary>
        ''' Each scheme goes through UriSchemeCollection.Validate, so an empty scheme or one with
        ''' characters outside a–z makes the constructor throw InvalidOperationException.
        ''' </summary>
        Public Sub New(name As String, isNullable As Boolean, maxLength As Integer, ParamArray validSchemes As String())
            MyBase.New(name, isNullable, 1, maxLength)
            myValidSchemes = New UriSchemeCollection()
            For Each scheme As String In validSchemes
                myValidSchemes.Add(scheme)
            Next
        End Sub

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
        Public Overrides Function GetValueErrorMessage(value As Object) As String
            ' URI checks run only when the base checks passed and the value is not DBNull.
            Dim result As String = MyBase.GetValueErrorMessage(value)
            If result.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
                Try
                    Dim uriString As String = DirectCast(value, String)
                    If uriString <> uriString.Trim() Then
                        result = "Die URI darf keine führenden oder nachfolgenden Leerschritte haben."
                    Else
                        ' This parse uses the text after ReplaceUmlautsAndDiacritics, while the
                        ' scheme branch below parses the unchanged text; any parse that throws is
                        ' turned into a message by the Catch.
                        Dim parsedUri As New Uri(StringExtensions.ReplaceUmlautsAndDiacritics(uriString))
                        If Not parsedUri.IsWellFormedOriginalString() Then
                            result = "Dies ist keine gültige URI."
                        ElseIf myValidSchemes.Count = 0 Then
                            If Not (uriString Like "?*://?*") Then
                                result = "Dies ist keine gültige URI."
                            End If
                        Else
                            parsedUri = New Uri(uriString)
                            If Not myValidSchemes.Contains(parsedUri.Scheme) Then
                                result = "Das Schema " & parsedUri.Scheme & " ist für dieses Feld nicht zugelassen."
                            Else
                                uriString = uriString.ToUpper()
                                If myValidSchemes.Where(Function(scheme) uriString Like scheme.ToUpper() & "://?*").FirstOrDefault() Is Nothing Then
                                    result = "Dies ist keine gültige URI."
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception, such as a failed Uri parse, becomes the message text.
                    result = ex.Message
                End Try
                If result.Length > 0 Then
                    ' Every error, including exception messages, gets the same example input
                    ' appended.
                    result &= " Gültig wäre eine Eingabe wie beispielsweise: https://www.beispielfirma.example"
                End If
            End If
            Return result
        End Function

        Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder, serverFieldName As String)
            MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)
            Dim schemeConditions As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            If IsNullable Then
                schemeConditions.AddExpression(serverFieldName & " IS NULL")
            End If
            If myValidSchemes.Count = 0 Then
                schemeConditions.AddExpression(serverFieldName & " LIKE N'_%://_%'")
            Else
                For Each scheme As String In myValidSchemes
                    schemeConditions.AddExpression(String.Format("{0} LIKE N'{1}://_%'", serverFieldName, scheme))
                Next
            End If
            conditionBuilder.AddExpression(schemeConditions.ToString())
        End Sub

        Public ReadOnly Property ValidSchemes As UriSchemeCollection
            Get
                Return myValidSchemes
            End Get
        End Property

        Protected Default Overrides ReadOnly Property DataGateRichTypeFullName(nullable As Boolean) As String
            Get
                Return "System.Uri"
            End Get
        End Property

        ''' <summary>
        ''' Returns OriginalString so the stored text is what was parsed rather than the normalized
        ''' ToString form; a null or empty URI stores an empty string.
        ''' </summary>
        Public Function ConvertToPoor(value As Uri) As String Implements IDataGateRichTyped(Of String, Uri).ConvertToPoor
            If value Is Nothing OrElse value.ToString().Length = 0 Then
                Return String.Empty
            Else
                Return value.OriginalString
            End If
        End Function

        ''' <summary>
        ''' Empty text maps to Nothing; other text goes to the Uri constructor, which throws on text
        ''' it cannot parse.
        ''' </summary>
        Public Function ConvertToRich(value As String) As Uri Implements IDataGateRichTyped(Of String, Uri).ConvertToRich
            If String.IsNullOrEmpty(value) Then
                Return Nothing
            Else
                Return New Uri(value)
            End If
        End Function

        Public Class UriSchemeCollection
            Inherits UniqueReferenceItemsCollection(Of String)

            ''' <summary>
            ''' Content checks run only after the base Validate accepts, and its False is returned
            ''' unchanged. Anything outside a–z, such as "HTTP" or "svn+ssh", throws instead of
            ''' returning False.
            ''' </summary>
            Protected Overrides Function Validate(targetIndex As Integer, item As String) As Boolean
                If MyBase.Validate(targetIndex, item) Then
                    If String.IsNullOrEmpty(item) Then
                        Throw New InvalidOperationException("The scheme passed must not be empty.")
                    End If
                    For index As Integer = 0 To item.Length - 1
                        Dim ch As Char = item(index)
                        If Asc(ch) < 97 OrElse Asc(ch) > 122 Then
                            Throw New InvalidOperationException("The scheme passed must contain lower-case letters only.")
                        End If
                    Next
                    Return True
                Else
                    Return False
                End If
            End Function
        End Class
    End Class
End Namespace
