' Drives a wizard page on which the user checks rows from a CheckableTabularDataBaseCollection,
' which the step holds as its Data. The column fields passed in are kept in ColumnFields. A commit
' succeeds only when the number of checked rows, counted through GetCheckedData, lies between
' MinimalCount and MaximalCount. Selection changes and newly added rows are reported through two
' events whose argument classes are nested here, and RaiseDataSelectionChanged lets outside code
' fire the first one.
Imports System
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports System.ComponentModel

Namespace Wizards
    ''' <summary>
    ''' Generic step which requires the user to choose one or more entries from
    ''' a data set. Moreover, attributes for the chosen entries can be specified
    ''' by more fields, as usual.
    ''' </summary>
    Public Class CheckableTabularDataCollectionWizardStep
        Inherits DataWizardStepWithAdditionalFieldsBase(Of CheckableTabularDataBaseCollection)

        Public Event DataSelectionChanged _
        As EventHandler(Of DataSelectionChangedEventArgs)

        Protected Sub OnDataSelectionChanged(ByVal e As DataSelectionChangedEventArgs)
            ' A null argument is rejected before any listener runs, and the listeners are called
            ' synchronously on the caller's thread.
            If e Is Nothing Then Throw New ArgumentException("e")
            RaiseEvent DataSelectionChanged(Me, e)
        End Sub

        Public Event UnderlyingDataEntryAdded _
        As EventHandler(Of UnderlyingDataEntryAddedEventArgs)

        Protected Sub OnUnderlyingDataEntryAdded(ByVal e As UnderlyingDataEntryAddedEventArgs)
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent UnderlyingDataEntryAdded(Me, e)
        End Sub

        ''' <summary>
        ''' A null entry in columnFields throws ArgumentException. Data starts as an empty
        ''' collection, so rows have to be added to it after construction.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal ParamArray columnFields() As Field)
            MyBase.New(name)
            For Each columnField As Field In columnFields
                If columnField Is Nothing Then Throw New ArgumentException("fields must contain unique non-null fields.")
                Me.ColumnFields.Add(columnField)
            Next columnField
            MyBase.Data = New CheckableTabularDataBaseCollection()
        End Sub

        Private _ColumnFields As New UniqueReferenceItemsCollection(Of Field)

        Public ReadOnly Property ColumnFields() As UniqueReferenceItemsCollection(Of Field)
            Get
                Return _ColumnFields
            End Get
        End Property

        ''' <summary>
        ''' With the defaults of 0 and Integer.MaxValue, any number of checked rows is accepted,
        ''' including none.
        ''' </summary>
        Private myMinimalCount As Integer = 0

        Public Property MinimalCount() As Integer
            Get
                Return myMinimalCount
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New PropertyOutOfRangeException("MinimalCount must not be negative.", "MinimalCount")
                myMinimalCount = value
            End Set
        End Property

        Private myMaximalCount As Integer = Integer.MaxValue

        ''' <summary>
        ''' Both setters reject only negative values and never compare the two bounds with each
        ''' other.
        ''' </summary>
        Public Property MaximalCount() As Integer
            Get
                Return myMaximalCount
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New PropertyOutOfRangeException("MaximalCount must not be negative.", "MaximalCount")
                myMaximalCount = value
            End Set
        End Property

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Dim selCount As Integer = GetCheckedData.Count
                ' Equal bounds require an exact count. For example, with both bounds set to 2 and
                ' three rows checked, the message asks for exactly 2 entries instead of reporting
                ' too many. The singular wording is used whenever the bound being reported is 1.
                If MinimalCount = MaximalCount AndAlso (selCount < MinimalCount OrElse selCount > MaximalCount) Then
                    ' Exact equality is required.
                    If MinimalCount = 1 Then
                        DisplayErrorMessage("Sie müssen bitte genau einen Eintrag wählen.")
                    Else
                        DisplayErrorMessage("Sie müssen bitte genau {0:N0} Einträge wählen.", MinimalCount)
                    End If
                ElseIf selCount < MinimalCount Then
                    ' Too few elements; display appropriate message.
                    If MinimalCount = 1 Then
                        DisplayErrorMessage("Sie müssen bitte mindestens einen Eintrag wählen.")
                    Else
                        DisplayErrorMessage("Sie müssen bitte mindestens {0:N0} Einträge wählen.", MinimalCount)
                    End If
                ElseIf selCount > MaximalCount Then
                    ' Too many elements; display appropriate message.
                    If MaximalCount = 1 Then
                        DisplayErrorMessage("Sie können höchstens einen Eintrag wählen.")
                    Else
                        DisplayErrorMessage("Sie können höchstens {0:N0} Einträge wählen.", MaximalCount)
                    End If
                Else
                    ' OK.
                    Return True
                End If
            End If
            ' This is reached when the base commit fails or when any of the count messages above
            ' has been shown.
            Return False
        End Function 'CommitStep

        ''' <summary>
        ''' Each call builds a new collection in the order of Data, so adding to or removing from
        ''' the result leaves Data unchanged.
        ''' </summary>
        Public Function GetCheckedData() As CheckableTabularDataBaseCollection
            Dim retVal As New CheckableTabularDataBaseCollection()
            For Each d As CheckableTabularDataBase In Me.Data
                If d.Checked Then retVal.Add(d)
            Next d
            Return retVal
        End Function 'GetCheckedData

        Public Property AllowSortingOnEveryColumn() As Boolean

        Public Property AllAdditionalFieldsEditable() As Boolean

        ''' <summary>
        ''' Passing Nothing throws ArgumentNullException from the event-args constructor.
        ''' </summary>
        Public Sub RaiseDataSelectionChanged(ByVal selectedItems() As CheckableTabularDataBase)
            OnDataSelectionChanged(New DataSelectionChangedEventArgs(selectedItems))
        End Sub

        Public Class DataSelectionChangedEventArgs
            Inherits EventArgs

            Public Sub New(ByVal selectedItems() As CheckableTabularDataBase)
                If selectedItems Is Nothing Then Throw New ArgumentNullException("selectedItems")
                Me.SelectedItems = selectedItems
            End Sub

            Public ReadOnly Property SelectedItems() As CheckableTabularDataBase()

        End Class 'DataSelectionChangedEventArgs

        Public Class UnderlyingDataEntryAddedEventArgs
            Inherits EventArgs

            ''' <summary>
            ''' No null check is made, so NewEntry can be Nothing.
            ''' </summary>
            Public Sub New(ByVal newEntry As CheckableTabularDataBase)
                Me.NewEntry = newEntry
            End Sub

            Public ReadOnly Property NewEntry() As CheckableTabularDataBase

        End Class 'UnderlyingDataEntryAddedEventArgs

    End Class

End Namespace
