Imports System.ComponentModel

Imports MiraRex.Utilities

Namespace Wizards

  ''' <summary>
  '''   A collection of <br /> of strings that is organized as list of values and boolean values (checkboxes).
  '''   To distinguesh them from normal input strings, they have a different font color.
  ''' </summary>
  Public Class CheckableStringCollectionWizardStep
    Inherits DataWizardStepWithAdditionalFieldsBase(Of TextBooleanPairCollection)
    Implements ITextDocumenter


#Region "Constructor"

#Region "CheckableStringCollectionWizardStep"

    ''' <summary>
    '''   Creates a new instance of the <see cref="CheckableStringCollectionWizardStep" /> class.
    ''' </summary>
    ''' <param name="name">
    '''   The name of the wizard step.
    ''' </param>
    Public Sub New(name As String)
      ' The step owns this collection; Dispose clears it.
      MyBase.New(name, New TextBooleanPairCollection(True))
    End Sub

#End Region

#End Region

#Region "Properties"

#Region "MinimalCount"

    ''' <summary>
    ''' A default of 0 means no minimum. The setter does not compare against MaximalCount.
    ''' </summary>
    Private myMinimalCount As Integer = 0

    ''' <summary>
    '''   The minimum number of <br /> in a <see cref="TextBooleanPairCollection" /> that are checked.
    ''' </summary>
    ''' <value>
    '''   The minimum number of <c>True</c> <br /> in a
    '''   <see cref="TextBooleanPairCollection" /> (default value is <c>0</c>).
    ''' </value>
    ''' <returns>
    '''   The minimum number of <c>True</c> <br /> in a
    '''   <see cref="TextBooleanPairCollection" /> (default value is <c>0</c>).
    ''' </returns>
    Public Property MinimalCount As Integer
      Get
        Return myMinimalCount
      End Get
      Set(ByVal value As Integer)
        If (value < 0) Then
          Throw New PropertyOutOfRangeException("MinimalCount must not be negative.", "MinimalCount")
        End If
        myMinimalCount = value
      End Set
    End Property

#End Region

#Region "MaximalCount"

    ''' <summary>
    ''' Int32.MaxValue means no upper limit. If MinimalCount is set above this, CommitStep rejects
    ''' every count, because each count is either below the minimum or above the maximum.
    ''' </summary>
    Private myMaximalCount As Integer = Int32.MaxValue

    ''' <summary>
    '''   The maximum number of <br /> in a <see cref="TextBooleanPairCollection" /> that are checked.
    ''' </summary>
    ''' <value>
    '''   The maximum number of <c>True</c> <br /> in a
    '''   <see cref="TextBooleanPairCollection" /> (default value is <see cref="Int32.MaxValue" />).
    ''' </value>
    ''' <returns>
    '''   The maximum number of <c>True</c> <br /> in a
    '''   <see cref="TextBooleanPairCollection" /> (default value is <see cref="Int32.MaxValue" />).
    ''' </returns>
    Public Property MaximalCount As Integer
      Get
        Return myMaximalCount
      End Get
      Set(ByVal value As Integer)
        If (value < 0) Then
          Throw New PropertyOutOfRangeException("MaximalCount must not be negative.", "MaximalCount")
        End If
        myMaximalCount = value
      End Set
    End Property

#End Region

#End Region

#Region "Methods"

#Region "CommitStep"

    ''' <summary>
    '''   Prepares the manager after the step has been left and before any other step is entered.
    ''' </summary>
    ''' <returns>
    '''   <c>True</c>, if the wizard may continue, otherwise <c>False</c>.
    ''' </returns>
    Public Overrides Function CommitStep() As Boolean
      ' If the base step fails, the checked count is never examined and False is returned.
      If (MyBase.CommitStep()) Then
        Dim checkedCount As Integer = GetCheckedEntries.Count
        ' When both bounds are equal, the wording is "genau" (exactly) rather than a min or max
        ' message. For example, with min = max = 2, both 1 and 3 checked entries give "genau 2
        ' Einträge".
        If (MinimalCount = MaximalCount) AndAlso ((checkedCount < MinimalCount) OrElse (checkedCount > MaximalCount)) Then
          ' A count of 1 gets its own singular sentence instead of the numbered plural.
          If (MinimalCount = 1) Then
            DisplayErrorMessage("Sie müssen bitte genau einen Eintrag wählen.")
          Else
            ' {0:N0} prints the count without decimal places.
            DisplayErrorMessage("Sie müssen bitte genau {0:N0} Einträge wählen.", MinimalCount)
          End If
        ElseIf (checkedCount < MinimalCount) Then
          If (MinimalCount = 1) Then
            DisplayErrorMessage("Sie müssen bitte mindestens einen Eintrag wählen.")
          Else
            DisplayErrorMessage("Sie müssen bitte mindestens {0:N0} Einträge wählen.", MinimalCount)
          End If
        ElseIf (checkedCount > MaximalCount) Then
          If (MaximalCount = 1) Then
            DisplayErrorMessage("Sie können höchstens einen Eintrag wählen.")
          Else
            DisplayErrorMessage("Sie können höchstens {0:N0} Einträge wählen.", MaximalCount)
          End If
        Else
          ' This is the only path that lets the wizard continue.
          Return True
        End If

      End If
      Return False
    End Function

#End Region

#Region "GetCheckedEntries"

    ''' <summary>
    '''   Returns all entries that are checked.
    ''' </summary>
    ''' <returns>
    '''   All entires that are checked.
    ''' </returns>
    Public Function GetCheckedEntries() As IList(Of TextBooleanPair)
      ' Each call builds a new list in the order of Data. Changing the list does not add or remove
      ' entries in Data.
      Dim tmp As New List(Of TextBooleanPair)
      For Each pair As TextBooleanPair In Data
        If (pair.Checked) Then
          tmp.Add(pair)
        End If
      Next
      Return tmp
    End Function

#End Region

#Region "Document"

    ''' <summary>
    '''   Documents the item.
    ''' </summary>
    ''' <param name="transaction">
    '''   The <see cref="IDbTransaction" /> to use when data of the database must be accessed.
    ''' </param>
    ''' <param name="writer">
    '''   The <see cref="IO.TextWriter" /> to use as output.
    ''' </param>
    Public Sub Document(transaction As IDbTransaction, writer As IO.TextWriter) Implements ITextDocumenter.Document
      ' The flag stays True while nothing has been written. If no entry is checked, the method
      ' writes no output at all.
      Dim first As Boolean = True
      For Each pair As TextBooleanPair In Data
        If (pair.Checked) Then
          If (first) Then
            writer.WriteLine()
            ' The header is written once, before the first checked entry, after a blank line.
            ' Example: checked "Rot" and "Blau" under FriendlyName "Farben" give an empty line,
            ' then "FARBEN", then "Rot, Blau".
            writer.WriteLine(FriendlyName.ToUpper(Globalization.CultureInfo.InvariantCulture))
            first = False
          Else
            writer.Write(", ")
          End If
          writer.Write(pair.Text)
        End If
      Next
      ' This ends the comma-separated line, but only when a header and entries were written.
      If Not (first) Then
        writer.WriteLine()
      End If
    End Sub

#End Region

#Region "DataSelectionChangedEvent"

    Public Event DataSelectionChanged As EventHandler(Of DataSelectionChangedEventArgs)

    ''' <summary>
    '''   Raises the <see cref="DataSelectionChanged" /> event.
    ''' </summary>
    ''' <param name="e">
    '''   An <see cref="DataSelectionChangedEventArgs" /> that contains the event data.
    ''' </param>
    Protected Sub OnDataSelectionChanged(e As DataSelectionChangedEventArgs)
      ' Null event data is rejected before any handler runs.
      If (e Is Nothing) Then
        Throw New ArgumentException("e")
      End If
      RaiseEvent DataSelectionChanged(Me, e)
    End Sub

    Public Class DataSelectionChangedEventArgs
      Inherits EventArgs

      Public Sub New(selectedItems As TextBooleanPair())
        If (selectedItems Is Nothing) Then
          Throw New ArgumentNullException("selectedItems")
        End If
        ' The array is stored as passed, with no copy.
        Me.SelectedItems = selectedItems
      End Sub

      Public ReadOnly Property SelectedItems As TextBooleanPair()

    End Class

#End Region

#End Region

#Region "Properties"

#Region "AllAdditionalFieldsEditable"

    Public Property AllAdditionalFieldsEditable As Boolean

#End Region

#End Region

#Region "Methods"

#Region "RaiseDataSelectionChanged"

    ''' <summary>
    ''' A null array fails in the event args constructor, before OnDataSelectionChanged runs.
    ''' </summary>
    Public Sub RaiseDataSelectionChanged(selectedItems As TextBooleanPair())
      OnDataSelectionChanged(New DataSelectionChangedEventArgs(selectedItems))
    End Sub

#End Region

#Region "Dispose"

    Private disposedValue As Boolean

    ''' <summary>
    '''   Releases the resources used by the current object.
    ''' </summary>
    ''' <param name="disposing">
    '''   <see langword="true" /> if disposing. Otherwise <see langword="false" />.
    ''' </param>
    ''' <remarks>
    '''   This method ensures that all managed resources used by the current object are released.
    '''   Unmanaged resources are release and managed resources are set to <see langword="null" /> by the
    '''   overload of this method.
    ''' </remarks>
    Protected Overrides Sub Dispose(disposing As Boolean)
      ' disposedValue is set on every call. Data is therefore cleared at most once, and only if
      ' that first call has disposing True.
      If Not disposedValue Then
        If (disposing) Then
          Data.Clear()
        End If
      End If
      disposedValue = True
    End Sub

#End Region

#End Region


  End Class

End Namespace
