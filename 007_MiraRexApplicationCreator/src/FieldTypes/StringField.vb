' Defines the general text field that the other field types in this document extend. It keeps a
' length range with 0 <= MinLength <= MaxLength, plus optional Like and regex patterns with a
' custom error text, and applies them in GetValueErrorMessage, whose German messages subclasses
' build on by calling it first. The same settings drive the SQL Server side: MaxLength chooses
' NVARCHAR(n) or NTEXT for the column and parameter, MinLength becomes a DATALENGTH check, and
' varying lengths add a computed AutoLength field. Other overrides format values as VB or SQL
' literals and map empty strings to DBNull.
Imports MiraRex.ApplicationCreator.BusinessRuleTypes
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.Text

Namespace FieldTypes
    Public Class StringField
        Inherits DefaultableField

        Private myMinLength As Integer
        Private myMaxLength As Integer

        ''' <summary>
        ''' The pattern and message strings are never Nothing, because the setters map Nothing to an
        ''' empty string; an empty pattern means that check is skipped.
        ''' </summary>
        Private myLikePattern As String = String.Empty
        Private myRegexPattern As String = String.Empty
        Private myPatternErrorMessage As String = String.Empty
        Private myRegexPatternOptions As RegexOptions = RegexOptions.None

        ''' <summary>
        ''' Only stored and exposed through SearchMiddleByDefault in this class; SystemUserNameField
        ''' turns it on.
        ''' </summary>
        Private mySearchMiddleByDefault As Boolean

        ''' <summary>
        ''' The only writer of the length bounds: every constructor and both length setters go
        ''' through it, so 0 &lt;= MinLength &lt;= MaxLength always holds, and a rejected call
        ''' leaves both bounds unchanged.
        ''' </summary>
        Public Sub SetRange(ByVal minLength As Integer, ByVal maxLength As Integer)
            If minLength < 0 Then _
                Throw New ArgumentOutOfRangeException("minLength darf nicht negativ sein.")
            If minLength > maxLength Then _
                Throw New ArgumentException("minLength muss kleiner oder gleich maxLength sein.")

            Me.myMinLength = minLength
            Me.myMaxLength = maxLength
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
                       ByVal minLength As Integer, ByVal maxLength As Integer)
            MyBase.New(name, isNullable)

            SetRange(minLength, maxLength)
        End Sub

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
                       ByVal minLength As Integer, ByVal maxLength As Integer, _
                       ByVal defaultValue As String)
            MyBase.New(name, isNullable)

            SetRange(minLength, maxLength)
            Me.DefaultValue = defaultValue
        End Sub

        ''' <summary>
        ''' The kind of text held: free text or narrow text of one short line.
        ''' </summary>
        Public Enum StringContentType
            Text
            NarrowText
        End Enum

        ''' <summary>
        ''' Chains to the four-argument constructor, where myContentType is initialised to Text,
        ''' then overwrites it. Note that this parameter order puts contentType between the two
        ''' lengths.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
                       ByVal minLength As Integer, ByVal contentType As StringContentType, ByVal maxLength As Integer)
            Me.New(name, isNullable, minLength, maxLength)
            myContentType = contentType
        End Sub

        Private myContentType As StringContentType = StringContentType.Text

        Public ReadOnly Property ContentType() As StringContentType
            Get
                Return myContentType
            End Get
        End Property

        ''' <summary>
        ''' Setting one bound alone is checked against the other, so raising MinLength above the
        ''' current MaxLength throws; widen MaxLength first.
        ''' </summary>
        Public Property MinLength() As Integer
            Get
                Return myMinLength
            End Get
            Set(ByVal value As Integer)
                SetRange(value, Me.myMaxLength)
            End Set
        End Property

        Public Property MaxLength() As Integer
            Get
                Return myMaxLength
            End Get
            Set(ByVal value As Integer)
                SetRange(Me.myMinLength, value)
            End Set
        End Property

        Public Property LikePattern() As String
            Get
                Return myLikePattern
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    myLikePattern = String.Empty
                Else
                    myLikePattern = value
                End If
            End Set
        End Property

        Public Property RegexPattern() As String
            Get
                Return myRegexPattern
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    myRegexPattern = String.Empty
                Else
                    myRegexPattern = value
                End If
            End Set
        End Property

        Public Property RegexPatternOptions() As RegexOptions
            Get
                Return myRegexPatternOptions
            End Get
            Set(ByVal value As RegexOptions)
                myRegexPatternOptions = value
            End Set
        End Property

        Public Property PatternErrorMessage() As String
            Get
                Return myPatternErrorMessage
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    myPatternErrorMessage = String.Empty
                Else
                    myPatternErrorMessage = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The default is stored untyped by the base class and converted with CStr on read.
        ''' </summary>
        Public Property DefaultValue() As String
            Get
                Return CStr(MyBase.UntypedDefaultValue)
            End Get
            Set(ByVal value As String)
                UntypedDefaultValue = value
            End Set
        End Property

        Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
            Dim messageBase As String
            messageBase = MyBase.GetValueErrorMessage(value)
            ' Further checks run only if the base accepted the value and it is not DBNull;
            ' otherwise the base message, possibly empty, is returned unchanged.
            If messageBase.Length = 0 And Not Convert.IsDBNull(value) Then
                If TypeOf value Is String Then
                    Dim stringValue As String
                    If Convert.IsDBNull(value) Then
                        stringValue = String.Empty
                    Else
                        stringValue = CStr(value)
                    End If
                    Dim allowedToBeFree As String
                    ' A nullable field inserts "frei bleiben oder " into each message. For
                    ' example, nullable with MinLength 2, MaxLength 5 and value "a" gives "Das
                    ' Feld X muss frei bleiben oder zwischen 2 und 5 Zeichen lang sein."; N0
                    ' formats the numbers with the current culture's grouping.
                    If IsNullable Then
                        allowedToBeFree = "frei bleiben oder "
                    Else
                        allowedToBeFree = String.Empty
                    End If
                    If stringValue.Length < myMinLength Or stringValue.Length > myMaxLength Then
                        If myMinLength = myMaxLength Then
                            Return String.Format("Das Feld {0} muss {1}genau {2} Zeichen lang sein.", _
                                                 FriendlyName, allowedToBeFree, myMinLength.ToString("N0"))
                        Else
                            Return String.Format("Das Feld {0} muss {1}zwischen {2} und {3} Zeichen lang sein.", _
                                                 FriendlyName, allowedToBeFree, myMinLength.ToString("N0"), myMaxLength.ToString("N0"))
                        End If
                    Else
                        ' AndAlso binds tighter than OrElse, so this fails when a set Like pattern
                        ' does not match or a set regex does not match. Both patterns must be
                        ' satisfied when set, and either failure yields the custom message or the
                        ' generic one.
                        If (myLikePattern.Length > 0) AndAlso (Not stringValue Like myLikePattern) OrElse _
                              (myRegexPattern.Length > 0) AndAlso (Not Regex.IsMatch(stringValue, myRegexPattern, myRegexPatternOptions)) Then
                            If myPatternErrorMessage.Length = 0 Then
                                Return String.Format("Das Feld {0} muss {1}einen gültigen Inhalt haben.", _
                                                     FriendlyName, allowedToBeFree)
                            Else
                                Return myPatternErrorMessage
                            End If
                        End If
                    End If
                Else
                    Return "Das Feld " & FriendlyName & " ist kein Text."
                End If
            End If
            Return messageBase
        End Function

        Public Overrides ReadOnly Property VbTypeName() As String
            Get
                Return "String"
            End Get
        End Property

        ''' <summary>
        ''' Produces a VB string literal by doubling embedded quotes, so He said "hi" becomes "He
        ''' said ""hi"""; Nothing and DBNull both give the empty literal.
        ''' </summary>
        Public Overrides Function FormatValueForVb(ByVal value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return """"""
            Else
                Return """" & CStr(value).Replace("""", """""") & """"
            End If
        End Function

        Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
            If Convert.IsDBNull(value) Then
                Return SqlScriptBuilder.FormatStringForSqlServer(Nothing)
            Else
                Return SqlScriptBuilder.FormatStringForSqlServer(CStr(value))
            End If
        End Function

        ''' <summary>
        ''' Records tableAlias.alias once in potentialGroupByExpressions when a collection is
        ''' passed. For a nullable field it wraps the column as COALESCE(t.&lt;alias&gt;, N''), so
        ''' NULL reads as an empty string.
        ''' </summary>
        Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, _
             ByVal potentialGroupByExpressions As StringCollection) As String
            Dim groupByExpression As String = tableAliasToUse & "." & GetAliasInFindView()
            If (Not potentialGroupByExpressions Is Nothing) AndAlso (Not potentialGroupByExpressions.Contains(groupByExpression)) Then
                potentialGroupByExpressions.Add(groupByExpression)
            End If
            Dim builder As New StringBuilder()
            If IsNullable Then
                builder.Append("COALESCE(")
            End If
            builder.Append(tableAliasToUse)
            builder.Append("."c)
            builder.Append(GetAliasInFindView())
            If IsNullable Then
                builder.Append(", N'')")
            End If
            Return builder.ToString()
        End Function

        ''' <summary>
        ''' DATALENGTH counts bytes and NVARCHAR stores two bytes per UTF-16 code unit, so MinLength
        ''' 3 becomes DATALENGTH(x) &gt;= 6. The check is skipped for NTEXT columns and when
        ''' MinLength is 0, and no upper bound is added here.
        ''' </summary>
        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
            MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

            If MaxLength <= SqlScriptCreator.MaxNvarcharLength AndAlso MinLength > 0 Then
                If IsNullable Then
                    conditionBuilder.AddExpression(String.Format("{0} IS NULL OR DATALENGTH({0}) >= {1}", serverFieldName, MinLength * 2))
                Else
                    conditionBuilder.AddExpression(String.Format("DATALENGTH({0}) >= {1}", serverFieldName, MinLength * 2))
                End If
            End If
        End Sub

        Public Overrides ReadOnly Property DataType() As Type
            Get
                Return String.Empty.GetType()
            End Get
        End Property

        ''' <summary>
        ''' The same MaxNvarcharLength threshold is used in CreateSqlServerParameter and
        ''' AddSqlServerCheckExpression; keep them in step so the column type, parameter type and
        ''' check agree.
        ''' </summary>
        Public Overrides ReadOnly Property SqlServerTypeName() As String
            Get
                If MaxLength <= SqlScriptCreator.MaxNvarcharLength Then
                    Return "NVARCHAR(" & MaxLength.ToString() & ")"
                Else
                    Return "NTEXT"
                End If
            End Get
        End Property

        Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
            If MaxLength <= SqlScriptCreator.MaxNvarcharLength Then
                Return New SqlParameter(Name, SqlDbType.NVarChar)
            Else
                Return New SqlParameter(Name, SqlDbType.NText)
            End If
        End Function

        ''' <summary>
        ''' VB code text used as the null value in generated DataGate accessors, in the getter and
        ''' setter as selected by DataGateFieldStyle.
        ''' </summary>
        Protected Overrides ReadOnly Property DataGateNullValueCode() As String
            Get
                Return "String.Empty"
            End Get
        End Property

        Protected Overrides ReadOnly Property DataGateFieldStyle() As DataGateFieldStyles
            Get
                Return DataGateFieldStyles.UseNullCodeInGetterForReferenceType Or DataGateFieldStyles.UseNullCodeInSetter
            End Get
        End Property

        Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, _
                     "{0} Minimal length {1:N0}, maximal length {2:N0}.", _
                     MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse), MinLength, MaxLength)
        End Function

        ''' <summary>
        ''' Empty strings are stored as DBNull, so this path never writes an empty string. The value
        ''' must be Nothing or a String, since DirectCast throws for any other type, DBNull
        ''' included.
        ''' </summary>
        Public Overrides Function ConvertToDatabaseRepresentation(ByVal value As Object) As Object
            If value Is Nothing OrElse DirectCast(value, String).Length = 0 Then
                Return DBNull.Value
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' Cuts to the first MaxLength characters, so MaxLength 5 turns "abcdefg" into "abcde";
        ''' Nothing becomes an empty string.
        ''' </summary>
        Public Function TrimToMaxLength(ByVal value As String) As String
            If value Is Nothing Then
                Return String.Empty
            Else
                If value.Length > MaxLength Then
                    Return value.Substring(0, MaxLength)
                Else
                    Return value
                End If
            End If
        End Function

        ''' <summary>
        ''' Object overload for database values: Nothing and DBNull become DBNull, and anything else
        ''' is converted with CStr and trimmed by the String overload.
        ''' </summary>
        Public Function TrimToMaxLength(ByVal value As Object) As Object
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return DBNull.Value
            Else
                Return TrimToMaxLength(CStr(value))
            End If
        End Function

        Public Overrides ReadOnly Property SupportsMinMaxComputations() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Adds an integer field named Name &amp; "AutoLength", e.g. TitleAutoLength, computed on
        ''' the server as DATALENGTH / 2, which is the character count, with this field's range and
        ''' nullability. It is skipped when MinLength equals MaxLength, because the length is then
        ''' constant.
        ''' </summary>
        Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
            If args Is Nothing Then _
                Throw New ArgumentNullException("args")
            MyBase.AutoCreateSupplementalFields(args)

            If MinLength <> MaxLength Then
                args.AddDefinition(New IntegerField(Name & "AutoLength", IsNullable, MinLength, MaxLength) With {
                                       .FriendlyName = FriendlyName & " - Textlänge"},
                                   "DATALENGTH({0}) / 2", Name)
            End If
        End Sub

        Public Property SearchMiddleByDefault() As Boolean
            Get
                Return mySearchMiddleByDefault
            End Get
            Set(ByVal value As Boolean)
                mySearchMiddleByDefault = value
            End Set
        End Property
    End Class
End Namespace
