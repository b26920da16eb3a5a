Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.Wizards
Imports System.Data

Namespace DocumentFilling

   ''' <summary>Wizard that collects data from one database row, and templated
   ''' database rows that are connected to the given database row, and inserts
   ''' this data into a document that serves as template.</summary>
   Public Class FillDocumentUsingThisRowWizard
      Inherits WizardBase
      Implements IUnitTestTransacted

      ''' <summary>Inits this object.</summary>
      ''' <param name="table">The table that contains the given row.</param>
      ''' <param name="primaryKey">The primary key of the given row, whose data
      ''' shall be collected.
      ''' </param>
      Public Sub New(ByVal table As Table, ByVal primaryKey As Guid)
         ' Collection is always the first step. Later steps find it with GetFirstStep, and every
         ' step reads the transaction by casting Parent, which is this wizard, to
         ' IUnitTestTransacted.
         MyBase.New(New CollectDataStep(table, primaryKey))
      End Sub

      Public Overrides ReadOnly Property Title As String
         Get
            Return "Dokument ausfüllen"
         End Get
      End Property

      ''' <summary>Gets or sets the unit test transaction.</summary>
      ''' <exclude/>
      Public Property UnitTestTransaction As IDbTransaction Implements IUnitTestTransacted.UnitTestTransaction

      ''' <exclude/>
      Protected Overrides Sub DoWork()
      End Sub

   End Class

End Namespace
