' Builds a wizard that duplicates one database row and reports the new row's primary key. The
' wizard starts at a KeyFieldsStep for a given RowDuplicator. That same duplicator is later handed
' to the TableTreeStep and the DuplicationStep, which do the actual work, so the wizard's own
' DoWork is empty. ShowRowDuplicatorWizard runs the wizard through the default completer. It
' returns the key from the first DuplicationStep if the wizard completed, and Guid.Empty
' otherwise.
Imports MiraRex.ApplicationCreator.Wizards

''' <summary>
''' Baut einen Wizard zum Duplizieren von Datensätzen auf
''' </summary>
Public Class RowDuplicatorWizard
  Inherits WizardBase
  Implements IUnitTestTransacted

  Public Sub New(ByVal duplicator As RowDuplicator)
    MyBase.New(New RowDuplicatorWizardSteps.KeyFieldsStep(duplicator))
  End Sub

  Public Overrides ReadOnly Property Title() As String
    Get
      Return "Datensatz duplizieren"
    End Get
  End Property

  Protected Overrides Sub DoWork()
  End Sub

  ''' <summary>
  ''' Ermittelt den ersten Duplizierungsschritt des Wizards und liefert,
  ''' falls vorhanden, dessen Ziel-Primärschlüssel.
  ''' </summary>
  Public ReadOnly Property TargetPrimaryKey As System.Guid
    Get
      ' Steps exist only once the wizard has reached them, so a wizard left before duplication has
      ' no DuplicationStep and yields Guid.Empty.
      Dim step1 As RowDuplicatorWizardSteps.DuplicationStep =
        Steps.FindFirst(Of RowDuplicatorWizardSteps.DuplicationStep)()

      If step1 Is Nothing Then
        Return System.Guid.Empty
      Else
        Return step1.TargetPrimaryKey
      End If
    End Get
  End Property

  Public Shared Function ShowRowDuplicatorWizard(
      ByVal duplicator As RowDuplicator) As Guid
    If duplicator Is Nothing Then
      Throw New ArgumentNullException("duplicator")
    End If

    Dim wizard As New RowDuplicatorWizard(duplicator)

    ' A cancelled wizard and a completed one without a DuplicationStep both return Guid.Empty.
    If ApplicationCompleter.DefaultApplicationCompleter.InvokeWizard(wizard) Then
      Return wizard.TargetPrimaryKey
    Else
      Return Guid.Empty
    End If
  End Function

  Public Shared Function ShowRowDuplicatorWizard(
      ByVal table As Table,
      ByVal primaryKey As Guid) As Guid
    If table Is Nothing Then
      Throw New ArgumentNullException("table")
    End If

    ' Guid.Empty is refused as input because these functions use it as their "no result" value.
    If primaryKey = Guid.Empty Then
      Throw New ArgumentNullException("primaryKey")
    End If

    Return ShowRowDuplicatorWizard(
      New RowDuplicator(table, primaryKey))
  End Function

  ''' <summary>
  ''' Siehe <see cref="IUnitTestTransacted"/>.
  ''' </summary>
  Public Property UnitTestTransaction() As System.Data.IDbTransaction _
      Implements IUnitTestTransacted.UnitTestTransaction

End Class
