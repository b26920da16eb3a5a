Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards

''' <summary>
''' Raises the Ansätze of the plan years (Startjahr + 2, Startjahr + 3, each where chosen) of the
''' rows that the view shows by a percentage, rounded like entered values. Read-only and subtotal
''' rows and empty Ansätze are left as they are.
''' </summary>
Public Class AnsatzGrowthWizard
    Inherits WizardBase

    ''' <summary>
    ''' Scales the later plan-year estimates of every editable, non-subtotal row visible in a
    ''' DataView by a percentage the user enters. The single GrowthStep collects the percentage and
    ''' two year checkboxes labelled from the Startjahr. DoWork fetches that step with GetFirstStep,
    ''' turns the percentage into a factor and asks the step which columns to change. Rows are
    ''' copied into a list before any write, then each chosen non-null column is multiplied and
    ''' rounded to a whole number.
    ''' </summary>
    Private Class GrowthStep
        Inherits FieldValuePairWizardStep

        Private ReadOnly myStartjahr As Integer
        Private myPercentField As DecimalField
        Private myYear2Field As BooleanField
        Private myYear3Field As BooleanField

        Friend Sub New(ByVal startjahr As Integer)
            MyBase.New("Steigerung")
            myStartjahr = startjahr
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = "Ansätze steigern"
            Description = "Um wie viel Prozent sollen die Ansätze der angezeigten Haushaltsstellen steigen (negativ für eine Senkung)?"

            myPercentField = New DecimalField("Percent", False, -100D, 1000D)
            myPercentField.FriendlyName = "Steigerung in %"
            ' With the default 0 the factor is 1, so finishing at once only rounds values that are
            ' not whole.
            Data.Add(myPercentField, 0D)

            myYear2Field = New BooleanField("Year2")
            myYear2Field.FriendlyName = "Ansatz " & (myStartjahr + 2).ToString(Globalization.CultureInfo.CurrentCulture)
            Data.Add(myYear2Field, True)

            myYear3Field = New BooleanField("Year3")
            myYear3Field.FriendlyName = "Ansatz " & (myStartjahr + 3).ToString(Globalization.CultureInfo.CurrentCulture)
            Data.Add(myYear3Field, True)

            CanFinish = True
        End Sub

        Friend ReadOnly Property Percent() As Decimal
            Get
                Return FieldValueTyped(Of Decimal)(myPercentField, 0D)
            End Get
        End Property

        Friend ReadOnly Property ColumnNames() As List(Of String)
            Get
                Dim names As New List(Of String)
                ' Ansatz2 belongs to Startjahr + 2 and Ansatz3 to Startjahr + 3; with neither box
                ' checked the list is empty and DoWork writes nothing.
                If IsTrue(myYear2Field) Then names.Add("Ansatz2")
                If IsTrue(myYear3Field) Then names.Add("Ansatz3")
                Return names
            End Get
        End Property
    End Class

    Private ReadOnly myView As DataView

    Public Sub New(ByVal startjahr As Integer, ByVal view As DataView)
        MyBase.New(New GrowthStep(startjahr))
        ' MyBase.New must come first, so the step is built before a null view is rejected.
        If view Is Nothing Then Throw New ArgumentNullException("view")
        myView = view
    End Sub

    Protected Overrides Sub DoWork()
        Dim growthStep As GrowthStep = GetFirstStep(Of GrowthStep)()
        ' Percent 10 gives factor 1.1, so 1234 becomes 1357.4 and then 1357; Percent -100 gives
        ' factor 0 and sets every chosen Ansatz to 0.
        Dim factor As Decimal = 1D + growthStep.Percent / 100D
        ' The rows are taken first: a changed Ansatz may move a row out of a filtered view.
        Dim rows As List(Of AnsatzerfassungDataSet.AnsatzerfassungSelectRow) =
            myView.Cast(Of DataRowView)().Select(Function(rowView) CType(rowView.Row, AnsatzerfassungDataSet.AnsatzerfassungSelectRow)).ToList()
        For Each row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow In rows
            ' A null IsReadOnly fails Equals(False), so such rows are skipped as well.
            If row("IsReadOnly").Equals(False) AndAlso Not Store.IsSubtotal(row) Then
                For Each columnName As String In growthStep.ColumnNames
                    If Not row.IsNull(columnName) Then
                        ' Each column is scaled from its own old value, so Ansatz3 never depends
                        ' on the new Ansatz2.
                        row(columnName) = Decimal.Round(CDec(row(columnName)) * factor)
                    End If
                Next
            End If
        Next
    End Sub

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Ansätze steigern"
        End Get
    End Property

End Class
