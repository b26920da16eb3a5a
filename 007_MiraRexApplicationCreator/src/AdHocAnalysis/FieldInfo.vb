' Holds one field's settings within an ad hoc query: whether it is displayed, its alias, sort
' order, group aggregate and conditions. The setters keep these settings consistent with each
' other. Sorting or aggregating switches display on, and hiding the field clears both.
' BuildCommandText turns the settings into select, group-by, where/having and order-by entries on
' a shared CommandBuilderContext. Field can be assigned only once, either directly or through
' QualifiedFieldName. Parent must also be set before any member that builds names or SQL is
' called.
Imports System.Xml.Serialization
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Configuration
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities.Texts

Namespace AdHocAnalysis
Public Class FieldInfo
   Implements IParented(Of TableNodeBase)
   Implements IUniqueProperty(Of Field)

   ''' <summary>
   ''' The member order matters. CheckGroupCalculation treats values between Count and Minimum (Sum,
   ''' Average) as statistical and values from Minimum upward as min/max. ContainsGroupCalculations
   ''' treats anything above None as an aggregate.
   ''' </summary>
   Public Enum GroupCalculationType
      None
      Count
      Sum
      Average
      Minimum
      Maximum
      ''' <summary>TimeSpan and Percent are read by the WinForms result grid (column alignment); nothing here sets them.</summary>
      TimeSpan
      Percent
   End Enum

   ''' <summary>
   ''' Checked in CheckGroupCalculation. OrWithOtherOrs is rejected while any condition is an
   ''' aggregate condition.
   ''' </summary>
   Public Enum ConditionRelationType
      UseTableOperator
      OrWithOtherOrs
   End Enum

   Public Enum SortDirectionType
      None
      Ascending
      Descending
   End Enum

   ''' <summary>
   ''' Limits explicit aliases, and generated identifiers are cut to this length. With a
   ''' 140-character table path, the first 12 characters are dropped.
   ''' </summary>
   Public Const MaxAliasNameLength As Integer = 128

   Private myParent As TableNodeBase
   Private myField As Field
   Private myDisplayValue As Boolean
   Private mySortDirection As SortDirectionType
   Private myGroupCalculation As GroupCalculationType = GroupCalculationType.None
   ''' <summary>
   ''' Nothing means "no explicit alias", so the AliasName getter derives one from the table path
   ''' instead.
   ''' </summary>
   Private myAliasName As String = Nothing
   ''' <summary>
   ''' Never Nothing, because the Caption setter maps Nothing to an empty string. GetFriendlyCaption
   ''' relies on that when it reads Length.
   ''' </summary>
   Private myCaption As String = String.Empty

   ''' <summary>
   ''' Returns without checking while no field is known, so the group calculation can be set before
   ''' the field. The Field setter and BuildCommandText repeat the check once a field exists.
   ''' TimeSpan and Percent are at or above Minimum, so they face the min/max test.
   ''' </summary>
   Private Sub CheckGroupCalculation(ByVal value As GroupCalculationType)
      If myField Is Nothing Then Exit Sub

      If value > GroupCalculationType.Count AndAlso value < GroupCalculationType.Minimum AndAlso Not SupportsStatisticalComputations Then
         Throw New ArgumentException("Group calculations other than counting are only available on numeric fields.")
      End If
      If value >= GroupCalculationType.Minimum AndAlso Not SupportsMinMaxComputations Then
         Throw New ArgumentException("Minimum/Maximum cannot be computed for this field type.")
      End If

      ' This test does not depend on value, so any change of group calculation fails while
      ' OrWithOtherOrs and an aggregate condition coexist.
      If ConditionRelation = ConditionRelationType.OrWithOtherOrs AndAlso _
         Conditions.Where(Function(condition) condition.IsAggregateCondition).FirstOrDefault IsNot Nothing Then
         Throw New ArgumentException("OrWithOtherOrs is not supported in combination with aggregate conditions.")
      End If
   End Sub

   Public Sub New(ByVal field As Field)
      MyBase.New()
      If field Is Nothing Then Throw New ArgumentNullException("field")
      myField = field
   End Sub
   ''' <summary>
   ''' Leaves Field unset so it can be supplied later. Because Field is XmlIgnore'd, the serialized
   ''' form of the field is the QualifiedFieldName string, which goes through the Field setter.
   ''' </summary>
   Public Sub New()
      MyBase.New()
   End Sub

   <XmlIgnore()> _
   Friend Property InhibitDisplay As Boolean

   <XmlIgnore()> _
   Public Property Field() As Field
      Get
         Return myField
      End Get
      Set(value As Field)
         If value Is Nothing Then Throw New ArgumentNullException("Field")
         If myField IsNot Nothing Then Throw New InvalidOperationException("Field may be set only once.")

         ' myField is set only for the duration of the check, so the stored group calculation is
         ' validated against the new field. Finally restores Nothing, so a rejected field leaves
         ' the object unchanged.
         myField = value
         Try
            CheckGroupCalculation(myGroupCalculation)
         Finally
            myField = Nothing
         End Try

         ' Raised while myField is still Nothing. Handlers see the old (empty) Field and the new
         ' value in the event args before the change is committed.
         OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of Field)(value))
         myField = value
         OnUniquePropertyChanged(EventArgs.Empty)
      End Set
   End Property

   ''' <summary>
   ''' The getter needs both Parent and Field. Example: table "Orders" with field "Amount" gives
   ''' "Orders.Amount".
   ''' </summary>
   Public Property QualifiedFieldName() As String
      Get
         Return myParent.Table.Name & "." & myField.Name
      End Get
      Set(value As String)
         If String.IsNullOrEmpty(value) Then Throw New ArgumentNullException("QualifiedFieldName")

         ' Exactly one dot is accepted: "A.B.C" splits into three parts and is rejected.
         Dim sa As String() = value.Split("."c)
         If sa Is Nothing OrElse sa.Length <> 2 Then Throw New ArgumentException("QualifiedFieldName must have the form TableName.FieldName.")

         Dim t As Table = DefaultObjects.ApplicationDescription.Database.Tables(sa(0))
         Dim f As Field = t.Fields(sa(1))

         ' Lookup order is: the table's own fields, then the first supplement field view that has
         ' the name, then find-view supplements, then dynamic field supplements. Each later stage
         ' runs only if nothing was found before.
         If f Is Nothing Then
            For Each supp As SupplementFieldView In t.SupplementFieldViews
               f = supp.ResultFields(sa(1))
               If f IsNot Nothing Then Exit For
            Next
         End If

         If f Is Nothing AndAlso t.FindView IsNot Nothing Then
            ' This loop has no Exit For, so when several supplements match by name or template
            ' name, the last one wins.
            For Each supp As FindViewSupplementBase In t.FindView.Supplements
               If supp.Name = sa(1) OrElse _
                  supp.Template.Name = sa(1) Then
                  f = supp.Template
               End If
            Next
         End If

         If f Is Nothing Then
            For Each supp As DynamicFieldSupplementBase In t.DynamicFieldSupplements
               f = supp.GetDynamicFields()(sa(1))?.Field
               If f IsNot Nothing Then Exit For
            Next
         End If

         ' Goes through the Field setter, so an unresolved name ends in ArgumentNullException and
         ' a second assignment in InvalidOperationException.
         Field = f
      End Set
   End Property

   Public Property DisplayValue() As Boolean
      Get
         Return myDisplayValue
      End Get
      Set(value As Boolean)
         ' Hiding cascades: SortDirection and GroupCalculation are reset to None. Resetting
         ' GroupCalculation also removes aggregate conditions, because that setter does so on any
         ' change.
         If value AndAlso Not IsDisplayingPossible Then Throw New ArgumentException("This field cannot be displayed.")
         myDisplayValue = value

         If Not myDisplayValue Then
            SortDirection = SortDirectionType.None
            GroupCalculation = GroupCalculationType.None
         End If
      End Set
   End Property

   Public Property Visible As Boolean = True

   Public Property DisplayOrder As Integer

   ''' <summary>
   ''' Square brackets and double quotes are rejected, as are control characters such as tab.
   ''' Letters, digits, punctuation, separators, symbols and white space are accepted; for example
   ''' "Sum (EUR)" passes.
   ''' </summary>
   Public Shared Function IsAliasNameCharacterValid(ByVal character As Char) As Boolean
      Select Case character
         Case "["c, "]"c, """"c : Return False
         Case Else
            If Char.IsControl(character) Then Return False
            Return Char.IsLetterOrDigit(character) OrElse _
                   Char.IsNumber(character) OrElse _
                   Char.IsPunctuation(character) OrElse _
                   Char.IsSeparator(character) OrElse _
                   Char.IsSymbol(character) OrElse _
                   Char.IsWhiteSpace(character)
      End Select
   End Function

   ''' <summary>
   ''' An empty or Nothing value clears the explicit alias, so the getter falls back to
   ''' GetUniqueFieldIdentifier.
   ''' </summary>
   Public Property AliasName() As String
      Get
         If myAliasName Is Nothing Then
            Return GetUniqueFieldIdentifier()
         Else
            Return myAliasName
         End If
      End Get
      Set(value As String)
         If String.IsNullOrEmpty(value) Then
            myAliasName = Nothing
         Else
            If value.Length > MaxAliasNameLength Then Throw New ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, _
               "The AliasName can not be longer than {0:N0} characters.", MaxAliasNameLength))
            ' The length check runs before the character scan, so an overlong value is rejected
            ' whatever it contains.
            For i As Integer = 0 To value.Length - 1
               If Not IsAliasNameCharacterValid(value(i)) Then
                  Throw New ArgumentException("Only ASCII letters, digits, points, dashes an parantheses are valid characters for alias names.", "AliasName")
               End If
            Next i
            myAliasName = value
         End If
      End Set
   End Property

   ''' <summary>
   ''' Without a parent there is nothing to check against, so the answer is True. Otherwise the
   ''' field must belong to the table itself, a supplement field view or a dynamic field supplement.
   ''' </summary>
   Public ReadOnly Property IsDisplayingPossible() As Boolean
      Get
         If Parent Is Nothing Then Return True
         Return Parent.Table.Fields.Contains(Field) OrElse _
                (Parent.Table.SupplementFieldViews.Where(Function(supp) supp.ResultFields.Contains(Field)).FirstOrDefault IsNot Nothing) OrElse _
                (Parent.Table.DynamicFieldSupplements.Where(Function(dynSupp) dynSupp.GetDynamicFields.Contains(Field)).FirstOrDefault IsNot Nothing)
      End Get
   End Property

   Public ReadOnly Property IsSortingPossible() As Boolean
      Get
         ' Dereferences myField directly, so Field must be set before a non-None sort direction is
         ' assigned.
         Return myField.IsSortable
      End Get
   End Property

   Public Property SortDirection() As SortDirectionType
      Get
         Return mySortDirection
      End Get
      Set(value As SortDirectionType)
         ' Any real sort direction also forces DisplayValue to True, so a sorted field is always
         ' part of the output.
         If value <> SortDirectionType.None AndAlso Not IsSortingPossible Then Throw New ArgumentException("Sorting is not possible for this field.", "SortDirection")
         mySortDirection = value
         If mySortDirection <> SortDirectionType.None Then
            DisplayValue = True
         End If
      End Set
   End Property

   Public Property UseForRowReIdentification As Boolean

   <XmlIgnore()> _
   Public ReadOnly Property SupportsStatisticalComputations() As Boolean
      Get
         ' False while no field is set. CheckGroupCalculation skips its checks in that state
         ' anyway.
         Return myField IsNot Nothing AndAlso myField.SupportsStatisticalComputations
      End Get
   End Property

   <XmlIgnore()> _
   Public ReadOnly Property SupportsMinMaxComputations() As Boolean
      Get
         Return myField IsNot Nothing AndAlso myField.SupportsMinMaxComputations
      End Get
   End Property

   Public Property GroupCalculation() As GroupCalculationType
      Get
         Return myGroupCalculation
      End Get
      Set(value As GroupCalculationType)
         ' The check runs even when the value is unchanged. Only an actual change drops aggregate
         ' conditions, and any non-None aggregate turns display on.
         CheckGroupCalculation(value)

         If myGroupCalculation <> value Then
            Conditions.RemoveAggregateConditions()
            myGroupCalculation = value
            If myGroupCalculation <> GroupCalculationType.None Then
               DisplayValue = True
            End If
         End If
      End Set
   End Property

   Public Event ParentChanged As EventHandler Implements IParented(Of TableNodeBase).ParentChanged

   Public Sub OnParentChanged(e As EventArgs) Implements IParented(Of TableNodeBase).OnParentChanged
      If e Is Nothing Then Throw New ArgumentNullException("e")
      RaiseEvent ParentChanged(Me, e)
   End Sub

   <XmlIgnore()> _
   Public Property Parent As TableNodeBase Implements IParented(Of TableNodeBase).Parent
      Get
         Return myParent
      End Get
      Set(value As TableNodeBase)
         ' Compares by reference, so reassigning the same parent raises no ParentChanged event.
         If value IsNot myParent Then
            myParent = value
            OnParentChanged(EventArgs.Empty)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Created once with this instance as owner. Both BuildCommandText passes and IsUsed read from
   ''' it.
   ''' </summary>
   Public ReadOnly Property Conditions As ConditionBaseCollection = New ConditionBaseCollection(Me)

   ''' <summary>
   ''' Prefers the column name the find view exposes for the field. Failing that, it uses the
   ''' field's own name from a supplement field view, then the name of the find-view supplement
   ''' whose template is the field, then the dynamic field's name. The result is prefixed with the
   ''' table alias, e.g. "T1.Amount".
   ''' </summary>
   Public Function GetQualifiedName(context As CommandBuilderContext) As String
      Dim vf As ViewField = Parent.Table.FindView.FindViewField(Field)
      Dim qfn As String = Nothing

      If vf Is Nothing Then
         For Each supp As SupplementFieldView In Parent.Table.SupplementFieldViews
            If supp.ResultFields.Contains(Field) Then
               qfn = Field.Name
               Exit For
            End If
         Next
         If qfn Is Nothing AndAlso Parent.Table.FindView IsNot Nothing Then
            For Each supp As FindViewSupplementBase In Parent.Table.FindView.Supplements
               If supp.Template Is Field Then
                  qfn = supp.Name
               End If
            Next
         End If
         If qfn Is Nothing Then
            For Each dynSupp As DynamicFieldSupplementBase In Parent.Table.DynamicFieldSupplements
               Dim dynfld As DynamicField = dynSupp.GetDynamicFields()(Field)
               If dynfld IsNot Nothing Then
                  qfn = dynfld.Field.Name
                  Exit For
               End If
            Next
         End If
         If qfn Is Nothing Then Throw New InvalidOperationException("Internal error: Field not found.")
      Else
         qfn = vf.Name
      End If

      Return context.GetTableAlias(Parent) & "." & qfn
   End Function
   ''' <summary>
   ''' Sorts by the default index of a view table instead of by the field itself. Reference fields
   ''' in that index are expanded recursively into their master table's index. sortFields records
   ''' every field already visited, which stops duplicates and endless recursion through circular
   ''' references.
   ''' </summary>
   Private Sub AddSelectViewOrderByFields(sortFields As ObjectSet(Of Field), context As CommandBuilderContext, mainVT As ViewTable, alternativeVT As ViewTable, forcedAlias As String, sortDirection As SortDirectionType)
      Dim vt As ViewTable
      ' alternativeVT is used only when arbitrary restrictions are ignored and the main view table
      ' is missing. Otherwise a missing main view table ends the call.
      If context.IgnoreArbitraryRestrictions AndAlso mainVT Is Nothing Then
         vt = alternativeVT
      Else
         vt = mainVT
      End If
      If vt Is Nothing Then Exit Sub

      For Each idxfld As IndexField In vt.Table.DefaultIndex.Fields
         If Not sortFields.Contains(idxfld.Field) Then
            sortFields.Include(idxfld.Field)

            ' When there is no main view table, the alias of the matching arbitrary restriction is
            ' taken once. It is then passed down to every nested call.
            If mainVT Is Nothing AndAlso forcedAlias Is Nothing Then
               forcedAlias = Field.Parent.Parent.ArbitraryRestrictions(idxfld.Field.Parent).Name
            End If

            Dim useThisField As Boolean = True
            If TypeOf idxfld.Field Is ReferenceField Then
               Dim rf As ReferenceField = DirectCast(idxfld.Field, ReferenceField)
               Dim mastervt As ViewTable = vt.Parent.ViewTables(rf.MasterTable)
               If mastervt IsNot Nothing OrElse context.IgnoreArbitraryRestrictions Then
                  AddSelectViewOrderByFields(sortFields, context, vt.Parent.ViewTables(rf.MasterTable), rf.MasterTable.FindView.FirstViewTable, forcedAlias, sortDirection)
                  useThisField = False
               End If
            End If

            If useThisField Then
               Dim fldexpr As String = Nothing
               Dim vf As ViewField = vt.DisplayFields.Find(idxfld.Field)
               If vf IsNot Nothing Then
                  fldexpr = context.GetTableAlias(Parent)
                  ' The forced alias is appended directly to the table alias, with no separator,
                  ' before ".ViewFieldName".
                  If forcedAlias IsNot Nothing Then fldexpr = fldexpr & forcedAlias
                  fldexpr = fldexpr & "." & vf.Name

                  Dim sd As SortDirectionType
                  ' A descending index column inverts the requested direction. An ascending
                  ' request over a descending column gives Descending, and a descending request
                  ' over it gives Ascending. Over an ascending column the requested direction is
                  ' kept.
                  If (idxfld.Ordering = IndexField.IndexFieldOrdering.Descending) = _
                     (sortDirection = SortDirectionType.Ascending) Then
                     sd = SortDirectionType.Descending
                  Else
                     sd = SortDirectionType.Ascending
                  End If

                  If context.OrderByExpressions.Ensure(fldexpr, vf.Field, sd, context.IgnoreArbitraryRestrictions, Me.DisplayOrder) Then
                     ' When the query aggregates, any order-by column that is neither selected nor
                     ' grouped yet is added to GROUP BY.
                     If context.ContainsGroupCalculations AndAlso Not context.QualifiedSelectFieldExpressions.ContainsExpression(fldexpr) AndAlso Not context.QualifiedGroupByFieldNames.Contains(fldexpr) Then
                        context.QualifiedGroupByFieldNames.Add(fldexpr)
                     End If
                  End If
               End If
            End If
         End If
      Next
   End Sub

   Public Function ContainsGroupCalculations() As Boolean
      ' Hidden fields never count, because an aggregate only reaches the select list when the
      ' value is displayed.
      Return myDisplayValue AndAlso myGroupCalculation > GroupCalculationType.None
   End Function

   ''' <summary>
   ''' Wraps the column in the SQL aggregate, e.g. Sum on "T1.Amount" gives "SUM(T1.Amount)".
   ''' TimeSpan and Percent have no SQL form and throw.
   ''' </summary>
   Public Function GetGroupCalculationExpression(qualifiedFieldName As String) As String
      Select Case GroupCalculation
         Case GroupCalculationType.None : Return qualifiedFieldName
         Case GroupCalculationType.Count : Return "COUNT(" & qualifiedFieldName & ")"
         Case GroupCalculationType.Sum : Return "SUM(" & qualifiedFieldName & ")"
         Case GroupCalculationType.Average : Return "AVG(" & qualifiedFieldName & ")"
         Case GroupCalculationType.Minimum : Return "MIN(" & qualifiedFieldName & ")"
         Case GroupCalculationType.Maximum : Return "MAX(" & qualifiedFieldName & ")"
         Case Else
            Throw New InvalidOperationException("This group calculation type is not supported.")
      End Select
   End Function

   ''' <summary>
   ''' Adds a supplementary select column. The aggregate is applied only when the whole query groups
   ''' and this field has a calculation; otherwise the raw expression is used.
   ''' </summary>
   Private Sub AddSupplement(context As CommandBuilderContext, expression As String, aliasName As String)
      If context.ContainsGroupCalculations Then
         If GroupCalculation = GroupCalculationType.None Then
            context.QualifiedSelectFieldExpressions.Add(New QualifiedSelectFieldExpression(expression, False, aliasName, DisplayOrder))
         Else
            context.QualifiedSelectFieldExpressions.Add(New QualifiedSelectFieldExpression(GetGroupCalculationExpression(expression), False, aliasName, DisplayOrder))
         End If
      Else
         context.QualifiedSelectFieldExpressions.Add(New QualifiedSelectFieldExpression(expression, False, aliasName, DisplayOrder))
      End If
   End Sub

   Public Sub BuildCommandText(context As CommandBuilderContext, whereBuilder As ConditionBuilder, havingBuilder As ConditionBuilder)
      ' Repeats validation here because the group calculation may have been assigned before Field
      ' existed.
      CheckGroupCalculation(myGroupCalculation)
      Dim pcount As Integer

      If DisplayValue And Not InhibitDisplay Then
         Dim qfn As String = GetQualifiedName(context)
         Dim returnAsGuid As Boolean = ((context.Style And SqlStatementStyles.ReturnGuidsAsText) = SqlStatementStyles.ReturnGuidsAsText) AndAlso TypeOf Field Is GuidField
         ' With SuppressNotHumanReadableFields, a raw non-readable value is left out. It is kept
         ' for Count, whose result is a number, and when GUIDs are returned as text.
         Dim suppressField As Boolean = ((context.Style And SqlStatementStyles.SuppressNotHumanReadableFields) = SqlStatementStyles.SuppressNotHumanReadableFields) AndAlso Not Field.IsValueHumanReadable AndAlso GroupCalculation <> GroupCalculationType.Count AndAlso Not returnAsGuid

         If Not suppressField Then
            ' Once any field aggregates, every plain displayed column must also appear in GROUP
            ' BY. The Contains check keeps duplicates out.
            If context.ContainsGroupCalculations Then
               If GroupCalculation = GroupCalculationType.None Then
                  context.QualifiedSelectFieldExpressions.Add(New QualifiedSelectFieldExpression(qfn, returnAsGuid, AliasName, DisplayOrder))
                  If Not context.QualifiedGroupByFieldNames.Contains(qfn) Then
                     context.QualifiedGroupByFieldNames.Add(qfn)
                  End If
               Else
                  context.QualifiedSelectFieldExpressions.Add(New QualifiedSelectFieldExpression(GetGroupCalculationExpression(qfn), False, AliasName, DisplayOrder))
               End If
            Else
               context.QualifiedSelectFieldExpressions.Add(New QualifiedSelectFieldExpression(qfn, returnAsGuid, AliasName, DisplayOrder))
            End If
         End If

         If context.SupplementFieldsWithHumanReadableTextRepresentation AndAlso GroupCalculation <> GroupCalculationType.Count AndAlso Not Field.IsValueHumanReadable Then
            Dim gbfn As New System.Collections.Specialized.StringCollection
            ' The readable-text expression gets the alias plus a suffix. It may report extra
            ' column names in gbfn that must be grouped when this field is a plain column in an
            ' aggregating query.
            AddSupplement(context, Field.GetHumanReadableValueExpression(context.GetTableAlias(Parent), gbfn), AliasName & context.GetHumanReadableAliasNameSuffix)
            If GroupCalculation = GroupCalculationType.None AndAlso context.ContainsGroupCalculations Then
               For Each fn As String In gbfn
                  If Not context.QualifiedGroupByFieldNames.Contains(fn) Then
                     context.QualifiedGroupByFieldNames.Add(fn)
                  End If
               Next fn
            End If
         End If
      End If

      ' Conditions go into the where builder first, then into the having builder. pcount must end
      ' up accounting for every condition, so without a having builder any condition the where
      ' pass does not place causes the exception below.
      Conditions.BuildCommandText(context, ConditionOperator, False, whereBuilder, pcount)
      If havingBuilder IsNot Nothing Then
         Conditions.BuildCommandText(context, ConditionOperator, True, havingBuilder, pcount)
      End If
      If pcount <> Conditions.Count Then Throw New InvalidOperationException("Not all conditions could be used.")

      If SortDirection <> SortDirectionType.None Then
         ' An aggregated sort orders by the aggregate expression. A primary key orders by its
         ' table's default index. A reference orders by the master table's default index. Any
         ' other field orders by its qualified name.
         If DisplayValue AndAlso GroupCalculation <> GroupCalculationType.None Then
            Dim qex As String = GetGroupCalculationExpression(GetQualifiedName(context))
            context.OrderByExpressions.Ensure(qex, Field, SortDirection, context.IgnoreArbitraryRestrictions, Me.DisplayOrder)
         ElseIf TypeOf myField Is PrimaryKeyField Then
            AddSelectViewOrderByFields(New ObjectSet(Of Field), context, myField.Parent.FindView.FirstViewTable, Nothing, Nothing, SortDirection)
         ElseIf TypeOf myField Is ReferenceField Then
            If myField.Parent IsNot Nothing Then
               Dim rf As ReferenceField = DirectCast(myField, ReferenceField)
               ' Looks up the master table's view table in the first view part of the referencing
               ' table's find view. If that lookup is empty, the master table's own first view
               ' table serves as the fallback.
               AddSelectViewOrderByFields(New ObjectSet(Of Field), context, rf.Parent.FindView.ViewParts(0).ViewTables(rf.MasterTable), rf.MasterTable.FindView.FirstViewTable, Nothing, SortDirection)
            End If
         Else
            context.OrderByExpressions.Ensure(GetQualifiedName(context), Field, SortDirection, context.IgnoreArbitraryRestrictions, Me.DisplayOrder)
         End If
      End If
   End Sub

   Public ReadOnly Property IsUsed() As Boolean
      Get
         ' A field counts as used if it is displayed, sorted, or has at least one used condition.
         ' Display alone covers aggregated fields, since aggregating forces display.
         If DisplayValue OrElse SortDirection <> SortDirectionType.None Then
            Return True
         Else
            For Each cond As ConditionBase In Conditions
               If cond.IsUsed Then Return True
            Next cond
            Return False
         End If
      End Get
   End Property

   Public Sub OnUniquePropertyChanged(e As EventArgs) Implements IUniqueProperty(Of Field).OnUniquePropertyChanged
      If e Is Nothing Then Throw New ArgumentNullException("e")
      RaiseEvent UniquePropertyChanged(Me, e)
   End Sub

   Public Sub OnUniquePropertyChanging(e As UniquePropertyChangingEventArgs(Of Field)) Implements IUniqueProperty(Of Field).OnUniquePropertyChanging
      If e Is Nothing Then Throw New ArgumentNullException("e")
      RaiseEvent UniquePropertyChanging(Me, e)
   End Sub

   Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of Field).UniquePropertyChanged

   Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of Field)) Implements IUniqueProperty(Of Field).UniquePropertyChanging

   ''' <summary>
   ''' Uniqueness is keyed on Field, so siblings are distinguished by the field they refer to.
   ''' </summary>
   Public ReadOnly Property UniquePropertyValue() As Field Implements IUniqueProperty(Of Field).UniquePropertyValue
      Get
         Return Field
      End Get
   End Property

   ''' <summary>
   ''' Delegates to the condition collection. The display, sort and aggregate settings are left as
   ''' they are.
   ''' </summary>
   Public Sub RemoveUnusedItems()
      Conditions.RemoveUnusedItems()
   End Sub

   ''' <summary>
   ''' Passed unchanged to both the where and the having condition passes in BuildCommandText.
   ''' </summary>
   Public Property ConditionOperator As ConditionBuilder.ConnectingOperator = ConditionBuilder.ConnectingOperator.ConnectWithAnd

   Public Property ConditionRelation As ConditionRelationType = ConditionRelationType.UseTableOperator

   Public Property Caption() As String
      Get
         Return myCaption
      End Get
      Set(value As String)
         If value Is Nothing Then
            myCaption = String.Empty
         Else
            myCaption = value
         End If
      End Set
   End Property

   ''' <summary>
   ''' Used only when no caption is set. The prefixes are German words followed by a space, and
   ''' TimeSpan and Percent throw.
   ''' </summary>
   Public Function GetGroupCalculationFriendlyPrefix() As String
      Select Case myGroupCalculation
         Case GroupCalculationType.None : Return String.Empty
         Case GroupCalculationType.Count : Return "Anzahl "
         Case GroupCalculationType.Sum : Return "Summe "
         Case GroupCalculationType.Average : Return "Mittelwert "
         Case GroupCalculationType.Minimum : Return "Minimum "
         Case GroupCalculationType.Maximum : Return "Maximum "
         Case Else : Throw New ArgumentException("Invalid groupCalculation.")
      End Select
   End Function

   ''' <summary>
   ''' An explicit caption wins. Otherwise Sum on a field whose friendly name is "Betrag" gives
   ''' "Summe Betrag".
   ''' </summary>
   Public Function GetFriendlyCaption() As String
      If Caption.Length > 0 Then
         Return Caption
      Else
         Return GetGroupCalculationFriendlyPrefix() & myField.FriendlyName
      End If
   End Function

   ''' <summary>
   ''' Describes the result column's type. Count yields a new IntegerField built with 0 and
   ''' Integer.MaxValue. Minimum, Maximum and time-span tick fields keep the original field. Sum and
   ''' Average on other fields become a FloatField that keeps the original format string.
   ''' </summary>
   Public Function GetComputedFieldDefinition() As Field
      If myGroupCalculation = GroupCalculationType.None Then
         Return myField
      ElseIf myGroupCalculation = GroupCalculationType.Count Then
         Return New IntegerField(myField.Name, True, 0, Integer.MaxValue)
      ElseIf (myGroupCalculation = GroupCalculationType.Maximum OrElse myGroupCalculation = GroupCalculationType.Minimum) OrElse TypeOf Field Is TimeSpanTickField Then
         Return myField
      Else
         Dim returnedField As New FloatField(myField.Name, True, Double.MinValue, Double.MaxValue)
         returnedField.FormatString = myField.FormatString
         Return returnedField
      End If
   End Function

   ''' <summary>
   ''' Recurses to the root first, so the path reads from the root outward. A parent reference
   ''' writes "(Ref)-" before the table and a detail reference writes "-(Ref)". For example, root
   ''' Customer with detail reference R to Orders gives "Customer-(R)Orders".
   ''' </summary>
   Private Sub AppendTablePath(node As TableNodeBase, sb As System.Text.StringBuilder)
      Dim rn As ReferenceNodeBase = TryCast(node, ReferenceNodeBase)
      If rn IsNot Nothing Then
         AppendTablePath(rn.Parent, sb)
         If TypeOf node Is ParentReferenceNode Then
            sb.Append("("c)
            sb.Append(rn.Reference.Name)
            sb.Append(")"c)
         End If
         sb.Append("-"c)
         If TypeOf node Is DetailReferenceNode Then
            sb.Append("("c)
            sb.Append(rn.Reference.Name)
            sb.Append(")"c)
         End If
      End If
      sb.Append(node.Table.Name)
   End Sub

   ''' <summary>
   ''' Appends ".FieldName" to the table path and keeps only the last MaxAliasNameLength characters.
   ''' The field name at the end therefore survives any truncation.
   ''' </summary>
   Public Function GetUniqueFieldIdentifier() As String
      Dim sb As New System.Text.StringBuilder
      AppendTablePath(Parent, sb)
      sb.Append("."c)
      sb.Append(Field.Name)
      Dim name As String = sb.ToString
      If name.Length > MaxAliasNameLength Then
         Return name.Substring(name.Length - MaxAliasNameLength)
      Else
         Return name
      End If
   End Function

   ''' <summary>
   ''' Emits a VB "With .Add(...)" block that rebuilds this field. The field name "ID" becomes the
   ''' expression Table.PrimaryKeyFieldName instead of a quoted string. A displayed field adds
   ''' DisplayValue and AliasName lines, followed by the conditions' own code.
   ''' </summary>
   Public Function GetVBCodeQueryDefinition() As String
      Dim sb As New System.Text.StringBuilder
      Dim fname As String = Field.UniquePropertyValue
      If fname = "ID" Then
         fname = "Table.PrimaryKeyFieldName"
      Else
         fname = """" & fname & """"
      End If
      sb.Append("With .Add(" & fname & ")" & Environment.NewLine)

      If myDisplayValue Then
         sb.Append(".DisplayValue = True" & Environment.NewLine)
         sb.Append(".AliasName = """ & AliasName & """" & Environment.NewLine)
      End If
      If Conditions IsNot Nothing Then
         sb.Append(Conditions.GetVBCodeQueryDefinition)
      End If

      sb.Append("End With" & Environment.NewLine)

      Return sb.ToString()
   End Function

   ''' <summary>
   ''' Each condition adds its own runtime parameter values to the shared collection, in condition
   ''' order.
   ''' </summary>
   Friend Sub CollectRuntimeParameterValues(runtimeParameterValues As RuntimeParameterValueCollection)
      For Each condition As ConditionBase In Conditions
         condition.CollectRuntimeParameterValues(runtimeParameterValues)
      Next
   End Sub

End Class
End Namespace
