' Base for text fields: it holds a length range and optional VB Like and regex patterns, and
' produces German validation messages. It also formats VB and SQL Server literals, supplies the
' SQL Server column type and check expression, and converts values for the database. MinLength and
' MaxLength both go through SetRange, so the range stays valid. A MaxLength of 4000 is the switch
' between NVARCHAR(n) and NTEXT for the type name, the parameter type and the length check. Empty
' text is written to the database as DBNull.
Imports MiraRex.ApplicationCreator.SqlServer

Imports System.Text
Imports System.Text.RegularExpressions

Namespace FieldTypes

  Public Class StringField
    Inherits DefaultableField


#Region "Constructors"

#Region "Constructors which set no default value"

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer)

      MyBase.New(name, isNullable)

      SetRange(minLength, maxLength)
    End Sub

#End Region

#Region "Constructors which set a default value"

    ''' <summary>
    ''' Same as the other constructor, then stores defaultValue through DefaultValue into the base's
    ''' untyped default.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer, ByVal defaultValue As String)

      MyBase.New(name, isNullable)

      SetRange(minLength, maxLength)
      Me.DefaultValue = defaultValue
    End Sub

#End Region

#End Region


#Region "MinLength, MaxLength, SetRange"

    ''' <summary>
    ''' SetRange keeps the invariant 0 &lt;= myMinLength &lt;= myMaxLength.
    ''' </summary>
    Private myMinLength As Integer

    Private myMaxLength As Integer

    Public Property MinLength() As Integer

      Get
        Return (myMinLength)
      End Get

      Set(ByVal value As Integer)

        ' The setter passes the current maximum, so a new minimum above it throws. With range
        ' 1–10, set MaxLength to 30 before setting MinLength to 20.
        Me.SetRange(value, myMaxLength)
      End Set
    End Property

    Public Property MaxLength() As Integer

      Get
        Return (myMaxLength)
      End Get

      Set(ByVal value As Integer)

        Me.SetRange(myMinLength, value)
      End Set
    End Property

    ''' <summary>
    ''' Both bounds are checked before either is assigned, so a failing call leaves the range
    ''' unchanged.
    ''' </summary>
    Public Sub SetRange(ByVal minLength As Integer, ByVal maxLength As Integer)

      If (minLength < 0) Then Throw (New ArgumentOutOfRangeException("minLength darf nicht negativ sein."))
      If (minLength > maxLength) Then Throw (New ArgumentException("minLength muss kleiner oder gleich maxLength sein."))

      myMinLength = minLength
      myMaxLength = maxLength
    End Sub

#End Region

#Region "LikePattern"

    Private myLikePattern As String = String.Empty

    ''' <summary>
    ''' Nothing is stored as an empty string, and an empty pattern turns the Like check off.
    ''' </summary>
    Public Property LikePattern() As String

      Get
        Return (myLikePattern)
      End Get
      Set(ByVal value As String)

        If (value Is Nothing) Then
          myLikePattern = String.Empty
        Else
          myLikePattern = value
        End If
      End Set
    End Property

#End Region

#Region "RegexPattern, RegexPatternOptions"

    Private myRegexPattern As String = String.Empty

    Private myRegexPatternOptions As RegexOptions = RegexOptions.None

    ''' <summary>
    ''' Same normalization as LikePattern: empty disables the regex check. Regex.IsMatch finds a
    ''' match anywhere in the value unless the pattern is anchored.
    ''' </summary>
    Public Property RegexPattern() As String

      Get
        Return (myRegexPattern)
      End Get
      Set(ByVal value As String)

        If (value Is Nothing) Then
          myRegexPattern = String.Empty
        Else
          myRegexPattern = value
        End If
      End Set
    End Property

    Public Property RegexPatternOptions() As RegexOptions

      Get
        Return (myRegexPatternOptions)
      End Get

      Set(ByVal value As RegexOptions)

        myRegexPatternOptions = value
      End Set
    End Property

#End Region

#Region "PatternErrorMessage"

    Private myPatternErrorMessage As String = String.Empty

    ''' <summary>
    ''' Replaces the generic "gültigen Inhalt" message when a Like or regex pattern fails; when
    ''' empty, the generic message is used.
    ''' </summary>
    Public Property PatternErrorMessage() As String

      Get
        Return (myPatternErrorMessage)
      End Get

      Set(ByVal value As String)

        If (value Is Nothing) Then
          myPatternErrorMessage = String.Empty
        Else
          myPatternErrorMessage = value
        End If
      End Set
    End Property

#End Region

#Region "DefaultValue"

    ''' <summary>
    ''' Typed view of the base's UntypedDefaultValue.
    ''' </summary>
    Public Property DefaultValue() As String

      Get
        Return (CType(Me.UntypedDefaultValue, String))
      End Get
      Set(ByVal value As String)

        Me.UntypedDefaultValue = value
      End Set
    End Property

#End Region


#Region "GetValueErrorMessage"

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String

      Dim errorMessage As String

      ' Base errors take priority. This method adds its own checks only when the base reported
      ' nothing and the value is not DBNull.
      errorMessage = MyBase.GetValueErrorMessage(value)

      If ((errorMessage.Length = 0) And (Not (Convert.IsDBNull(value)))) Then

        If (TypeOf (value) Is String) Then

          Dim stringValue As String

          Dim prefix As String

          If (Convert.IsDBNull(value)) Then
            stringValue = String.Empty
          Else
            stringValue = CType(value, String)
          End If


          ' For nullable fields, the messages add a phrase saying that the field may also stay
          ' empty.
          If (Me.IsNullable) Then
            prefix = "frei bleiben oder "
          Else
            prefix = String.Empty
          End If


          If ((stringValue.Length < myMinLength) Or (stringValue.Length > myMaxLength)) Then

            ' Range 5–5 yields the "genau 5" message, while range 1–50 yields "zwischen 1 und 50".
            ' N0 formats with the current culture's digit grouping.
            If (Me.myMinLength = Me.myMaxLength) Then
              Return (String.Format("Das Feld {0} muss {1}genau {2} Zeichen lang sein.", Me.FriendlyName, prefix, myMinLength.ToString("N0")))
            Else
              Return (String.Format("Das Feld {0} muss {1}zwischen {2} und {3} Zeichen lang sein.", Me.FriendlyName, prefix, myMinLength.ToString("N0"), myMaxLength.ToString("N0")))
            End If
          End If


          ' Both patterns must pass, and an empty pattern counts as passing. The Like check uses
          ' VB's Like operator syntax.
          If (((myLikePattern.Length <= 0) OrElse (stringValue Like myLikePattern)) AndAlso ((myRegexPattern.Length <= 0) OrElse (Regex.IsMatch(stringValue, myRegexPattern, myRegexPatternOptions)))) Then
            Return (errorMessage)
          Else
            If (myPatternErrorMessage.Length = 0) Then
              Return (String.Format("Das Feld {0} muss {1}einen gültigen Inhalt haben.", Me.FriendlyName, prefix))
            Else
              Return (myPatternErrorMessage)
            End If
          End If
        Else
          ' Any value that is neither String nor DBNull gets this message.
          Return ("Das Feld " & Me.FriendlyName & " ist kein Text.")
        End If
      End If

      Return (errorMessage)
    End Function

#End Region


#Region "VbTypeName"

    Public Overrides ReadOnly Property VbTypeName() As String

      Get
        Return ("String")
      End Get
    End Property

#End Region

#Region "FormatValueForVb"

    ''' <summary>
    ''' Produces a VB string literal with embedded quotes doubled, so He said "hi" becomes "He said
    ''' ""hi""". Nothing and DBNull both become "".
    ''' </summary>
    Public Overrides Function FormatValueForVb(ByVal value As Object) As String

      If ((value Is Nothing) OrElse (Convert.IsDBNull(value))) Then
        Return ("""""")
      Else
        Return ("""" & DirectCast(value, String).Replace("""", """""") & """")
      End If
    End Function

#End Region

#Region "FormatValueForSqlServer"

    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String

      ' Escaping and the NULL case are left to SqlScriptBuilder.FormatStringForSqlServer, which
      ' receives Nothing for DBNull.
      If (Convert.IsDBNull(value)) Then
        Return (SqlScriptBuilder.FormatStringForSqlServer(Nothing))
      Else
        Return (SqlScriptBuilder.FormatStringForSqlServer(DirectCast(value, String)))
      End If
    End Function

#End Region


#Region "GetSqlToStringExpression"

    ''' <summary>
    ''' Returns alias.column, wrapped as COALESCE(alias.column, N'') for nullable fields so that
    ''' NULL reads as empty text. For example, alias t and column Name give "COALESCE(t.Name, N'')".
    ''' </summary>
    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String

      Dim fullName As String

      fullName = tableAliasToUse & "." & Me.GetAliasInFindView()

      ' Records the plain column reference once in the caller's group-by candidates, when a
      ' collection is given.
      If ((Not (potentialGroupByExpressions Is Nothing)) AndAlso (Not (potentialGroupByExpressions.Contains(fullName)))) Then potentialGroupByExpressions.Add(fullName)


      With New StringBuilder

        If (Me.IsNullable) Then .Append("COALESCE(")

        .Append(tableAliasToUse)
        .Append("."c)
        .Append(Me.GetAliasInFindView())

        If (Me.IsNullable) Then .Append(", N'')")

        Return (.ToString())
      End With
    End Function

#End Region


#Region "AddSqlServerCheckExpression"

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)

      MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

      ' DATALENGTH counts bytes, two per NVARCHAR character, so MinLength 3 becomes DATALENGTH >=
      ' 6. The check is skipped for NTEXT columns (MaxLength above 4000) and when MinLength is 0.
      If ((Me.MaxLength <= 4000) AndAlso (Me.MinLength > 0)) Then

        If (Me.IsNullable) Then
          conditionBuilder.AddExpression(String.Format("{0} IS NULL OR DATALENGTH({0}) >= {1}", serverFieldName, Me.MinLength * 2))
        Else
          conditionBuilder.AddExpression(String.Format("DATALENGTH({0}) >= {1}", serverFieldName, Me.MinLength * 2))
        End If
      End If
    End Sub

#End Region


#Region "DataType, SqlServerTypeName, CreateSqlServerParameter"

    Public Overrides ReadOnly Property DataType() As System.Type

      Get
        Return (String.Empty.GetType)
      End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String

      Get
        ' 4000 is the largest explicit NVARCHAR length, and longer fields use NTEXT. This
        ' threshold must match the one in CreateSqlServerParameter and
        ' AddSqlServerCheckExpression.
        If (Me.MaxLength <= 4000) Then
          Return ("NVARCHAR(" & Me.MaxLength.ToString() & ")")
        Else
          Return ("NTEXT")
        End If
      End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter

      If (Me.MaxLength <= 4000) Then
        Return (New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.NVarChar))
      Else
        Return (New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.NText))
      End If
    End Function

#End Region


#Region "DataGate"

    ''' <summary>
    ''' Code text used as the null substitute in generated DataGate code for this field.
    ''' </summary>
    Protected Overrides ReadOnly Property DataGateNullValueCode() As String
      Get
        Return ("String.Empty")
      End Get
    End Property

    Protected Overrides ReadOnly Property DataGateFieldStyle() As DataGateFieldStyles
      Get
        Return (CType(DataGateFieldStyles.UseNullCodeInGetterForReferenceType Or DataGateFieldStyles.UseNullCodeInSetter, DataGateFieldStyles))
      End Get
    End Property

    Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String

      ' InvariantCulture keeps the numbers independent of the current culture, producing for
      ' example "Minimal length 1, maximal length 4,000."
      Return (String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} Minimal length {1:N0}, maximal length {2:N0}.", MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse), Me.MinLength, Me.MaxLength))
    End Function

#End Region

#Region "ConvertToDatabaseRepresentation"

    ''' <summary>
    ''' Nothing and "" both map to DBNull, so empty text is stored as NULL. A non-String value makes
    ''' DirectCast throw InvalidCastException.
    ''' </summary>
    Public Overrides Function ConvertToDatabaseRepresentation(ByVal value As Object) As Object

      Dim stringValue As String = DirectCast(value, String)

      ' The default value is DbNull.Value:
      If ((value Is Nothing) OrElse (stringValue.Length = 0)) Then
        Return (DBNull.Value)
      Else
        Return (value)
      End If
    End Function

    ''' <summary>
    ''' Nothing becomes "", and longer text is cut to MaxLength; with MaxLength 5, "abcdefg" becomes
    ''' "abcde".
    ''' </summary>
    Public Function TrimToMaxLength(value As String) As String
      Dim stringValue As String = value

      If (stringValue Is Nothing) Then
        Return (String.Empty)
      Else
        If (stringValue.Length > Me.MaxLength) Then
          Return (stringValue.Substring(0, Me.MaxLength))
        Else
          Return (stringValue)
        End If
      End If
    End Function

    ''' <summary>
    ''' Database-side variant: Nothing and DBNull stay DBNull, and every other value goes through
    ''' the String overload.
    ''' </summary>
    Public Function TrimToMaxLength(value As Object) As Object

      If ((value Is Nothing) OrElse (Convert.IsDBNull(value))) Then
        Return (DBNull.Value)
      Else
        Return (TrimToMaxLength(DirectCast(value, String)))
      End If
    End Function

#End Region


    Public Overrides ReadOnly Property SupportsMinMaxComputations() As Boolean

        Get
            Return True
        End Get
    End Property


#Region "AutoCreateSupplementalFields"

    Public Overrides Sub AutoCreateSupplementalFields(args As AutoCreateSupplementalFieldsArgs)
      If args Is Nothing Then Throw (New System.ArgumentNullException("args"))

      MyBase.AutoCreateSupplementalFields(args)

      ' A fixed-length field gets no length field, since every value would have the same length.
      If (Me.MinLength <> Me.MaxLength) Then
        ' Example: field Title with range 1–50 gets an IntegerField TitleAutoLength with range
        ' 1–50, computed as DATALENGTH(Title) / 2, which turns bytes back into characters.
        Dim field As Field = New IntegerField(Me.Name & "AutoLength", Me.IsNullable, Me.MinLength, Me.MaxLength)
        field.FriendlyName = Me.FriendlyName & " - Textlänge"

        args.AddDefinition(field, "DATALENGTH({0}) / 2", Me.Name)
      End If
    End Sub

    Public Property SearchMiddleByDefault As Boolean
#End Region


  End Class

End Namespace
