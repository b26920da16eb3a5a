' Rejects a row whose range, given by a from field and a to field, overlaps the range of another
' row in the same table. CheckRow queries the table's find view with search criteria built from
' the row's bounds. It adds optional restricting fields that must match and a primary key
' exclusion for the row itself. The public CheckRow runs the private overload up to four times,
' once per combination of empty bounds the fields allow, and stops at the first conflict.
' Subclasses can add criteria through AddRestrictions.
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes

Namespace RowValidatorTypes
    ''' <summary>
    '''   Prüft, ob die Intervalle einer Tabelle nicht überlappen.</summary>
    Public Class OverlappingRangeRowValidator
        Inherits TwoFieldsRowValidatorBase

        ''' <summary>
        ''' Nothing when no restricting field was given. Otherwise only rows with equal values in
        ''' these fields count as overlapping.
        ''' </summary>
        Private myRestrictingFields() As Field
        Private Sub SetRestrictingFields(ByVal restrictingFields() As Field)
            If restrictingFields Is Nothing OrElse restrictingFields.Length = 0 Then
                Throw New ArgumentNullException("restrictingFields")
            End If

            For Each restrictingField As Field In restrictingFields
                If restrictingField Is Nothing Then
                    Throw New ArgumentException("restrictingFields must not contain Nothing.", "restrictingFields")
                End If

                ' Compares against FirstField, so this can run only after the base constructor has
                ' stored the fields.
                If restrictingField.Parent IsNot FirstField.Parent Then
                    Throw New ArgumentException("restrictingFields must belong to the same table as firstField.", "restrictingFields")
                End If
            Next

            myRestrictingFields = restrictingFields
        End Sub

        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal fromField As RangeValidatingField, _
            ByVal toField As RangeValidatingField)
            MyBase.New(action, fromField, toField)
            ' Enabled is an auto-property that would start False, so every constructor turns the
            ' check on.
            Enabled = True
        End Sub

        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal fromField As RangeValidatingField, _
            ByVal toField As RangeValidatingField, _
            ByVal restrictingField As Field)
            MyBase.New(action, fromField, toField)
            Enabled = True
            ' A Nothing restricting field is accepted here and simply leaves the range
            ' unrestricted.
            If restrictingField IsNot Nothing Then
                SetRestrictingFields(New Field() {restrictingField})
            End If
        End Sub

        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal fromField As RangeValidatingField, _
            ByVal toField As RangeValidatingField, _
            ByVal restrictingFields() As Field)
            MyBase.New(action, fromField, toField)
            Enabled = True
            If restrictingFields IsNot Nothing Then
                SetRestrictingFields(restrictingFields)
            End If
        End Sub

        ''' <param name="findView">Unused.</param>
        ''' <param name="criteria">Unused.</param>
        Protected Overridable Sub AddRestrictions(ByVal findView As View, ByVal criteria As SearchCriteriaCollection)
        End Sub

        ''' <summary>
        ''' firstNull and secondNull select other rows whose from or to field is empty, instead of
        ''' comparing that bound. ComparisonType here is the search-criteria one, which has Equals
        ''' and Unequals, not the enum of the comparing validators.
        ''' </summary>
        Private Overloads Sub CheckRow( _
            ByVal args As CheckRowArgs, _
            ByVal firstNull As Boolean, _
            ByVal secondNull As Boolean)
            Dim findView As View = FirstField.Parent.FindView
            Dim criteria As SearchCriteriaCollection = New SearchCriteriaCollection(findView)

            ' Subclasses can add further criteria here before the bound criteria are added. The
            ' base implementation adds none.
            AddRestrictions(findView, criteria)

            Dim firstValue As Object = Me.FirstFieldValue(args)
            Dim secondValue As Object = Me.SecondFieldValue(args)

            Dim intervalComparison As ComparisonType
            ' An empty own from bound adds no condition on the other row's to field, so the range
            ' is treated as open downwards.
            If Not Convert.IsDBNull(firstValue) Then
                If secondNull Then
                    criteria.Add(New NumberedViewFieldSearchCriteria(findView.FindFilterField(SecondField), _
                        ComparisonType.Equals, DBNull.Value))
                Else
                    ' Two ranges overlap when the other row's to is at least this from and the
                    ' other row's from is at most this to. Inclusive ranges 10–20 and 20–30
                    ' overlap because 20 >= 20. If either bound is not inclusive, 20 > 20 is false
                    ' and the ranges only touch.
                    If IsFromInclusive And IsToInclusive Then
                        intervalComparison = ComparisonType.GreaterOrEqual
                    Else
                        intervalComparison = ComparisonType.GreaterThan
                    End If

                    criteria.Add(New NumberedViewFieldSearchCriteria(findView.FindFilterField(SecondField), _
                        intervalComparison, firstValue))
                End If
            End If

            ' An empty own to bound adds no condition on the other row's from field, so the range
            ' is treated as open upwards.
            If Not Convert.IsDBNull(secondValue) Then
                If firstNull Then
                    criteria.Add(New NumberedViewFieldSearchCriteria(findView.FindFilterField(FirstField), _
                        ComparisonType.Equals, DBNull.Value))
                Else
                    If IsFromInclusive And IsToInclusive Then
                        intervalComparison = ComparisonType.SmallerOrEqual
                    Else
                        intervalComparison = ComparisonType.SmallerThan
                    End If

                    criteria.Add(New NumberedViewFieldSearchCriteria(findView.FindFilterField(FirstField), _
                        intervalComparison, secondValue))
                End If
            End If

            ' Restricting values are compared for equality with this row's values, so ranges
            ' collide only within the same group.
            If myRestrictingFields IsNot Nothing Then
                For Each restrictingField As Field In myRestrictingFields
                    criteria.Add(New NumberedViewFieldSearchCriteria( _
                        findView.FindFilterField(restrictingField), _
                        ComparisonType.Equals, _
                        Me.FieldValue(args, restrictingField)))
                Next
            End If


            ' Leaves out the row under check, which would otherwise always overlap itself.
            criteria.Add(New NumberedViewFieldSearchCriteria( _
                findView.FindDisplayField(FirstField.Parent.PrimaryKeyField), _
                ComparisonType.Unequals, _
                Me.FieldValue(args, FirstField.Parent.PrimaryKeyField)))

            criteria.SortedResults = False

            ' Only the primary key is loaded. It is read below as a Guid to describe the
            ' conflicting row.
            Dim dataLoad As DataAccessor = New DataAccessor( _
                args.RowCache.DBFactory, _
                criteria, _
                New ViewField() {findView.FindDisplayField(FirstField.Parent.PrimaryKeyField)})

            If dataLoad.LoadData(args.Transaction) > 0 Then
                ' When the row cache has no row for that key, the message is given without a
                ' description of the conflicting record.
                Dim dr As DataRow = args.RowCache.GetRow(FirstField.Parent, CType(dataLoad.FirstRow(0), Guid))
                Dim rowDescriptionSpecific As String
                If dr Is Nothing Then
                    rowDescriptionSpecific = String.Empty
                Else
                    rowDescriptionSpecific = String.Concat(" Folgender Datensatz steht in Konflikt: ", FirstField.Parent.RowDescriptionByEditView(args.Transaction, dr, Nothing))
                End If

                ' {1} and {2} show this row's from and to values, each formatted by its own field.
                args.ErrorMessage = String.Format( _
                    "Es existiert mindestens bereits ein anderer Datensatz in der Tabelle '{0}', der sich mit " & _
                    "dem angegebenen Bereich {1} - {2} in den Feldern {3} und {4} überlappt.{5}", _
                    FirstField.Parent.FriendlyName, _
                    FirstField.FormatValue(args.Transaction, Me(args)), _
                    SecondField.FormatValue(args.Transaction, SecondFieldValue(args)), _
                    FirstField.FriendlyName, _
                    SecondField.FriendlyName, _
                    rowDescriptionSpecific)
                args.FocusField = FirstField
            End If
        End Sub

        Public Property IsFromInclusive() As Boolean

        Public Property IsToInclusive() As Boolean

        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            If Enabled Then
                ' The plain pass compares both bounds. Another row with an empty bound would not
                ' satisfy a greater or smaller criterion. So each nullable field gets a pass that
                ' matches that bound as empty, and two nullable fields get a pass for rows with
                ' both bounds empty.
                CheckRow(args, False, False)
                ' An empty ErrorMessage means no conflict so far. Once one pass sets a message,
                ' the remaining passes are skipped.
                If args.ErrorMessage.Length = 0 AndAlso FirstField.IsNullable Then
                    CheckRow(args, True, False)
                End If
                If args.ErrorMessage.Length = 0 AndAlso SecondField.IsNullable Then
                    CheckRow(args, False, True)
                End If
                If args.ErrorMessage.Length = 0 AndAlso FirstField.IsNullable AndAlso SecondField.IsNullable Then
                    CheckRow(args, True, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' False turns the whole check off. Every constructor sets it to True.
        ''' </summary>
        Public Property Enabled() As Boolean

    End Class
End Namespace
