' Enforces how many of a set of fields in a row may or must hold a value, in memory through
' CheckRow and in SQL Server through AddSqlServerCheckExpression. The constructors validate and
' store the field array and a CheckType, and both checking paths then branch on that CheckType.
' CheckRow counts the non-null fields once and compares the count with what the rule allows. On a
' failure it builds a German message that lists the fields involved. AddSqlServerCheckExpression
' composes the same rule from small Add helpers, each of which appends one grouped condition to a
' ConditionBuilder.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
    Public Class FieldsNotNullRowValidator
        Inherits RowValidatorBase

        ''' <summary>
        ''' Each member names a rule on the number of filled fields. The two members starting with
        ''' First treat the first field as a switch for the remaining ones.
        ''' </summary>
        Public Enum CheckType
            ZeroOrOneNotNull
            ExactlyOneNotNull
            OneOrMoreNotNull
            AllNullOrAllNotNull
            AllNull
            AllNotNull
            FirstNullRemainingNotNullOrFirstNotNullRemainingNull
            FirstNullOrRemainingNotNull
        End Enum

        ''' <summary>
        ''' Holds at least one field and no Nothing entries, as SetFields enforces. Order matters,
        ''' because the First rules read index 0.
        ''' </summary>
        Private myFields() As Field

        Public ReadOnly Property Check() As CheckType

        Private Sub SetFields(ByVal fieldArray() As Field)
            ' A missing array and an empty array are both rejected with ArgumentNullException
            ' naming fields.
            If fieldArray Is Nothing OrElse fieldArray.Length = 0 Then
                Throw New ArgumentNullException("fields")
            End If

            ' Array.IndexOf with Nothing finds any null element, which would break the name
            ' lookups in both checking paths.
            If Array.IndexOf(fieldArray, Nothing) >= 0 Then
                Throw New ArgumentException("fields darf keine Nothing-Elemente enthalen.")
            End If

            myFields = fieldArray
        End Sub

        <Obsolete("This constructor overlay is obsolete and should not be used for new projects. Please use the overlay using ParamArray instead.")> _
        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal firstField As Field, _
            ByVal secondField As Field, _
            ByVal check As CheckType)
            MyBase.New(action)
            ' Wraps the two fields in an array so the same SetFields rules apply.
            SetFields(New Field() {firstField, secondField})
            Me.Check = check
        End Sub

        <Obsolete("This constructor overlay is obsolete and should not be used for new projects. Please use the overlay using ParamArray instead.")> _
        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal fields() As Field, _
            ByVal check As CheckType)
            MyBase.New(action)
            SetFields(fields)
            Me.Check = check
        End Sub

        ''' <summary>
        ''' The ParamArray form lets callers list fields directly after the check type. An empty
        ''' list still reaches SetFields and throws.
        ''' </summary>
        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal check As CheckType, _
            ByVal ParamArray fields() As Field)
            MyBase.New(action)
            SetFields(fields)
            Me.Check = check
        End Sub

        Public ReadOnly Property Fields() As IEnumerable(Of Field)
            Get
                Return myFields
            End Get
        End Property

        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            Dim errorMessageBuilder As System.Text.StringBuilder = Nothing
            Dim isFirstRelevantForErrorMessage As Boolean = False

            ' Despite its name, this counts the fields whose value in this row is not DBNull.
            Dim allowed As Integer = 0

            ' Every field is visited, so FocusField ends on the last filled field. Later branches
            ' may overwrite it or fall back to the first field.
            For Each currentField As Field In myFields
                If Not Convert.IsDBNull(Me(args, currentField)) Then
                    allowed = allowed + 1
                    args.FocusField = currentField
                End If
            Next

            ' Each case sets errorMessageBuilder only when the count breaks the rule, so a Nothing
            ' builder means the row passes. Only Abort and Warn produce a message prefix.
            Select Case Check
                Case CheckType.ExactlyOneNotNull
                    If allowed <> 1 Then
                        Select Case Action
                            Case RowValidatorAction.Abort
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Von den folgenden Feldern muss genau eines ausgefüllt sein: ")
                            Case RowValidatorAction.Warn
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Von den folgenden Feldern sollte genau eines ausgefüllt sein: ")
                        End Select
                    End If

                Case CheckType.OneOrMoreNotNull
                    If allowed = 0 Then
                        Select Case Action
                            Case RowValidatorAction.Abort
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Von den folgenden Feldern muss mindestens eines ausgefüllt sein: ")
                            Case RowValidatorAction.Warn
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Von den folgenden Feldern sollte mindestens eines ausgefüllt sein: ")
                        End Select
                    End If

                Case CheckType.ZeroOrOneNotNull
                    If allowed > 1 Then
                        Select Case Action
                            Case RowValidatorAction.Abort
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Von den folgenden Feldern darf höchstens eines ausgefüllt sein: ")
                            Case RowValidatorAction.Warn
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Von den folgenden Feldern sollte höchstens eines ausgefüllt sein: ")
                        End Select
                    End If

                Case CheckType.AllNullOrAllNotNull
                    ' Passes only at the two ends. With three fields, counts 0 and 3 pass, while 1
                    ' and 2 fail.
                    If allowed <> 0 And allowed <> myFields.Length Then
                        Select Case Action
                            Case RowValidatorAction.Abort
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Die folgenden Felder müssen entweder alle frei bleiben oder alle ausgefüllt sein: ")
                            Case RowValidatorAction.Warn
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Die folgenden Felder sollten entweder alle frei bleiben oder alle ausgefüllt sein: ")
                        End Select
                    End If

                Case CheckType.AllNull
                    If allowed <> 0 Then
                        Select Case Action
                            Case RowValidatorAction.Abort
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Die folgenden Felder müssen frei bleiben: ")
                            Case RowValidatorAction.Warn
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Die folgenden Felder sollten frei bleiben: ")
                        End Select
                    End If

                Case CheckType.AllNotNull
                    If allowed <> myFields.Length Then
                        Select Case Action
                            Case RowValidatorAction.Abort
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Die folgenden Felder müssen ausgefüllt sein: ")
                            Case RowValidatorAction.Warn
                                errorMessageBuilder = New System.Text.StringBuilder( _
                                "Die folgenden Felder sollten ausgefüllt sein: ")
                        End Select
                    End If

                ' Either the first field is empty and every other one is filled, or the first is
                ' filled and every other one is empty.
                Case CheckType.FirstNullRemainingNotNullOrFirstNotNullRemainingNull

                    Dim informativeWord As String = String.Empty
                    Select Case Action
                        Case RowValidatorAction.Abort
                            informativeWord = "müssen"
                        Case RowValidatorAction.Warn
                            informativeWord = "sollten"
                    End Select

                    ' With three fields, an empty first field and one other filled field give a
                    ' count of 1 rather than 2, so the row fails. A filled first field with
                    ' nothing else filled gives a count of 1 and passes.
                    If Convert.IsDBNull(Me(args, myFields(0))) Then
                        If allowed <> myFields.Length - 1 Then
                            errorMessageBuilder = _
                                New System.Text.StringBuilder( _
                                    String.Format( _
                                        "Wenn '{0}' nicht ausgefüllt ist, {1} die folgenden Felder ausgefüllt sein: ", _
                                        myFields(0).FriendlyName, _
                                        informativeWord))
                            ' The first field already appears in the message prefix, so the
                            ' listing loop below skips it.
                            isFirstRelevantForErrorMessage = True
                        End If
                    Else
                        If allowed <> 1 Then
                            errorMessageBuilder = _
                                New System.Text.StringBuilder( _
                                    String.Format( _
                                        "Wenn '{0}' ausgefüllt ist, {1} die folgenden Felder frei bleiben: ", _
                                        myFields(0).FriendlyName, _
                                        informativeWord))
                            isFirstRelevantForErrorMessage = True
                        End If
                    End If

                Case CheckType.FirstNullOrRemainingNotNull
                    ' Fails only when the first field is filled and at least one field is empty.
                    ' An empty first field passes whatever the rest hold.
                    If allowed <> myFields.Length AndAlso Not Convert.IsDBNull(Me(args, myFields(0))) Then
                        Dim informativeWord As String = String.Empty
                        Select Case Action
                            Case RowValidatorAction.Abort
                                informativeWord = "müssen"
                            Case RowValidatorAction.Warn
                                informativeWord = "sollten"
                        End Select

                        errorMessageBuilder = _
                            New System.Text.StringBuilder( _
                                String.Format( _
                                    "Wenn {0} ausgefüllt ist, {1} die folgenden Felder auch ausgefüllt werden: ", _
                                    myFields(0).FriendlyName, _
                                    informativeWord))
                        ' Focus moves to the second field, so this case needs the array to hold at
                        ' least two fields.
                        args.FocusField = myFields(1)
                    End If

            End Select


            If errorMessageBuilder IsNot Nothing Then
                ' Despite its name, this turns True once a name has been appended, so every later
                ' name is preceded by a comma.
                Dim firstField As Boolean = False
                For Each currentField As Field In myFields
                    ' The skip flag is consumed on the first iteration only, which drops
                    ' myFields(0) from the list.
                    If isFirstRelevantForErrorMessage Then
                        isFirstRelevantForErrorMessage = False
                    Else
                        Dim referenceField As ReferenceField = TryCast(currentField, ReferenceField)

                        ' Reference fields are listed only if the current user may select from all
                        ' tables in the master table's edit view. Other fields are always listed.
                        If referenceField Is Nothing OrElse referenceField.MasterTable.EditView.GetCurrentUserPermissions()(Operations.SelectFromAllTables) Then
                            If firstField Then
                                errorMessageBuilder.Append(", ")
                            Else
                                firstField = True
                            End If

                            errorMessageBuilder.Append(currentField.FriendlyName)
                        End If
                    End If
                Next

                args.ErrorMessage = errorMessageBuilder.ToString

                ' Reached when no field was filled and no branch set a focus, for example
                ' AllNotNull with every field empty.
                If args.FocusField Is Nothing Then
                    args.FocusField = myFields(0)
                End If
            End If
        End Sub

        Private Sub AddOneOrMoreNotNull(ByVal cb As ConditionBuilder)
            ' Produces A IS NOT NULL OR B IS NOT NULL and so on as one expression in the caller's
            ' builder.
            Dim cbOr As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)

            For Each currentField As Field In myFields
                cbOr.AddExpression(currentField.Name & " IS NOT NULL")
            Next

            cb.AddExpression(cbOr.ToString)
        End Sub

        ''' <summary>
        ''' The AND of the IS NULL terms. It is reused for AllNull, ZeroOrOneNotNull and
        ''' AllNullOrAllNotNull.
        ''' </summary>
        Private Sub AddAllNull(ByVal cb As ConditionBuilder)
            Dim cbAnd As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)

            For Each currentField As Field In myFields
                cbAnd.AddExpression(currentField.Name & " IS NULL")
            Next

            cb.AddExpression(cbAnd.ToString)
        End Sub

        Private Sub AddAllNotNull(ByVal cb As ConditionBuilder)
            Dim cbAnd As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)

            For Each currentField As Field In myFields
                cbAnd.AddExpression(currentField.Name & " IS NOT NULL")
            Next

            cb.AddExpression(cbAnd.ToString)
        End Sub

        ''' <summary>
        ''' For each field, builds a group in which that field is set and all the others are null,
        ''' then ORs the groups. With A and B, the groups are A IS NOT NULL with B IS NULL, and A IS
        ''' NULL with B IS NOT NULL.
        ''' </summary>
        Private Sub AddExactlyOneNotNull(ByVal cb As ConditionBuilder)
            Dim cbOr As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)

            Dim cbAnd As ConditionBuilder
            For Each currentField As Field In myFields
                cbAnd = New ConditionBuilder()
                For Each fieldX As Field In myFields
                    If currentField Is fieldX Then
                        cbAnd.AddExpression(fieldX.Name & " IS NOT NULL")
                    Else
                        cbAnd.AddExpression(fieldX.Name & " IS NULL")
                    End If
                Next
                cbOr.AddExpression(cbAnd.ToString)
            Next

            cb.AddExpression(cbOr.ToString)
        End Sub

        ''' <summary>
        ''' With firstNull True, the first field gets IS NULL and the rest get IS NOT NULL. With
        ''' False the terms are swapped.
        ''' </summary>
        Private Sub AddFirstNullRemainingNotNullOrFirstNotNullRemainingNull(ByVal cbOr As ConditionBuilder, ByVal firstNull As Boolean)
            Dim cbAnd As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)

            Dim firstField As Boolean = True
            For Each currentField As Field In myFields
                ' Take firstNull False. On the first field, True differs from False and gives IS
                ' NOT NULL. On later fields, False equals False and gives IS NULL.
                If firstField = firstNull Then
                    cbAnd.AddExpression(currentField.Name & " IS NULL")
                Else
                    cbAnd.AddExpression(currentField.Name & " IS NOT NULL")
                End If
                firstField = False
            Next

            cbOr.AddExpression(cbAnd.ToString)
        End Sub

        ''' <summary>
        ''' Builds first IS NULL OR (second IS NOT NULL AND third IS NOT NULL and so on), matching
        ''' the CheckRow rule.
        ''' </summary>
        Private Sub AddFirstNullOrRemainingNotNull(ByVal cb As ConditionBuilder)
            Dim cbOr As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            Dim cbAnd As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)

            ' Marks the first iteration, so the loop leaves the first field out of the AND group
            ' because the IS NULL term already covers it.
            Dim firstField As Boolean = True
            cbOr.AddExpression(myFields(0).Name & " IS NULL")

            For Each currentField As Field In myFields
                If firstField Then
                    firstField = False
                Else
                    cbAnd.AddExpression(currentField.Name & " IS NOT NULL")
                End If
            Next

            cbOr.AddExpression(cbAnd.ToString)
            cb.AddExpression(cbOr.ToString)
        End Sub

        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
            MyBase.AddSqlServerCheckExpression(conditionBuilder)

            ' Each case adds exactly one grouped expression to the caller's builder, so the rule
            ' combines with whatever the base call added.
            Select Case Check
                Case CheckType.ExactlyOneNotNull
                    Me.AddExactlyOneNotNull(conditionBuilder)
                Case CheckType.OneOrMoreNotNull
                    Me.AddOneOrMoreNotNull(conditionBuilder)
                Case CheckType.ZeroOrOneNotNull
                    ' At most one filled field means either all are null or exactly one is filled,
                    ' so both groups are ORed.
                    Dim cbOr As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
                    Me.AddAllNull(cbOr)
                    Me.AddExactlyOneNotNull(cbOr)
                    conditionBuilder.AddExpression(cbOr.ToString)
                Case CheckType.AllNullOrAllNotNull
                    Dim cbOr As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
                    Me.AddAllNull(cbOr)
                    Me.AddAllNotNull(cbOr)
                    conditionBuilder.AddExpression(cbOr.ToString)
                Case CheckType.AllNull
                    Me.AddAllNull(conditionBuilder)
                Case CheckType.AllNotNull
                    Me.AddAllNotNull(conditionBuilder)
                Case CheckType.FirstNullRemainingNotNullOrFirstNotNullRemainingNull
                    ' Called twice with opposite flags to get the two allowed shapes, which are
                    ' then ORed.
                    Dim cbOr As ConditionBuilder = New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
                    Me.AddFirstNullRemainingNotNullOrFirstNotNullRemainingNull(cbOr, True)
                    Me.AddFirstNullRemainingNotNullOrFirstNotNullRemainingNull(cbOr, False)
                    conditionBuilder.AddExpression(cbOr.ToString)
                Case CheckType.FirstNullOrRemainingNotNull
                    Me.AddFirstNullOrRemainingNotNull(conditionBuilder)
            End Select
        End Sub
    End Class

End Namespace
