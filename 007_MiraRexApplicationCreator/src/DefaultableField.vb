Option Explicit On
Option Strict On

''' <summary>Base class for <see cref="Field"/> classes that support default values (<see cref="UntypedDefaultValue"/>).</summary>
Public MustInherit Class DefaultableField
  Inherits Field

  ''' <summary>
  ''' Creates a new instance of a <c>DefaultableField</c>.
  ''' </summary>
  ''' <param name="name">The name of the field.</param>
  ''' <param name="isNullable">Set this parameter to <c>True</c> if the field should be nullable, e.g. if the database field should be able to contain null/Nothing/DBNull values.</param>
  Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name, isNullable)
  End Sub

#Region "Default value"

  ''' <summary>Contains the default value for this field. If it is <c>Nothing</c>, this field has no default value.</summary>
  ''' <remarks>
  ''' <para>Do not access this variable directly! Instead, use the <see cref="UntypedDefaultValue"/> property.</para>
  ''' <para>The Nothingness of this variable denotes unset HasDefault value. A value not Nothing denotes HasDefault = True on this variable's type.</para>
  ''' </remarks>
  Private myUntypedDefaultValue As Object

  ''' <summary>
  ''' Specifies if the field has a default value. If you try to set this property to <c>True</c> but no default value is specified, an exception is thrown.
  ''' </summary>
  Public Property HasDefault() As Boolean
    Get
      ' HasDefault has no field of its own. It is derived from whether a default value is
      ' stored, so the two can never disagree.
      Return myUntypedDefaultValue IsNot Nothing
    End Get
    Set(ByVal value As Boolean)
      ' Setting False drops the stored value. Setting True does nothing when a default already
      ' exists and throws otherwise, because there is no value to derive it from; assign
      ' UntypedDefaultValue instead.
      If value = False Then
        myUntypedDefaultValue = Nothing
      ElseIf myUntypedDefaultValue Is Nothing Then
        Throw New InvalidOperationException("HasDefault kann nicht direkt auf True gesetzt werden.")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Specifies the field's default value as an object. If <see cref="HasDefault"/> is <c>False</c> (which implies that no
  ''' default value is stored and that <b>UntypedDefaultValue</b> returns <c>Nothing</c>), setting a non-<c>Nothing</c>
  ''' value to <b>UntypedDefaultValue</b> sets <see cref="HasDefault"/> to <c>True</c>.
  ''' </summary>
  ''' <exception cref="ArgumentException">The given <paramref name="value"/> is an invalid default value.</exception>
  Public Property UntypedDefaultValue() As Object
    Get
      Return myUntypedDefaultValue
    End Get
    Set(ByVal value As Object)
      ' An empty message means the value is valid, and only then is it stored. A rejected value
      ' therefore leaves the previous default in place.
      Dim errorMessage As String = GetValueErrorMessage(value)
      If errorMessage.Length = 0 Then
        myUntypedDefaultValue = value
      Else
        Throw New ArgumentException("Der Defaultwert ist ungültig. " & errorMessage)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Removes the default value.
  ''' </summary>
  ''' <remarks>
  ''' <para>After calling this method, <see cref="DefaultableField.HasDefault"/> returns <c>False</c>
  ''' and the <see cref="DefaultableField.UntypedDefaultValue"/> property returns <c>Nothing</c>.</para>
  ''' </remarks>
  Public Sub RemoveDefaultValue()
    myUntypedDefaultValue = Nothing
  End Sub

#End Region ' Default value

#Region "Conversion to server"

  ''' <summary>
  ''' Gets the field's definition for SQL Server as SQL code. This method takes care of nullability and the possibility
  ''' to define a default value.
  ''' </summary>
  ''' <param name="fieldNameFillLength">Length to which the first part (typically the field name and field type) of the
  ''' resulting string is filled with blanks. This helps to better align output.</param>
  ''' <returns>The SQL code for SQL Server's CREATE DATABASE or ALTER TABLE statement.</returns>
  Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String
    Dim result As String = MyBase.GetSqlServerFieldScript(fieldNameFillLength)

    ' Appends a named default constraint after the base definition, e.g. " CONSTRAINT <name>
    ' DEFAULT(<formatted value>)".
    If [HasDefault] Then
      result &= String.Format(" CONSTRAINT {0} DEFAULT({1})", SqlServer.SqlScriptCreator.GetDefaultConstraintName(Me), Me.FormatValueForSqlServer(UntypedDefaultValue))
    End If

    Return result
  End Function

#End Region ' Conversion to server

#Region "Conversion to client"

  Protected Overrides ReadOnly Property DataGateFieldStyle() As DataGateFieldStyles
    Get
      ' Reference types need no nullable wrapping. Value types get Nullable(Of T) in getter,
      ' setter and property type unless the field is non-nullable and has a default; only that
      ' combination keeps the plain type.
      If DataType.IsClass Then
        Return DataGateFieldStyles.None
      ElseIf [IsNullable] Or Not [HasDefault] Then
        Return DataGateFieldStyles.TreatAsNullableInGetterForValueType Or DataGateFieldStyles.UseNullableTypeInSetterTypeParameter Or DataGateFieldStyles.UseNullableTypeAsPropertyType
      Else
        Return DataGateFieldStyles.None
      End If
    End Get
  End Property

  ''' <summary>
  ''' Returns a text beginning with [def. 'x'] or [no def.] and ending with [.] indicating if the field has a default value.
  ''' </summary>
  ''' <param name="namedObjectToUse">An object to decide on display names / friendly names.</param>
  ''' <returns>A text beginning with [def. ] or [no def.] and ending with [.]</returns>
  Protected Overridable Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
    If Me.HasDefault Then
      ' Line breaks are flattened to "|" and & is escaped for the XML comment. CRLF is collapsed
      ' first so it yields one "|", not two: "a&b" CRLF "c" becomes "a&amp;b|c".
      Return "Default value is " & Me.FormatValue(Me.UntypedDefaultValue).Replace(vbCrLf, vbCr).Replace(ControlChars.Lf, ControlChars.Cr).Replace(ControlChars.Cr, "|"c).Replace("&", "&amp;") & "."
    Else
      Return "No default value."
    End If
  End Function

  Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
    Return MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse) & " " & Me.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
  End Function

#End Region ' Conversion to client

#Region "Comparisons"

  Public Overrides ReadOnly Property NullOrDefaultValue() As Object
    Get
      ' Without a default, DBNull.Value is returned rather than Nothing.
      If Me.HasDefault Then Return Me.UntypedDefaultValue Else Return DBNull.Value
    End Get
  End Property

#End Region ' Comparisons

End Class
