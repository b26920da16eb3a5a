Imports System.Globalization
Imports System.Text
Imports MiraRex.Utilities

Namespace FieldTypes

  ''' <summary>
  '''   Stores an array of values of an underlying <see
  '''   cref="Field">template field</see> in the database.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     Besides the array's properties, the template contains the values of
  '''     all elements in the array as serialized XML.
  '''   </para>
  ''' </remarks>
  '''
  Public Class MultiValueField

    Inherits SerializableValueField(Of Object())


    ''' <exclude />
    '''
    Private Sub NewInternal(ByVal template As Field, ByVal minElements As Integer, ByVal maxElements As Integer)

      ' Shared by both constructors. It runs after the base constructor, so a failed check leaves
      ' no usable instance.
      If template Is Nothing Then
        Throw New ArgumentNullException("template")
      End If

      ' Nullability belongs to the multi-value field itself. Every element is checked by the
      ' template and must hold a value.
      If template.IsNullable Then
        Throw New ArgumentException("template must not be nullable.", "template")
      End If

      If minElements < 0 Then
        Throw New ArgumentOutOfRangeException("minElements", "minElements must not be negative.")
      End If

      ' Establishes 0 <= MinElements <= MaxElements, which both property setters keep afterwards.
      If maxElements < minElements Then
        Throw New ArgumentOutOfRangeException("maxElements", "maxElements must not be smaller than minElements.")
      End If

      myTemplate = template
      myMinElements = minElements
      myMaxElements = maxElements

    End Sub


    ''' <summary>
    '''   Creates a new instance of the <see cref="MultiValueField" /> class or
    '''   a derived class and sets the field's name, nullability and template
    '''   as well as the minimum and maximum number of elements.
    ''' </summary>
    ''' <param name="name">
    '''   The field's name.
    ''' </param>
    ''' <param name="isNullable">
    '''   <see langword="True" /> if the field is nullable, <see
    '''   langword="False" /> otherwise.
    ''' </param>
    ''' <param name="template">
    '''   The field definition that defines the type of the field's elements.
    ''' </param>
    ''' <remarks>
    '''   <para>
    '''     The field will use the default minimum and maximum number of
    '''     elements (1 and Integer.MaxValue).
    '''   </para>
    ''' </remarks>
    ''' <exception cref="ArgumentNullException">
    '''   <paramref name="template" /> is a null reference (<see
    '''   langword="Nothing" /> in Visual Basic.
    ''' </exception>
    ''' <exception cref="ArgumentException">
    '''   <paramref name="template" /> is nullable.
    ''' </exception>
    '''
    Public Sub New(
          ByVal name As String, ByVal isNullable As Boolean,
          ByVal template As Field)

      ' NullValue is Nothing, so a NULL column deserializes to Nothing, not to an empty array.
      MyBase.New(name, isNullable, Nothing)
      ' With these defaults an empty array fails validation until MinElements is set to 0.
      NewInternal(template, 1, Integer.MaxValue)

    End Sub


    ''' <summary>
    '''   Creates a new instance of the <see cref="MultiValueField" /> class or
    '''   a derived class and sets the field's name, nullability and template
    '''   as well as the minimum and maximum number of elements.
    ''' </summary>
    ''' <param name="name">
    '''   The field's name.
    ''' </param>
    ''' <param name="isNullable">
    '''   <see langword="True" /> if the field is nullable, <see
    '''   langword="False" /> otherwise.
    ''' </param>
    ''' <param name="template">
    '''   The field definition that defines the type of the field's elements.
    ''' </param>
    ''' <param name="minElements">
    '''   The minimum number of elements required for the field, or
    '''   <paramref name="MultiValueField.MinElements" /> to leave this set to
    '''   its default value.
    ''' </param>
    ''' <param name="maxElements">
    '''   The maximum number of elements allowed for hte field, or
    '''   <paramref name="MultiValueField.MaxElements" /> to leave this set to
    '''   its default value.
    ''' </param>
    ''' <exception cref="ArgumentNullException">
    '''   <paramref name="template" /> is a null reference (<see
    '''   langword="Nothing" /> in Visual Basic.
    ''' </exception>
    ''' <exception cref="ArgumentException">
    '''   <paramref name="template" /> is nullable.
    ''' </exception>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''   <para>
    '''     <paramref name="minElements" /> is negative.
    '''   </para>
    '''   -or-
    '''   <para>
    '''     <paramref name="maxElements" /> is smaller than <paramref
    '''     name="minElements" />.
    '''   </para>
    ''' </exception>
    '''
    Public Sub New(
          ByVal name As String, ByVal isNullable As Boolean,
          ByVal template As Field,
          ByVal minElements As Integer, ByVal maxElements As Integer)

      MyBase.New(name, isNullable, Nothing)
      NewInternal(template, minElements, maxElements)

    End Sub


    ''' <summary>
    '''   Gets the field's underlying template.
    ''' </summary>
    ''' <value>
    '''   <para>
    '''     A <see cref="Field" /> that represents the type of the field's
    '''     elements.
    '''   </para>
    '''   <para>
    '''     This template should be used to retrieve formatting information, not
    '''     to store or retrieve values.
    '''   </para>
    ''' </value>
    ''' <remarks>
    '''   <para>
    '''     The template's name and nullability are not meaningful. Only the
    '''     field's friendly name and its type are used. These will be inserted
    '''     into the multi-value field's friendly name and formatted value as
    '''     appropriate.
    '''   </para>
    ''' </remarks>
    '''
    Public ReadOnly Property Template As Field
      Get
        Return myTemplate
      End Get
    End Property


    ''' <summary>
    '''   Gets or sets the minimum number of elements required for the field.
    ''' </summary>
    ''' <value>
    '''   The minimum number of elements required for the field. The default is
    '''   1.
    ''' </value>
    ''' <exception cref="PropertyOutOfRangeException">
    '''   <paramref name="value" /> is negative.
    ''' </exception>
    '''
    Public Property MinElements As Integer
      Get
        Return myMinElements
      End Get
      Set
        ' The setters keep 0 <= MinElements <= MaxElements. To move both bounds upward, for
        ' example from 1..3 to 5..8, set MaxElements first. The reverse order throws.
        If value < 0 Then
          Throw New PropertyOutOfRangeException(
              "MinElements must not be negative.")
        End If
        If value > myMaxElements Then
          Throw New PropertyOutOfRangeException(
              "MinElements must not be greater than MaxElements.")
        End If
        myMinElements = value
      End Set
    End Property


    ''' <summary>
    '''   Gets or sets the maximum number of elements allowed for the field.
    ''' </summary>
    ''' <value>
    '''   The maximum number of elements allowed for the field. The default is
    '''   Integer.MaxValue.
    ''' </value>
    ''' <exception cref="PropertyOutOfRangeException">
    '''   <paramref name="value" /> is smaller than <see cref="MinElements" />.
    ''' </exception>
    '''
    Public Property MaxElements As Integer
      Get
        Return myMaxElements
      End Get
      Set
        ' A non-negative MinElements also keeps MaxElements non-negative.
        If value < myMinElements Then
          Throw New PropertyOutOfRangeException(
              "MaxElements must not be smaller than MinElements.")
        End If
        myMaxElements = value
      End Set
    End Property


    ''' <summary>
    '''   Checks whether the field's value is correct.
    ''' </summary>
    ''' <param name="value">
    '''   The value to check.
    ''' </param>
    ''' <returns>
    '''   <para>
    '''     A string containing an error message if <paramref name="value" /> is
    '''     invalid, or String.Empty if <paramref name="value" /> is valid.
    '''   </para>
    ''' </returns>
    ''' <remarks>
    '''   <para>
    '''     This implementation checks that the value is either a multi-value
    '''     object or <paramref name="value" /> is a null reference (<see
    '''     langword="Nothing" /> in Visual Basic or Null / Empty if <see
    '''     cref="Field.IsNullable" /> is true. If <paramref name="value" /> is a
    '''     multi-value object, it checks whether the number of elements in
    '''     <paramref name="value" /> is between <see
    '''     cref="MultiValueField.MinElements" /> and <see
    '''     cref="MultiValueField.MaxElements" />, inclusive, and that all
    '''     elements are permitted by the field's <see
    '''     cref="MultiValueField.Template" />.
    '''   </para>
    '''   <note type="inheritinfo">
    '''     If you override this method, you should add any restrictions to the
    '''     logic of this method, so they will be in place for fields as well as
    '''     action parameters.
    '''   </note>
    ''' </remarks>
    '''
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim message As String

      ' Nullability and the other base checks come first. The count and element checks run only
      ' when these pass.
      message = MyBase.GetValueErrorMessage(value)

      If message.Length = 0 Then
        If (value IsNot Nothing) AndAlso (Not TypeOf value Is DBNull) Then
          Dim valueArray As Object() = TryCast(value, Object())

          If valueArray Is Nothing Then

            ' If the value is not an array, it is expected to be the
            ' serialized representation, so we have to deserialize it in order
            ' to analyze it.

            Try
              ' The recursive call checks the deserialized array with the same rules.
              Dim deserializedValue As Object() = Deserialize(value)
              message = GetValueErrorMessage(deserializedValue)
            Catch ex As Exception
              ' Any deserialization failure, including malformed XML, becomes a validation message
              ' instead of an exception.
              message = "Das Feld " & FriendlyName &
                  " hat ungültigen Inhalt: " & ex.Message
            End Try

          Else
            ' Elements are only checked when the count fits, so at most one kind of error is
            ' reported.
            If (valueArray.Length < myMinElements) OrElse
                (valueArray.Length > myMaxElements) Then
              Dim builder As StringBuilder

              builder = New StringBuilder()
              builder.Append("Das Feld ")
              builder.Append(FriendlyName)
              builder.Append(" muss ")

              If IsNullable Then
                builder.Append("frei bleiben oder ")
              End If

              Dim useElements As Boolean

              ' Worked messages: with 1..1, "genau 1 Element enthalten."; with
              ' 2..Integer.MaxValue, "mindestens 2 Elemente enthalten."; with 1..5, "zwischen 1
              ' und 5 Elemente enthalten." The singular is used only when the single bound shown
              ' is 1.
              If myMinElements = myMaxElements Then
                builder.Append("genau ")
                ' N0 applies the current culture's group separator. For example, 1000 shows as
                ' 1.000 under German settings.
                builder.Append(myMinElements.ToString("N0", CultureInfo.CurrentCulture))
                useElements = (myMinElements <> 1)

              ElseIf myMaxElements = Integer.MaxValue Then
                builder.Append("mindestens ")
                builder.Append(myMinElements.ToString("N0", CultureInfo.CurrentCulture))
                useElements = (myMinElements <> 1)

              Else
                builder.Append("zwischen ")
                builder.Append(myMinElements.ToString("N0", CultureInfo.CurrentCulture))
                builder.Append(" und ")
                builder.Append(myMaxElements.ToString("N0", CultureInfo.CurrentCulture))
                useElements = True
              End If

              If useElements Then
                builder.Append(" Elemente enthalten.")
              Else
                builder.Append(" Element enthalten.")
              End If

              message = builder.ToString()

            Else
              Dim index As Integer

              ' Stops at the first invalid element and reports its 1-based position. For example,
              ' the third element gives "Fehler beim 3. Eintrag".
              For index = 0 To valueArray.Length - 1
                message = Template.GetValueErrorMessage(valueArray(index))
                If message.Length > 0 Then
                  Return String.Format(CultureInfo.CurrentCulture,
                      "Fehler beim {0:N0}. Eintrag im Feld {1}: {2}",
                      index + 1, FriendlyName, message)
                End If
              Next
            End If

          End If

        End If
      End If

      Return message

    End Function


    ''' <summary>
    '''   Formats a value for display or printing.
    ''' </summary>
    ''' <param name="transaction">
    '''   The <see cref="Transaction" /> within which any database queries for
    '''   restrictions or calculations on other datasets will be executed, or a
    '''   null reference (<see langword="Nothing" /> in Visual Basic) if no
    '''   database access will be performed.
    ''' </param>
    ''' <param name="ignoreArbitraryRestrictions">
    '''   <para>
    '''     Passed on to the underlying template's formatting method.
    '''   </para>
    ''' </param>
    ''' <param name="value">
    '''   The value to be formatted.
    ''' </param>
    ''' <returns>
    '''   <para>
    '''     The formatted value expressed as a string.
    '''   </para>
    ''' </returns>
    ''' <remarks>
    '''   <para>
    '''     If <paramref name="transaction" /> is a null reference (<see
    '''     langword="Nothing" /> in Visual Basic), the underlying template's
    '''     formatting method will also be called with a null reference as
    '''     <paramref name="transaction" />, and thus might not output the
    '''     correct value, or fail.
    '''   </para>
    ''' </remarks>
    '''
    Public Overrides Function FormatValue(
      ByVal transaction As IDbTransaction,
      ByVal ignoreArbitraryRestrictions As Boolean,
      ByVal value As Object) As String

      ' NULL formats as empty text. An empty array is shown as "(keine)" below, so the two stay
      ' distinguishable.
      If (value Is Nothing) OrElse (TypeOf value Is DBNull) Then
        Return String.Empty

      Else

        ' If the value provided was a multi-value object, format it.
        ' Otherwise, it was possibly a string containing the serialization, so
        ' deserialize it.

        Dim multiValue As Object() = TryCast(value, Object())
        If multiValue Is Nothing Then
          ' Deserialize throws when the text is not a serialized Object array.
          Return FormatValue(transaction, ignoreArbitraryRestrictions, Deserialize(value))

        ElseIf multiValue.Length = 0 Then
          Return "(keine)"

        ElseIf multiValue.Length = 1 Then
          ' A single element is shown without the count prefix.
          Return myTemplate.FormatValue(
              transaction, ignoreArbitraryRestrictions, multiValue(0))

        Else
          Dim builder = New StringBuilder()

          For Each element As Object In multiValue
            ' The count prefixes the first element only. For example, elements A, B and C give "3
            ' gewählt - A, B, C".
            If builder.Length = 0 Then
              builder.Append(multiValue.Length.ToString("N0", CultureInfo.CurrentCulture))
              builder.Append(" gewählt - ")
            Else
              builder.Append(", ")
            End If

            builder.Append(myTemplate.FormatValue(
                transaction, ignoreArbitraryRestrictions, element))
          Next

          Return builder.ToString()
        End If

      End If

    End Function


    ''' <exclude />
    '''
    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(namedObjectToUse As INamedObject) As String
      ' Appends the template type name, for example " Template is a StringField.".
      Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) &
          " Template is a " & Me.Template.GetType().Name & "."
    End Function


    ''' <exclude />
    '''
    Public Overrides Sub AutoCreateSupplementalFields(args As AutoCreateSupplementalFieldsArgs)
      Dim numberOfEntriesFieldName As String

      ' The supplemental field is named after this one. For example, a field "Tags" gives
      ' "TagsNumberOfEntries".
      MyBase.AutoCreateSupplementalFields(args)
      numberOfEntriesFieldName = Name & "NumberOfEntries"
      ' The XPath matches the element names XmlSerializer writes for an Object array
      ' (ArrayOfAnyType/anyType). COALESCE yields 0 instead of NULL, fitting the non-nullable
      ' integer field with minimum 0.
      args.AddDefinition(
          New FieldTypes.IntegerField(numberOfEntriesFieldName, False, 0, Integer.MaxValue) With {
          .FriendlyName = String.Concat(FriendlyName, " - Anzahl der Einträge")
          },
          String.Format(
          "COALESCE((SELECT COUNT(*) FROM {0}.nodes('/ArrayOfAnyType/anyType') AS Entries(Entry)), 0)",
          Name)
          )
    End Sub


    ''' <summary>
    ''' Set only through NewInternal. No member reassigns the template afterwards.
    ''' </summary>
    Private myTemplate As Field
    Private myMinElements As Integer
    Private myMaxElements As Integer

  End Class

End Namespace
