' Field that stores a list of values as an XML-serialized Object array, checking and displaying
' each element through a template field. The constructors validate the template and the
' element-count limits through NewInternal. GetValueErrorMessage and FormatValue accept either the
' array or its serialized form; they deserialize the latter and call themselves again. The limits
' can be changed later through properties that keep the minimum at or below the maximum.
Imports System
Imports System.Text
Imports MiraRex.Utilities

Namespace FieldTypes

  Public Class MultiValueField
    Inherits SerializableValueField(Of Object())

    Private myTemplate As Field
    Private myMinElements As Integer
    Private myMaxElements As Integer

    ''' <summary>
    ''' Both constructors call this after the base constructor has run. The template must exist and
    ''' must not be nullable, and the limits must satisfy 0 &lt;= min &lt;= max.
    ''' </summary>
    Private Sub NewInternal(ByVal template As Field, ByVal minElements As Integer, ByVal maxElements As Integer)
      If template Is Nothing Then
        Throw New ArgumentNullException("template")
      End If
      If template.IsNullable Then
        Throw New ArgumentException("template must not be nullable.", "template")
      End If

      If minElements < 0 Then
        Throw New ArgumentOutOfRangeException("minElements", "minElements must not be negative.")
      End If
      If maxElements < minElements Then
        Throw New ArgumentOutOfRangeException("maxElements", "maxElements must not be smaller than minElements.")
      End If

      myTemplate = template
      myMinElements = minElements
      myMaxElements = maxElements
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal template As Field)
      MyBase.New(name, isNullable, Nothing)
      ' Defaults to at least one element with no upper limit. Integer.MaxValue as the maximum also
      ' selects the "mindestens" wording in the error message.
      Me.NewInternal(template, 1, Integer.MaxValue)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal template As Field, ByVal minElements As Integer, ByVal maxElements As Integer)
      MyBase.New(name, isNullable, Nothing)
      Me.NewInternal(template, minElements, maxElements)
    End Sub


    ' Eine Schablone, anhand der einzelne Werte überprüft, gespeichert und angezeigt
    ' werden.

    Public ReadOnly Property Template As Field
      Get
        Return myTemplate
      End Get
    End Property


    ' Die Mindestanzahl an Werten, die dieses Feld enthalten muss.

    Public Property MinElements As Integer
      Get
        Return myMinElements
      End Get
      Set(ByVal value As Integer)
        ' The setters keep 0 <= MinElements <= MaxElements. When raising both limits, set
        ' MaxElements first, or the MinElements setter will reject the new value.
        If value < 0 Then
          Throw New PropertyOutOfRangeException("MinElements must not be negative.")
        ElseIf value > myMaxElements Then
          Throw New PropertyOutOfRangeException("MinElements must not be greater than MaxElements.")
        Else
          myMinElements = value
        End If
      End Set
    End Property

    ' Die Höchstanzahl an Werten, die dieses Feld enthalten darf.

    Public Property MaxElements As Integer
      Get
        Return myMaxElements
      End Get
      Set(ByVal value As Integer)
        ' A negative maximum is rejected indirectly, because MinElements is never negative.
        If value < myMinElements Then
          Throw New PropertyOutOfRangeException("MaxElements must not be smaller than MinElements.")
        Else
          myMaxElements = value
        End If
      End Set
    End Property


    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String = MyBase.GetValueErrorMessage(value)
      ' The count and element checks run only when the base reports no error and a value is
      ' present.
      If result.Length = 0 AndAlso
         value IsNot Nothing AndAlso Not IsDBNull(value) Then

        ' Deserialize if necessary.
        Dim array As Object() = TryCast(value, Object())
        If array Is Nothing Then
          ' A value that is not an array is deserialized and checked again, which gives one level
          ' of recursion.
          Return GetValueErrorMessage(Me.Deserialize(value))
        End If

        ' A count outside the limits produces a German message. For example, min = max = 1 gives
        ' "genau 1 Element", min 2 with an unlimited maximum gives "mindestens 2 Elemente", and
        ' min 1 with max 3 gives "zwischen 1 und 3 Elemente".
        If Not (array.Length >= myMinElements AndAlso array.Length <= myMaxElements) Then
          Dim message As New StringBuilder()
          message.Append("Das Feld ")
          message.Append(FriendlyName)
          message.Append(" muss ")
          If IsNullable Then
            message.Append("frei bleiben oder ")
          End If

          Dim pluralRequired As Boolean
          If myMinElements = myMaxElements Then
            message.Append("genau ")
            message.Append(myMinElements.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
            pluralRequired = myMinElements <> 1

          ElseIf myMaxElements = Integer.MaxValue Then
            message.Append("mindestens ")
            message.Append(myMinElements.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
            pluralRequired = myMinElements <> 1

          Else
            message.Append("zwischen ")
            message.Append(myMinElements.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
            message.Append(" und ")
            message.Append(myMaxElements.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
            pluralRequired = True

          End If

          If pluralRequired Then
            message.Append(" Elemente enthalten.")
          Else
            message.Append(" Element enthalten.")
          End If

          Return message.ToString()

        Else
          ' Elements are checked in order, and the first failure is reported with its 1-based
          ' position. For example, a bad third element gives "Fehler beim 3. Eintrag ...".
          For i As Integer = 0 To array.Length - 1

            result = Me.Template.GetValueErrorMessage(array(i))
            If result.Length > 0 Then
              Return String.Format(System.Globalization.CultureInfo.CurrentCulture, "Fehler beim {0:N0}. Eintrag im Feld {1}: {2}", i + 1, FriendlyName, result)
            End If

          Next
          Return String.Empty
        End If

      Else
        Return result
      End If
    End Function


    ' Gibt einen Anzeigetext für einen Wert des Felds zurück.
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      If value Is Nothing OrElse IsDBNull(value) Then
        Return String.Empty
      End If

      Dim array As Object() = TryCast(value, Object())

      ' Serialized input takes the same deserialize-and-retry route as in validation.
      If array Is Nothing Then
        Return Me.FormatValue(transaction, ignoreArbitraryRestrictions, Me.Deserialize(value))

      ElseIf array.Length = 0 Then
        ' An empty list shows "(keine)", and a single element shows only the template's text, with
        ' no count.
        Return "(keine)"

      ElseIf array.Length = 1 Then
        Return myTemplate.FormatValue(transaction, ignoreArbitraryRestrictions, array(0))

      Else
        Dim message As New StringBuilder()
        ' For several elements the count comes first, so three elements give "3 gewählt - A, B,
        ' C", with each part formatted by the template.
        For Each element As Object In array
          If message.Length = 0 Then
            message.Append(array.Length.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
            message.Append(" gewählt - ")
          Else
            message.Append(", ")
          End If
          message.Append(myTemplate.FormatValue(transaction, ignoreArbitraryRestrictions, element))
        Next
        Return message.ToString()
      End If
    End Function


    ' Gibt den für die Dokumentation relevanten Text des Kommentars für DataGate-
    ' Properties zurück.

    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
      ' Adds the runtime type name of the template to the documentation text.
      Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) &
             " Template is a " & Me.Template.GetType().Name &
             "."
    End Function

  End Class

End Namespace
