' Builds filter conditions for ad-hoc analyses and turns them into SQL Server expressions. Each
' condition keeps its comparison values and checks them against input fields built from its
' parent's field. When text is built, each condition adds one bracketed expression to a
' ConditionBuilder, using either literal values or named parameters from the
' CommandBuilderContext. The value setters turn DBNull into Nothing, ignore unchanged values,
' check new ones and raise a description change. ConditionBaseCollection gathers the aggregate or
' the non-aggregate conditions of one FieldInfo, and RuntimeParameterDefinition links an input
' field name to a calculator for runtime values.
Imports System.Text
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities

Namespace AdHocAnalysis

   ''' <summary>
   ''' Tests the parent field for equality with one value, or for NULL when no value is set, and can
   ''' be negated through Inverted.
   ''' </summary>
   Public Class EqualsCondition
      Inherits ConditionBase

      ' Der in diesem Vergleich verwendete InputField zum Einlesen des
      ' Vergleichswerts.
      Private myInputField As InputField

      ' Der Wert zum Vergleich
      Private myValue As Object

      ''' <summary>
      ''' Checks a candidate value against the input field and throws ArgumentException with the
      ''' field's message when it is rejected. It reads myInputField directly rather than the
      ''' InputField property, so it does not create the input fields; before PopulateInputFields
      ''' has run it checks nothing.
      ''' </summary>
      Private Sub CheckValue(ByVal value As Object)
         If Not myInputField Is Nothing AndAlso Not myInputField.Field Is Nothing Then
            Dim message As String

            ' Wenn im Criteria DBNull.Value verwendet wird, muss die 
            ' Fehlermeldung ggf. angepasst werden ("Leerstring nicht 
            ' erlaubt", "EMail-Wert erwartet", ...)
            If value Is Nothing Then
               ' Nothing is passed on as DBNull.Value so that the field reports its own rule for
               ' empty values.
               message = myInputField.Field.GetValueErrorMessage(DBNull.Value)
            Else
               message = myInputField.Field.GetValueErrorMessage(value)
            End If

            ' Only a non-empty message counts as an error.
            If message.Length > 0 Then
               Throw New ArgumentException(message)
            End If
         End If
      End Sub


      ' <summary>
      ' Erzeugt eine neue Condition für einen Vergleich auf Gleichheit.
      ' </summary>
      Public Sub New()
      End Sub

      ''' <summary>
      ''' Goes through the Value property, so the value is normalised and checked just as a later
      ''' assignment would be.
      ''' </summary>
      Public Sub New(ByVal value As Object)
         Me.Value = value
      End Sub

      ''' <summary>
      ''' The value is set first and the flag afterwards; the flag only affects the operator prefix
      ''' and the description text.
      ''' </summary>
      Public Sub New(ByVal value As Object, ByVal inverted As Boolean)
         Me.New(value)
         Me.Inverted = inverted
      End Sub

      ''' <summary>
      ''' Calls EnsureInputFields before returning, so callers get the field created by
      ''' PopulateInputFields even if nothing else has asked for it yet.
      ''' </summary>
      Public ReadOnly Property InputField() As InputField
         Get
            EnsureInputFields()
            Return myInputField
         End Get
      End Property

      ''' <summary>
      ''' Adds one bracketed expression to the builder, preceded by whatever GetNotOperator returns.
      ''' For a column [t].[Amount] with value 5 in literal mode it produces "([t].[Amount] = "
      ''' followed by FormatValueForSqlServer's text for 5 and ")". With no value it produces
      ''' "([t].[Amount] IS NULL)".
      ''' </summary>
      Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext, ByVal builder As ConditionBuilder)
         Dim result As New StringBuilder

         result.Append(GetNotOperator())
         result.Append("(")

         Dim qualifiedName As String = Parent.GetQualifiedName(context)
         ' Aggregate conditions compare the group calculation of the column, not the raw column.
         If Me.IsAggregateCondition Then
            qualifiedName = Parent.GetGroupCalculationExpression(qualifiedName)
         End If

         result.Append(qualifiedName)

         ' Wenn die Runtime ein runtime-Parameterwert an den Wert des 
         ' Criteriums gebunden ist, muss an dieser Stelle der nachbearbeitete
         ' Wert des Input-Fields aus dem Kontext abgerufen werden.
         Dim value = context.GetRuntimeParameterValue(InputField, myValue)

         ' The runtime value can come back as DBNull even though the Value setter stores Nothing,
         ' so both are checked. SQL's "= NULL" never matches, which is why IS NULL is used
         ' instead.
         If value Is Nothing OrElse Convert.IsDBNull(value) Then
            result.Append(" IS NULL")
         Else
            ' Literal mode writes the value into the SQL text, formatted by the input field.
            If context.UseLiteralValuesForParameters Then
               result.Append(" = ")
               result.Append(InputField.Field.FormatValueForSqlServer(value))
            Else
               ' Wir verwenden die Nativen Sql-Parameter des Servers,
               ' um den Casting- oder Conversions-Fehlermöglichkeiten aus
               ' dem Weg zu gehen. 
               result.Append(" = @")
               ' Parameter mode asks the context for a parameter name for this input field and
               ' value; the context supplies the value itself when the command runs.
               result.Append(context.GetInputFieldParameterName(InputField, value))
            End If
         End If

         result.Append(")")

         ' The builder joins this fragment with the expressions of the other conditions.
         builder.AddExpression(result.ToString)
      End Sub

      ''' <summary>
      ''' Produces text such as "caption = value" or "caption ist leer", with InvertedText in
      ''' between and the aggregation prefix in front of the field name.
      ''' </summary>
      Public Overrides ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
         Get
            Dim caption As String = GetAggregationGroupCalculationFriendlyPrefix() & Parent.Field.FriendlyName

            If myValue Is Nothing Then
               Return caption & " ist " & InvertedText & "leer"
            Else
               Return caption & " " & InvertedText & "= " & myInputField.Field.FormatValue(myValue)
            End If
         End Get
      End Property

      ''' <summary>
      ''' Picks the type of the input field. A count aggregate compares a whole number from 0 to
      ''' Integer.MaxValue whatever the column type is. A primary key field is compared through a
      ''' ReferenceField on the parent field's parent. Any other field is compared through a clone
      ''' of the parent field.
      ''' </summary>
      Protected Overrides Sub PopulateInputFields()
         Dim field As Field

         If Parent.GroupCalculation = FieldInfo.GroupCalculationType.Count AndAlso Me.IsAggregateCondition Then
            field = New IntegerField("Count", True, 0, Integer.MaxValue)
            field.FriendlyName = "Anzahl"

         ElseIf TypeOf Parent.Field Is PrimaryKeyField Then
            ' Für einen Vergleich mit dem PseudoPrimärschlüsselfeld eines Masterdetailfelds
            ' wird eine Referenzierung auf das Mastertableteil verwendet.
            ' Der Wert des Feldes muss daher vom Typ Object (nicht int32) sein, 
            ' um NULL (Nothing) als Wert zulassen
            field = New ReferenceField(Parent.Field.Parent, True, ReferenceField.ReferenceType.OneToMany, False)

         Else
            field = Parent.Field.Clone(True)
         End If

         ' Keeps the added input field so CheckValue, BuildCommandText and the description can
         ' reach it directly.
         myInputField = InputFields.Add(field)
      End Sub

      ''' <summary>
      ''' Always counts as used, because an empty value still produces an IS NULL test.
      ''' </summary>
      Public Overrides ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean
         Get
            Return True
         End Get
      End Property

      ' <summary>
      ' Derived classes that hold Value settings belonging to referenced objects
      ' must check values being set in here to be sure that the referenced objects
      ' have not been reset to Nothing.
      ' </summary>
      ' <remarks>
      ' See comment in classes that derive from QueryDefinition.Condition.
      ' </remarks>
      Private Sub EqualsCondition_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
         ' Checks the stored value again when the parent changes and throws if the current input
         ' field rejects it.
         CheckValue(Me.myValue)
      End Sub

      ''' <summary>
      ''' This condition has only one input field, so the argument is ignored and both directions go
      ''' through Value, including its checks.
      ''' </summary>
      Default Protected Overrides Property NativeValue(ByVal inputField As InputField) As Object
         Get
            Return Me.Value
         End Get
         Set(ByVal Value As Object)
            Me.Value = Value
         End Set
      End Property

      Public Property Value() As Object
         Get
            Return myValue
         End Get
         Set(ByVal value As Object)
            ' Empty values are always stored as Nothing, and the description and SQL branches test
            ' for Nothing.
            If Convert.IsDBNull(value) Then value = Nothing

            ' An unchanged value skips the check and raises no DescriptionChanged event.
            If Not MiraRex.ApplicationCreator.Field.AreValuesEqual(value, myValue) Then
               ' The check runs before the assignment, so a rejected value leaves the old value in
               ' place.
               CheckValue(value)

               myValue = value

               OnDescriptionChanged(EventArgs.Empty)
            End If
         End Set
      End Property
   End Class

   ''' <summary>
   ''' Lets the find view supplement for the parent field build the SQL, while this class supplies
   ''' the value, the negation and the parameter handling.
   ''' </summary>
   Public Class FindViewSupplementCondition
      Inherits ConditionBase

      ' Der in diesem Vergleich verwendete InputField zum Einlesen des
      ' Vergleichswerts.
      Private myInputField As InputField

      ' Der Wert zum Vergleich
      Private myValue As Object

      Public Sub New()
      End Sub

      Public Sub New(ByVal value As Object)
         Me.Value = value
      End Sub

      Public Sub New(ByVal value As Object, ByVal inverted As Boolean)
         Me.New(value)
         Me.Inverted = inverted
      End Sub

      Public ReadOnly Property InputField() As InputField
         Get
            EnsureInputFields()
            Return myInputField
         End Get
      End Property

      Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext, ByVal builder As ConditionBuilder)
         ' The supplement is looked up by the parent field in the find view of the parent's table.
         Dim supplement As FindViewSupplementBase = Parent.Parent.Table.FindView.Supplements(Parent.Field)

         ' Wenn die Runtime ein runtime-Parameterwert an den Wert des 
         ' Criteriums gebunden ist, muss an dieser Stelle der nachbearbeitete
         ' Wert des Input-Fields aus dem Kontext abgerufen werden.
         Dim value As Object = context.GetRuntimeParameterValue(InputField, myValue)

         ' Unlike EqualsCondition, an empty value is not turned into IS NULL here; the supplement
         ' receives DBNull.Value and decides for itself.
         If value Is Nothing Then value = DBNull.Value

         ' This first call only decides whether a criterion exists; when it returns Nothing,
         ' nothing is added to the builder.
         Dim criteria = supplement.CreateCriteria(value)

         If Not criteria Is Nothing Then
            Dim expression As StringBuilder
            ' In parameter mode the criterion is built again with the placeholder "@name", so the
            ' parameter name is only requested when it will be used.
            If Not context.UseLiteralValuesForParameters Then
               Dim parameterName = context.GetInputFieldParameterName(InputField, value)
               criteria = supplement.CreateCriteria(value, "@" & parameterName)
            End If

            ' Ergebnis des CreateCriteria-Aufrufs berücksichtigen
            expression = New StringBuilder
            expression.Append(GetNotOperator)
            expression.Append("(")
            ' Alias für alle Spalten des Teiltabellenzweigs ermitteln:
            expression.Append(criteria.GetSqlServerExpression(New SqlServerCriteriaStatementStyle(context.GetTableAlias(Parent.Parent), context.UseLiteralValuesForParameters)))
            expression.Append(")")

            ' The supplement's expression is wrapped in brackets with the NOT prefix and uses the
            ' table alias of the parent's parent.
            builder.AddExpression(expression.ToString)
         End If
      End Sub
      
      ''' <summary>
      ''' Builds the supplement's criterion the same way BuildCommandText does, to choose between
      ''' the "(leerer Zusatzfilter)" text and the supplement's friendly name followed by the
      ''' formatted value.
      ''' </summary>
      Public Overrides ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
         Get
            Dim supplement As FindViewSupplementBase = Parent.Parent.Table.FindView.Supplements(Parent.Field)
            If supplement.CreateCriteria(If(myValue Is Nothing, DBNull.Value, myValue)) Is Nothing Then
               Return "(leerer Zusatzfilter)"
            Else
               Return Parent.Parent.Table.FindView.Supplements(Parent.Field).FriendlyName & ": " & InvertedText & Parent.Field.FormatValue(myValue)
            End If
         End Get
      End Property

      ''' <summary>
      ''' Always counts as used, even when the supplement produces no criterion.
      ''' </summary>
      Public Overrides ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean
         Get
            Return True
         End Get
      End Property

      ' <summary>
      ' Derived classes that hold Value settings belonging to referenced objects
      ' must check values being set in here to be sure that the referenced objects
      ' have not been reset to Nothing.
      ' </summary>
      ' <remarks>
      ' See comment in classes that derive from QueryDefinition.Condition.
      ' </remarks>
      Private Sub EqualsCondition_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
         ' Checks the stored value again after a parent change; the check is skipped while no
         ' input field has been created.
         CheckValue(Me.myValue)
      End Sub

      ''' <summary>
      ''' There is one input field, so the argument is ignored and Value does the work.
      ''' </summary>
      Default Protected Overrides Property NativeValue(ByVal inputField As InputField) As Object
         Get
            Return Me.Value
         End Get
         Set(ByVal Value As Object)
            Me.Value = Value
         End Set
      End Property

      Protected Overrides Sub PopulateInputFields()
         ' A clone of the parent field is used as the input field, with the parent field's
         ' IsNullable passed to Clone, whereas EqualsCondition passes True.
         myInputField = InputFields.Add(Parent.Field.Clone(Parent.Field.IsNullable))
      End Sub

      ''' <summary>
      ''' Same rule as in EqualsCondition: Nothing is checked as DBNull.Value, and a non-empty
      ''' message throws ArgumentException.
      ''' </summary>
      Private Sub CheckValue(ByVal value As Object)
         If Not myInputField Is Nothing AndAlso Not myInputField.Field Is Nothing Then
            Dim message As String

            ' Wenn im Criteria DBNull.Value verwendet wird, muss die 
            ' Fehlermeldung ggf. angepasst werden ("Leerstring nicht 
            ' erlaubt", "EMail-Wert erwartet", ...)
            If value Is Nothing Then
               message = myInputField.Field.GetValueErrorMessage(DBNull.Value)
            Else
               message = myInputField.Field.GetValueErrorMessage(value)
            End If

            If message.Length > 0 Then
               Throw New ArgumentException(message)
            End If
         End If
      End Sub

      ''' <summary>
      ''' Turns DBNull into Nothing, ignores unchanged values, checks the new value before storing
      ''' it and then raises DescriptionChanged.
      ''' </summary>
      Public Property Value() As Object
         Get
            Return myValue
         End Get
         Set(ByVal value As Object)
            If Convert.IsDBNull(value) Then value = Nothing

            If Not MiraRex.ApplicationCreator.Field.AreValuesEqual(value, myValue) Then
               CheckValue(value)

               myValue = value

               OnDescriptionChanged(EventArgs.Empty)
            End If
         End Set
      End Property
   End Class

   ' <summary>
   ' Basisklasse für FieldTypeChecking...Condition-Klassen.
   ' </summary>
   Partial Public MustInherit Class FieldTypeCheckingConditionBase(Of TField)
      Inherits ConditionBase

      ''' <summary>
      ''' Protected, so only derived condition classes can be created.
      ''' </summary>
      Protected Sub New()
      End Sub

      ''' <summary>
      ''' Runs Check after every parent change and every change of the aggregate flag, so both
      ''' events lead to the same check.
      ''' </summary>
      Private Sub TypeCheckingConditionBase_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
         Check()
      End Sub

      Private Sub FieldTypeCheckingConditionBase_IsAggregateConditionChanged(sender As Object, e As EventArgs) Handles Me.IsAggregateConditionChanged
         Check()
      End Sub
   End Class

   ' <summary>
   ' Kriterium eines Abfragefilters (Query Criteria), das auf Werte in einen bestimmten Bereich (from-to) testet.
   ' </summary>
   Public Class RangeCondition
      Inherits FieldTypeCheckingConditionBase(Of RangeValidatingField)

      ' Der InputField für den unteren Bereichswert
      Private myFromInputField As InputField

      ' Der InputField für den oberen Bereichswert
      Private myToInputField As InputField

      ' Der untere Bereichswert
      Private myFromValue As Object

      ' Der obere Bereichswert
      Private myToValue As Object

      ''' <summary>
      ''' Both bounds are checked against the From input field; the To field is a clone of it (see
      ''' PopulateInputFields), so they share the same validation rules.
      ''' </summary>
      Private Sub CheckValue(ByVal value As Object)
         If Not myFromInputField Is Nothing AndAlso Not myFromInputField.Field Is Nothing Then
            Dim message As String

            ' Wenn im Criteria DBNull.Value verwendet wird, muss die 
            ' Fehlermeldung ggf. angepasst werden ("Leerstring nicht 
            ' erlaubt", "EMail-Wert erwartet", ...)
            If value Is Nothing Then
               message = myFromInputField.Field.GetValueErrorMessage(DBNull.Value)
            Else
               message = myFromInputField.Field.GetValueErrorMessage(value)
            End If

            If message.Length > 0 Then
               Throw New ArgumentException(message)
            End If
         End If
      End Sub


      Public Sub New()
      End Sub

      ''' <summary>
      ''' Each bound goes through its property setter, so both are normalised and checked.
      ''' </summary>
      Public Sub New(ByVal fromValue As Object, ByVal toValue As Object)
         Me.FromValue = fromValue
         Me.ToValue = toValue
      End Sub

      Public Sub New(ByVal fromValue As Object, ByVal toValue As Object, ByVal inverted As Boolean)
         Me.New(fromValue, toValue)
         Me.Inverted = inverted
      End Sub

      ''' <summary>
      ''' Builds an inclusive range test. With only a From value it emits "&gt;=", with only a To
      ''' value "&lt;=", and with both "BETWEEN x AND y", which in SQL includes both ends. For
      ''' example, From 10 and To Nothing in literal mode gives "(col &gt;= " followed by the
      ''' formatted 10 and ")".
      ''' </summary>
      Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext, ByVal builder As ConditionBuilder)
         ' Wenn die Runtime ein runtime-Parameterwert an den Wert des 
         ' Criteriums gebunden ist, muss an dieser Stelle der nachbearbeitete
         ' Wert des Input-Fields aus dem Kontext abgerufen werden.
         Dim fromParameterValue = context.GetRuntimeParameterValue(FromInputField, FromValue)
         Dim toParameterValue = context.GetRuntimeParameterValue(ToInputField, ToValue)

         ' When both runtime values are Nothing, no expression is added at all.
         If Not (fromParameterValue Is Nothing AndAlso toParameterValue Is Nothing) Then
            Dim expression As New StringBuilder

            ' Prüfen, ob die Kriterien des Kriteriumsbrunnens invertiert
            ' werden soll
            expression.Append(GetNotOperator())
            expression.Append("(")

            Dim qualifiedName As String = Parent.GetQualifiedName(context)
            If Me.IsAggregateCondition Then
               qualifiedName = Parent.GetGroupCalculationExpression(qualifiedName)
            End If

            expression.Append(qualifiedName)

            ' A missing lower bound leaves only the upper limit.
            If fromParameterValue Is Nothing OrElse Convert.IsDBNull(fromParameterValue) Then
               ' Wir verwenden die Nativen Sql-Parameter des Servers,
               ' um den Casting- oder Conversions-Fehlern aus
               ' dem Weg zu gehen.
               If context.UseLiteralValuesForParameters Then
                  expression.Append(" <= ")
                  expression.Append(ToInputField.Field.FormatValueForSqlServer(toParameterValue))
               Else
                  expression.Append(" <= @")
                  expression.Append(context.GetInputFieldParameterName(ToInputField, toParameterValue))
               End If

            ElseIf toParameterValue Is Nothing OrElse Convert.IsDBNull(toParameterValue) Then
               If context.UseLiteralValuesForParameters Then
                  expression.Append(" >= ")
                  expression.Append(FromInputField.Field.FormatValueForSqlServer(fromParameterValue))
               Else
                  expression.Append(" >= @")
                  expression.Append(context.GetInputFieldParameterName(FromInputField, fromParameterValue))
               End If

            Else
               ' Each bound is formatted, or turned into a parameter name, by its own input field.
               If context.UseLiteralValuesForParameters Then
                  expression.Append(" BETWEEN ")
                  expression.Append(FromInputField.Field.FormatValueForSqlServer(fromParameterValue))
                  expression.Append(" AND ")
                  expression.Append(ToInputField.Field.FormatValueForSqlServer(toParameterValue))

               Else
                  expression.Append(" BETWEEN @")
                  expression.Append(context.GetInputFieldParameterName(FromInputField, fromParameterValue))
                  expression.Append(" AND @")
                  expression.Append(context.GetInputFieldParameterName(ToInputField, toParameterValue))
               End If
            End If

            expression.Append(")")

            builder.AddExpression(expression.ToString())
         End If
      End Sub

      ''' <summary>
      ''' Returns "(leerer von/bis-Vergleich)" when neither bound is set. Otherwise it returns a
      ''' "&lt;=", "&gt;=" or "zwischen ... und ..." text, so From 1 with no To reads "caption &gt;=
      ''' 1".
      ''' </summary>
      Public Overrides ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
         Get
            Dim caption As String = GetAggregationGroupCalculationFriendlyPrefix() & Parent.Field.FriendlyName

            If FromValue Is Nothing Then
               If ToValue Is Nothing Then
                  Return "(leerer von/bis-Vergleich)"
               Else
                  Return caption & " " & InvertedText & "<= " & myToInputField.Field.FormatValue(ToValue)
               End If
            Else
               If ToValue Is Nothing Then
                  Return caption & " " & InvertedText & ">= " & myFromInputField.Field.FormatValue(FromValue)
               Else
                  Return caption & " " & InvertedText & "zwischen " & myToInputField.Field.FormatValue(FromValue) & " und " & myFromInputField.Field.FormatValue(ToValue)
               End If
            End If
         End Get
      End Property

      ''' <summary>
      ''' Creates the input fields on demand before returning the lower-bound field.
      ''' </summary>
      Public ReadOnly Property FromInputField() As InputField
         Get
            EnsureInputFields()
            Return myFromInputField
         End Get
      End Property

      ''' <summary>
      ''' Creates the input fields on demand before returning the upper-bound field.
      ''' </summary>
      Public ReadOnly Property ToInputField() As InputField
         Get
            EnsureInputFields()
            Return myToInputField
         End Get
      End Property

      ''' <summary>
      ''' Turns DBNull into Nothing, ignores unchanged values and checks the new value before
      ''' storing it, so a rejected value keeps the old bound.
      ''' </summary>
      Public Property FromValue() As Object
         Get
            Return myFromValue
         End Get
         Set(ByVal value As Object)
            If Convert.IsDBNull(value) Then value = Nothing

            If Not MiraRex.ApplicationCreator.Field.AreValuesEqual(value, myFromValue) Then
               CheckValue(value)

               myFromValue = value

               OnDescriptionChanged(EventArgs.Empty)
            End If
         End Set
      End Property

      ''' <summary>
      ''' Uses the same rules as FromValue; the check also uses the From input field.
      ''' </summary>
      Public Property ToValue() As Object
         Get
            Return myToValue
         End Get
         Set(ByVal value As Object)
            If Convert.IsDBNull(value) Then value = Nothing

            If Not MiraRex.ApplicationCreator.Field.AreValuesEqual(value, myToValue) Then
               CheckValue(value)

               myToValue = value

               OnDescriptionChanged(EventArgs.Empty)
            End If
         End Set
      End Property

      ''' <summary>
      ''' Creates two input fields of the same type, first From and then To.
      ''' </summary>
      Protected Overrides Sub PopulateInputFields()
         Dim field As Field

         If Parent.GroupCalculation = FieldInfo.GroupCalculationType.Count AndAlso Me.IsAggregateCondition Then
            ' A count aggregate is compared as a whole number from 0 to Integer.MaxValue, whatever
            ' the column type is.
            field = New IntegerField("Count", True, 0, Integer.MaxValue)
            field.FriendlyName = "Anzahl"
         Else
            field = Parent.Field.Clone(True)
         End If

         field.Name = "From"
         field.FriendlyName = "Von"

         myFromInputField = InputFields.Add(field)

         ' The To field is a clone of the already configured From field. Renaming the same object
         ' would also rename the field that is already in the From input field.
         field = field.Clone(True)
         field.Name = "To"
         field.FriendlyName = "Bis"

         myToInputField = InputFields.Add(field)
      End Sub

      Public Overrides ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean
         Get
            ' Counts as used only when at least one bound is set, matching BuildCommandText, which
            ' emits nothing when both are empty.
            Return (Not FromValue Is Nothing OrElse Not ToValue Is Nothing)
         End Get
      End Property

      ' <summary>
      ' Derived classes that hold Value settings belonging to referenced objects
      ' must check values being set in here to be sure that the referenced objects
      ' have not been reset to Nothing.
      ' </summary>
      ' <remarks>
      ' See comment in classes that derive from QueryDefinition.Condition.
      ' </remarks>
      Private Sub RangeCondition_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
         ' Checks both bounds again after a parent change; either of them can throw.
         CheckValue(FromValue)
         CheckValue(ToValue)
      End Sub

      Default Protected Overrides Property NativeValue(ByVal inputField As InputField) As Object
         Get
            ' Compares by reference with the From input field; any other input field, including
            ' one that is not this condition's, is treated as the To bound.
            If inputField Is FromInputField Then
               Return FromValue
            Else
               Return ToValue
            End If
         End Get
         Set(ByVal Value As Object)
            If inputField Is FromInputField Then
               FromValue = Value
            Else
               ToValue = Value
            End If
         End Set
      End Property
   End Class

   ''' <summary>
   ''' Holds the conditions of one FieldInfo, which is passed in as the parent.
   ''' </summary>
   Public Class ConditionBaseCollection
      Inherits ParentedUniqueReferenceItemsCollection(Of FieldInfo, ConditionBase)

      Public Event AggregateConditionsRemoved As EventHandler

      Public Sub New(ByVal parent As FieldInfo)
         MyBase.New(parent)
      End Sub

      ''' <summary>
      ''' Rejects a null EventArgs before raising AggregateConditionsRemoved.
      ''' </summary>
      Protected Sub OnAggregateConditionsRemoved(ByVal e As EventArgs)
         If e Is Nothing Then Throw New ArgumentNullException("e")

         RaiseEvent AggregateConditionsRemoved(Me, e)
      End Sub

      ''' <summary>
      ''' Builds only the conditions whose IsAggregateCondition equals useAggregateContitions. It
      ''' joins them with conditionOperator in a builder of its own and adds the result as one
      ''' expression to whereBuilder.
      ''' </summary>
      Public Sub BuildCommandText(ByVal context As CommandBuilderContext, ByVal conditionOperator As ConditionBuilder.ConnectingOperator, ByVal useAggregateContitions As Boolean, ByVal whereBuilder As ConditionBuilder, ByRef handledConditionCount As Integer)
         Dim builder As New ConditionBuilder(conditionOperator)

         For Each condition In Me
            If condition.IsAggregateCondition = useAggregateContitions Then
               condition.BuildCommandText(context, builder)
               ' The count is passed ByRef so the caller can add it up over several collections.
               ' It counts every condition that was processed, even one that added no expression,
               ' such as a range with no bounds.
               handledConditionCount += 1
            End If
         Next

         whereBuilder.AddExpression(builder.ToString)
      End Sub

      ''' <summary>
      ''' Removes conditions whose IsUsed is False. The index only moves on when an item is kept,
      ''' because RemoveAt shifts the later items down. For [used, unused, unused, used], i stays at
      ''' 1 for two removals and then keeps the last item.
      ''' </summary>
      Public Sub RemoveUnusedItems()
         Dim i As Integer = 0

         While i < Count
            If Me(i).IsUsed Then
               i += 1
            Else
               RemoveAt(i)
            End If
         End While
      End Sub

      ''' <summary>
      ''' Uses the same index handling as RemoveUnusedItems, and raises AggregateConditionsRemoved
      ''' once after the loop, only when at least one item was removed.
      ''' </summary>
      Public Sub RemoveAggregateConditions()
         Dim i As Integer = 0
         Dim conditionRemoved As Boolean

         While i < Count
            If Me(i).IsAggregateCondition Then
               RemoveAt(i)
               conditionRemoved = True
            Else
               i += 1
            End If
         End While

         If conditionRemoved Then
            OnAggregateConditionsRemoved(EventArgs.Empty)
         End If
      End Sub

      ''' <summary>
      ''' Wraps each condition's generated VB code in a "With .Conditions ... End With" block, and
      ''' returns an empty string when there are no items.
      ''' </summary>
      Public Function GetVBCodeQueryDefinition() As String
         Dim result As New StringBuilder

         If Not Items Is Nothing AndAlso Items.Count > 0 Then
            result.Append("With .Conditions" & Environment.NewLine)

            For Each condition In Items
               result.Append(condition.GetVBCodeQueryDefinition())
            Next condition

            result.Append("End With" & Environment.NewLine)
         End If

         Return result.ToString
      End Function
   End Class

   ' Stores the calculation that a runtime parameter of an ad-hoc analysis must be
   ' filled with.
   <Serializable()> _
   Public Class RuntimeParameterDefinition
      Implements IUniqueProperty(Of String)

      ''' <summary>
      ''' A public parameterless constructor, which XmlSerializer needs to create instances.
      ''' </summary>
      Public Sub New()
      End Sub

      ' The name of the input field within the ad hoc analysis' InputFields collection.
      <NonSerialized()> _
      Private myInputFieldName As String = String.Empty

      ''' <summary>
      ''' The getter never returns Nothing; an unset name reads as an empty string.
      ''' </summary>
      Public Property InputFieldName() As String
         Get
            If myInputFieldName Is Nothing Then
               Return String.Empty
            Else
               Return myInputFieldName
            End If
         End Get
         Set(ByVal value As String)
            ' Names that Identifier.IsValid rejects throw PropertyValueException before anything
            ' changes.
            If Not Identifier.IsValid(value) Then Throw New PropertyValueException("Invalid InputFieldName")

            ' When the name really changes, UniquePropertyChanging is raised with the new name
            ' before the assignment and UniquePropertyChanged after it, so a collection keyed on
            ' this name is told about both steps.
            If value <> myInputFieldName Then
               OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(value))

               myInputFieldName = value

               OnUniquePropertyChanged(EventArgs.Empty)
            End If
         End Set
      End Property

      ' The calculator component.
      Public Property Calculator() As RuntimeParameterCalculatorBase

      Public Property QueryAtRuntime() As Boolean

      ' Holds the item's friendly name.
      <NonSerialized()> _
      Private myFriendlyName As String = String.Empty

      ''' <summary>
      ''' Nothing is stored as an empty string, so the getter never returns Nothing.
      ''' </summary>
      Public Property FriendlyName() As String
         Get
            Return myFriendlyName
         End Get
         Set(ByVal value As String)
            If value Is Nothing Then
               myFriendlyName = String.Empty
            Else
               myFriendlyName = value
            End If
         End Set
      End Property

      ''' <summary>
      ''' Public methods that raise the interface events; InputFieldName's setter calls them.
      ''' </summary>
      Public Sub OnUniquePropertyChanged(ByVal e As System.EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
         RaiseEvent UniquePropertyChanged(Me, e)
      End Sub

      Public Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
         RaiseEvent UniquePropertyChanging(Me, e)
      End Sub

      Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of String).UniquePropertyChanged

      Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging


      ''' <summary>
      ''' The input field name is the unique key of this item inside its collection.
      ''' </summary>
      Public ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue
         Get
            Return InputFieldName
         End Get
      End Property
   End Class

   <Serializable()> _
   Public Class RuntimeParameterDefinitionCollection
      Inherits UniquePropertyItemsCollection(Of String, RuntimeParameterDefinition)

      ''' <summary>
      ''' Passes False to the UniquePropertyItemsCollection base constructor.
      ''' </summary>
      Public Sub New()
         MyBase.New(False)
      End Sub
   End Class

   ''' <summary>
   ''' XmlInclude lists the derived calculator types so XmlSerializer can write and read a
   ''' Calculator property that is declared as this abstract type.
   ''' </summary>
   <Serializable(), XmlInclude(GetType(CurrentDateDependentRuntimeParameterCalculatorBase)), XmlInclude(GetType(DateRuntimeParameterCalculator)), XmlInclude(GetType(IntegerRuntimeParameterCalculator))> _
   Public MustInherit Class RuntimeParameterCalculatorBase
      ' Calculates a runtime parameter value for an ad-hoc analysis' condition.
      Public MustOverride Function Calculate() As Object

      ' Creates the wizard step that belongs to this calculator.
      Public MustOverride Function CreateWizardStep(ByVal condition As ConditionBase, ByVal inputField As InputField) As Wizards.AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase
   End Class
End Namespace
