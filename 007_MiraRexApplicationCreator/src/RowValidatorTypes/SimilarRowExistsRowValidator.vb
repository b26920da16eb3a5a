' Reports a duplicate when another row of the same table has the same values in the checked
' fields, under optional fixed field-value constraints. CheckRow first tests the constraints on
' the current row. It then builds search criteria on the table's FindView and loads at most one
' matching primary key through a DataAccessor in the check's transaction. The validator owns the
' Constraints collection and disposes it. The class is compiled only when CF is not defined.
#If Not CF Then
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes
Imports System.Text

Namespace RowValidatorTypes
    Public Class SimilarRowExistsRowValidator
        Inherits RowValidatorBase
        Implements IDisposable

#Region "Enum CheckMode"
        Public Enum CheckMode
            CheckAlways
            SkipCheckForNullValues
        End Enum
#End Region

#Region "Fields"
        Private myFields As Field()
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The array must be non-empty, every field must belong to the first field's table, that
        ''' table's FindView must already exist, and each field must be in it. myFields is set only
        ''' after all fields pass.
        ''' </summary>
        Private Sub CheckFields(ByVal fields As Field())
            If fields Is Nothing OrElse fields.Length = 0 Then Throw New ArgumentNullException("fields")
            For Each i As Field In fields
                If i.Parent Is fields(0).Parent Then
                    If i.Parent.FindView Is Nothing Then
                        Throw New InvalidOperationException(String.Format("Der FindView der Tabelle {0} muss bereits erzeugt sein.", i.Parent.Name))
                    Else
                        If Not i.Parent.FindView.Contains(i, True, True) Then _
                         Throw New ArgumentException(String.Format("Das Feld {0} ist nicht im FindView der Tabelle {1} enthalten.", i.Name, i.Parent.Name))
                    End If
                Else
                    Throw New ArgumentException("Alle Felder müssen von der selben Tabelle stammen.", "fields")
                End If
            Next
            myFields = fields
        End Sub

        Public Sub New(ByVal fields As Field())
            MyBase.New(RowValidatorAction.Warn)
            CheckFields(fields)
        End Sub

        ''' <summary>
        ''' Each constraint must be non-null and belong to the fields' table; fields(0) exists here
        ''' because CheckFields rejects empty arrays.
        ''' </summary>
        Public Sub New(ByVal fields As Field(), ByVal action As RowValidatorAction, ByVal ParamArray constraints() As FieldValuePair)
            MyBase.New(action)
            CheckFields(fields)
            For Each i As FieldValuePair In constraints
                If i Is Nothing Then Throw New ArgumentException("constraints must not contain Null elements.")
                If i.Field.Parent IsNot fields(0).Parent Then Throw New ArgumentException("All constraint fields must belong to the same table as the fields to check.")
                Me.Constraints.Add(i)
            Next
            ' With Abort, a row whose checked field is empty is not checked at all, so this
            ' validator never rejects an empty value; other actions keep CheckAlways.
            If action = RowValidatorAction.Abort Then Mode = CheckMode.SkipCheckForNullValues
        End Sub

        Public Sub New(ByVal fields As Field(), ByVal mode As CheckMode)
            MyBase.New(RowValidatorAction.Warn)

            CheckFields(fields)
            Me.Mode = mode
        End Sub

        Public ReadOnly Property Constraints() As FieldValuePairCollection = New FieldValuePairCollection()

        ''' <summary>
        ''' CheckAlways also searches for DBNull values; SkipCheckForNullValues skips the whole
        ''' check as soon as a checked field is DBNull.
        ''' </summary>
        Public Property Mode() As CheckMode = CheckMode.CheckAlways
#End Region

#Region "Methods"
        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            ' Unchanged and deleted rows are not checked.
            If args.Row.RowState = Data.DataRowState.Added Or args.Row.RowState = Data.DataRowState.Modified Then
                ' Nach dem Constraint fragen und Ausstieg falls V = false...
                Dim constraintsV As Boolean = True
                ' The check applies only when the row's values equal every constraint value, and
                ' one mismatch skips the row; with no constraints the check always runs.
                For Each i As FieldValuePair In Me.Constraints
                    If Not Field.AreValuesEqual(args.Row(i.Field.Name), i.Value) Then
                        constraintsV = False
                        Exit For
                    End If
                Next

                If constraintsV Then
                    ' Jede Kombination von Werten der relevanten Felder ist nur einmal erlaubt (z.B. Assessor+Validator). Also...
                    Dim sc As New SearchCriteriaCollection(myFields(0).Parent.FindView)
                    Dim v As Object
                    ' constraintsV is reused as the go-ahead flag: a DBNull value in
                    ' SkipCheckForNullValues mode clears it and stops building criteria.
                    For Each i As Field In myFields
                        v = Me(args, i)
                        If Mode = CheckMode.SkipCheckForNullValues AndAlso Convert.IsDBNull(v) Then
                            constraintsV = False 'bei Null-Werten überhaupt nicht checken.
                            Exit For
                        End If
                        ' The checked values are matched through the FindView's filter fields,
                        ' while the primary key and the constraints below use display fields.
                        sc.Add(New NumberedViewFieldSearchCriteria(sc.FindView.FindFilterField(i), ComparisonType.Equals, v))
                    Next

                    If constraintsV Then
                        ' A modified row already exists in the table, so it is excluded by its
                        ' "ID" value; otherwise it would match itself.
                        If args.Row.RowState = Data.DataRowState.Modified Then _
                          sc.Add(New NumberedViewFieldSearchCriteria(sc.FindView.FindDisplayField(myFields(0).Parent.PrimaryKeyField), _
                           ComparisonType.Unequals, args.Row("ID")))
                        ' The table's arbitrary restriction expressions narrow the search, so only
                        ' rows that pass them count as duplicates.
                        For Each k As ArbitraryRestrictionExpression In myFields(0).Parent.ArbitraryRestrictionExpressions
                            sc.Add(New ArbitraryRestrictionSearchCriteria(k))
                        Next
                        For Each i As FieldValuePair In Me.Constraints
                            sc.Add(New NumberedViewFieldSearchCriteria(sc.FindView.FindDisplayField(i.Field), ComparisonType.Equals, i.Value))
                        Next
                        ' Only existence matters, so the results are unsorted, capped at one row,
                        ' and hold just the primary key column.
                        sc.SortedResults = False
                        sc.MaxRows = 1
                        Dim da As New DataAccessor(DefaultObjects.DBFactory, sc, New ViewField() {sc.FindView.FindDisplayField(myFields(0).Parent.PrimaryKeyField)})
                        If da.LoadData(args.Transaction) > 0 Then
                            Dim str As New StringBuilder()

                            If myFields.Length = 1 Then
                                str.Append("Dublettenhinweis: Ein Datensatz mit denselben Werten im Feld ")
                                str.Append(myFields(0).FriendlyName)
                            Else
                                str.Append("Dublettenhinweis: Ein Datensatz mit denselben Werten in den Feldern ")
                                ' i counts the fields already written: no separator before the
                                ' first, " und " before the last and ", " otherwise, so A, B, C
                                ' gives 'A, B und C'.
                                Dim i As Integer
                                For Each fld In myFields
                                    If i > 0 Then
                                        If i = myFields.Length - 1 Then ' Einziger Sonderfall.
                                            str.Append(" und ")
                                        Else
                                            str.Append(", ")
                                        End If
                                    End If
                                    str.Append(fld.FriendlyName)
                                    i += 1
                                Next
                            End If

                            If Me.Constraints.Count > 0 Then
                                If Me.Constraints.Count = 1 Then
                                    str.Append(" und dem Wert ")
                                Else
                                    str.Append(" und den Werten ")
                                End If

                                ' The constraints are listed as 'name' = 'value', separated by
                                ' commas; the comma is left out for the item that is the same
                                ' instance as the first constraint.
                                For Each fv As FieldValuePair In Me.Constraints
                                    If fv IsNot Me.Constraints(0) Then str.Append(", ")
                                    str.Append("'"c)
                                    str.Append(fv.Field.FriendlyName)
                                    str.Append("' = '")
                                    str.Append(fv.Field.FormatValue(args.Transaction, fv.Value))
                                    str.Append("'"c)
                                Next
                            End If
                            str.Append(" existiert bereits.")
                            args.ErrorMessage = str.ToString()
                            args.FocusField = myFields(0)
                        End If
                    End If
                End If
            End If
        End Sub

#If Not CF Then
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", MessageId:="_Constraints", Justification:="The warning demands that Dispose() should dispose Constraints - which it does already.")> _
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Constraints are disposed only on the first call with disposing True; disposedValue
            ' is set either way.
            If Not Me.disposedValue Then
                If disposing Then
                    Me.Constraints.Dispose()
                End If

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

        Private disposedValue As Boolean ' To detect redundant calls
#End If
#End Region

    End Class
End Namespace
#End If
