Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace RuntimeCalculatorTypes

  ''' <summary>
  ''' Runtime calculator showing the sum of a field in a detail table being calculated for one master row.
  ''' </summary>
  ''' <seealso cref="QueryBasedRuntimeCalculatorBase"/>
  Public Class ShowDetailFieldSum
    Inherits QueryBasedRuntimeCalculatorBase

    ''' <summary>
    ''' This is Shared because it runs inside the MyBase.New argument, before the instance exists.
    ''' It also makes the argument checks happen before the base is built.
    ''' </summary>
    Private Shared Function CreateOutputFields(detailField As NumericField, detailReference As ReferenceField) As Field()
      If detailField Is Nothing Then Throw New ArgumentNullException("detailField")
      If detailReference Is Nothing Then Throw New ArgumentNullException("detailReference")
      If detailField.Parent IsNot detailReference.Parent Then Throw New ArgumentException("detailField and detailReference must belong to the same table.")
      ' The clone keeps the numeric type of the detail field for the sum without altering the
      ' detail field itself.
      Dim sumField = detailField.Clone(True)
      ' Table, reference and field names all go into the name, so sums over different references
      ' or fields stay distinct. For example, table Item, reference Order and field Amount give
      ' "TableItemReferenceOrderSumOfAmount".
      sumField.Name = "Table" + detailReference.Parent.Name + "Reference" + detailReference.Name + "SumOf" + detailField.Name
      sumField.FriendlyName = detailField.Parent.FriendlyName + ": Summe " + detailField.FriendlyName
      ' The sum is computed, so it is shown but never edited.
      sumField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Return {sumField}
    End Function

    ''' <summary>Creates a new instance.</summary>
    ''' <param name="detailField">The detail field to sum up (must not be null)</param>
    ''' <param name="detailReference">The detail reference that leads to the master table (must not be null).</param>
    ''' <exception cref="ArgumentNullException">If <paramref name="detailField"/> or <paramref name="detailReference"/> is null.</exception>
    ''' <exception cref="ArgumentException">If <paramref name="detailField"/> and <paramref name="detailReference"/> do not belong to the same <see cref="Table"/>.</exception>
    Public Sub New(detailField As NumericField, detailReference As ReferenceField)
      MyBase.New(CreateOutputFields(detailField, detailReference))
      Me.myDetailField = detailField
      Me.myDetailReference = detailReference
    End Sub

    ''' <summary>Creates a query that shows the output fields.</summary>
    ''' <param name="args">Never null in runtime</param>
    ''' <returns>The query</returns>
    ''' <remarks>When overridden in a derived class, it must return a not null <see cref="QueryDefinition"/>  It must have as many columns as <see cref="RuntimeCalculatorBase.OutputFields"/> and they show the result of the calculation.</remarks>
    Protected Overrides Function CreateQuery(args As RuntimeCalculatorInvocationArgs) As QueryDefinition
      Dim query = New QueryDefinition(Me.myDetailField.Parent, False)
      Dim root = query.Root
      Dim fieldInfos = root.FieldInfos
      ' The sum column is aliased to the output field's name, which ties the query result to
      ' OutputFields(0).
      Dim sumFieldInfo = fieldInfos.Add(Me.myDetailField)
      sumFieldInfo.DisplayValue = True
      sumFieldInfo.GroupCalculation = FieldInfo.GroupCalculationType.Sum
      sumFieldInfo.AliasName = Me.OutputFields(0).Name

      Dim referenceFieldInfo = fieldInfos.Add(Me.myDetailReference)
      ' Only detail rows whose reference equals the invoking row's primary key are summed.
      referenceFieldInfo.Conditions.Add(New EqualsCondition(args.InvokingPrimaryKey))

      Return query
    End Function

    Private ReadOnly myDetailField As NumericField
    Private ReadOnly myDetailReference As ReferenceField
  End Class
End Namespace
