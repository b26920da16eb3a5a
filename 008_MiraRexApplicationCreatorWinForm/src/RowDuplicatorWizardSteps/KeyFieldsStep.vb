' Runs the first step of row duplication. It lists the source row's editable unique-index fields,
' prefilled with their current values, and requires the user to change at least one.
' InitializeStep reads the source row within the parent's unit-test transaction and fills Data and
' myOldKeyFieldValues in the same order. Unique-index reference fields covered by a granted
' restriction are not shown; their values go into myFieldResolver instead. CommitStep compares the
' two lists by position, GetFieldResolver merges the entered values into that resolver, and
' GetNextStep continues with TableTreeStep.
Option Strict On
Option Explicit On

Namespace RowDuplicatorWizardSteps
''' <summary>
''' Represents the first step of the duplicate wizard: read in the values of the key fields
''' except for the IDENTITY field (unique index with only one field mark as CRITERIA).
''' </summary>
Public Class KeyFieldsStep
    Inherits Wizards.FieldValuePairWizardStep

    Dim myDuplicator As RowDuplicator

    Friend Sub New(ByVal duplicator As RowDuplicator)
        MyBase.New("KeyFields")
        myDuplicator = duplicator
    End Sub

    Dim myOldKeyFieldValues As List(Of Object)

    Public Overrides Sub InitializeStep()
        MyBase.InitializeStep()

        ' DirectCast throws if the parent wizard does not implement IUnitTestTransacted.
        Dim trans As System.Data.IDbTransaction = DirectCast(Parent, IUnitTestTransacted).UnitTestTransaction
        FriendlyName = myDuplicator.Table.FriendlyName & " duplizieren"
        Description = _
         String.Format( _
          "Mit diesem Befehl können Sie vom {0}-Datensatz {1} ein Duplikat einschließlich aller untergeordneten Detaildatensätze erzeugen.", _
          myDuplicator.Table.FriendlyName, myDuplicator.Table.RowDescription(trans, myDuplicator.SourcePrimaryKey))
        Dim accessor As New DataAccessorTypes.TableAccessor(myDuplicator.Table) With {.DefaultTransaction = trans}

        Dim sourcerow As System.Data.DataRow = accessor.FindRow(myDuplicator.SourcePrimaryKey)
        ' 1. key fields

        myOldKeyFieldValues = New List(Of Object)
        ' Starts as True, so the step can be left unless a restriction's Demand fails below.
        CanGoForward = True 'if we retrieve no unique index fields from GetFieldsOfUniqueIndex
        Dim containsadminfields As Boolean
        Dim fields As FieldCollection = myDuplicator.Table.GetFieldsOfUniqueIndexes
        For Each fld As Field In fields
            ' Reset for each field. It becomes False only when a restriction on the field's master
            ' table grants access.
            containsadminfields = True
            If TypeOf fld Is FieldTypes.ReferenceField Then
                With CType(fld, FieldTypes.ReferenceField)
                    For Each x As ArbitraryRestriction In DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions
                        If x.Table Is .MasterTable Then
                            ' A failing Demand appends the warning and blocks going forward, but
                            ' the loop keeps searching. A later granting restriction can still
                            ' resolve the field, while CanGoForward stays False.
                            If x.Demand(True) Then
                                containsadminfields = False
                                myFieldResolver.Add(fld, x.Value)
                                Exit For
                            Else
                                Description &= " Es kann nicht dupliziert werden."
                                CanGoForward = False
                            End If
                        End If
                    Next
                End With
            End If
            ' Example: if the index holds a resolved reference field and an editable code field,
            ' only the code field is added to Data and the old-value list.
            If containsadminfields And fld.UserInterface = Field.UserInterfaceOption.Editable Then
                Dim key As Object = sourcerow.Item(fld.Name)
                myOldKeyFieldValues.Add(key)
                Data.Add(fld, key)
            End If
        Next
        If Data.Count > 0 Then Description &= " Geben Sie für den neuen Datensatz bitte Folgendes an:"
    End Sub

    Dim myFieldResolver As New HashtableFieldResolverDictionary

    Public Overrides Function CommitStep() As Boolean
        If MyBase.CommitStep() Then
            ' With no key fields shown, there is nothing to compare.
            If Data.Count = 0 Then Return True
            ' Index i relies on Data and myOldKeyFieldValues being filled in lockstep. For old
            ' values (A, 1) and entered values (A, 2), i = 1 differs and the method returns True.
            For i As Int32 = 0 To Data.Count - 1
                ' don't allow the user to use the same key as the source dataset to be duplicated
                If Not Field.AreValuesEqual(Data(i).Value, myOldKeyFieldValues(i)) Then Return True
            Next
            ' Reached only when every entered value equals the source row's value, so the commit
            ' fails.
            DisplayErrorMessage("Sie müssen für mindestens ein Feld einen anderen Wert eintragen.")
        End If
        Return False
    End Function

    Public Overrides Function GetNextStep() As Wizards.WizardStepBase
        Return New TableTreeStep(myDuplicator)
    End Function

    ''' <summary>
    ''' Values taken from restrictions in InitializeStep stay in the resolver together with the
    ''' values the user entered.
    ''' </summary>
    Public Function GetFieldResolver() As HashtableFieldResolverDictionary
        For Each x As FieldValuePair In Data
            myFieldResolver(x.Field) = x.Value
        Next
        Return myFieldResolver
    End Function

End Class
End Namespace
