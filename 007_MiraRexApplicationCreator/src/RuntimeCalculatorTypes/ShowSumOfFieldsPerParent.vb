Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.Utilities

Namespace RuntimeCalculatorTypes

  ''' <summary>
  ''' Class for showing the sum of fields of a dependent table per parent. 
  ''' </summary>
  ''' <seealso cref="QueryBasedRuntimeCalculatorBase"/>
  Public Class ShowSumOfFieldsPerParent
    Inherits QueryBasedRuntimeCalculatorBase

    ''' <summary>Creates a new instance.</summary>
    ''' <param name="parentReference">The reference of the dependent table pointing to the parent table. (must not be null)</param>
    ''' <param name="fieldNamesToAdd">The names of the computable fields (must not contain null or empty strings) of the dependent table to be summed up. If no fields are specified, all computable fields of the dependent table will be summed up.</param>
    ''' <exception cref="ArgumentNullException"><paramref name="parentReference"/> is null.</exception>
    ''' <exception cref="ArgumentException"><paramref name="fieldNamesToAdd"/> contains null or empty strings.</exception>
    ''' <exception cref="ArgumentException"><paramref name="fieldNamesToAdd"/> specifies a nonexisting field.</exception>
    ''' <exception cref="ArgumentException"><paramref name="fieldNamesToAdd"/> specifies a field that does not support computations.</exception>
    ''' <exception cref="ArgumentException">No computable fields cound be found.</exception>
    Public Sub New(parentReference As ReferenceField, ParamArray fieldNamesToAdd() As String)
      ' The base starts with no fields, and OutputFields is filled below before the count check at
      ' the end.
      MyBase.New(New Field() {})
      If parentReference Is Nothing Then Throw New ArgumentNullException("parentReference")
      Me.myParentReference = parentReference
      ' With no names given, every computable result field of every supplement field view of the
      ' reference's own table is taken. Non-computable fields are skipped silently here.
      If fieldNamesToAdd Is Nothing OrElse fieldNamesToAdd.Length = 0 Then
        For Each matchingTableView In parentReference.Parent.SupplementFieldViews
          For Each resultField In matchingTableView.ResultFields
            If resultField.SupportsStatisticalComputations Then Me.OutputFields.Add(resultField)
          Next
        Next
      Else
        For Each fieldNameToAdd In fieldNamesToAdd
          If String.IsNullOrEmpty(fieldNameToAdd) Then Throw New ArgumentException("fieldNamesToAdd must not contain Nothing or empty strings.")
          Dim foundField As Field = Nothing
          ' The first view that has the name wins, and later views are not searched.
          For Each matchingTableView In parentReference.Parent.SupplementFieldViews
            foundField = matchingTableView.ResultFields(fieldNameToAdd)
            If foundField IsNot Nothing Then Exit For
          Next
          If foundField Is Nothing Then Throw New ArgumentException("Field " + fieldNameToAdd + " does not exist in table " + parentReference.Parent.Name + " or its supplements.")
          ' A named field that cannot be computed throws instead of being skipped, unlike the
          ' no-names branch.
          If foundField.SupportsStatisticalComputations Then
            Me.OutputFields.Add(foundField)
          Else
            Throw New ArgumentException("Field " + fieldNameToAdd + " does not support computations.")
          End If
        Next
      End If
      ' An empty result throws, for example when the table has no computable fields at all.
      If Me.OutputFields.Count = 0 Then Throw New ArgumentException("No computable fields found.")
    End Sub

    ''' <summary>Creates a query that shows the output fields.</summary>
    ''' <param name="args">Never null in runtime</param>
    ''' <returns>The query</returns>
    ''' <remarks>When overridden in a derived class, it must return a not null <see cref="QueryDefinition"/>  It must have as many columns as <see cref="RuntimeCalculatorBase.OutputFields"/> and they show the result of the calculation.</remarks>
    Protected Overrides Function CreateQuery(args As RuntimeCalculatorInvocationArgs) As QueryDefinition
      If args Is Nothing Then Throw New ArgumentNullException("args")
      Dim query = New QueryDefinition(Me.myParentReference.Parent, False)
      Dim root = query.Root
      ' The invoking row must carry a column named like the reference field. All rows with that
      ' same parent value are summed.
      root.FieldInfos.Add(Me.myParentReference).Conditions.Add(New EqualsCondition(args.InvokingRow(Me.myParentReference.Name)))

      For Each outputField In Me.OutputFields
        Dim outputFieldInfo = root.FieldInfos.Add(outputField)
        outputFieldInfo.DisplayValue = True
        outputFieldInfo.GroupCalculation = FieldInfo.GroupCalculationType.Sum
        ' The alias equals the field name, so each query column maps to its output field by name.
        outputFieldInfo.AliasName = outputField.Name
      Next
      Return query
    End Function

    Private ReadOnly myParentReference As ReferenceField
  End Class
End Namespace
