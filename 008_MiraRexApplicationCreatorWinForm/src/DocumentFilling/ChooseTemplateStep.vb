' Shows the wizard page that follows data collection and lets the user pick the template document,
' while listing every collected placeholder and offering a diagnostics switch. InitializeStep
' reads the CollectDataStep from the parent wizard, so that step must already have run. CommitStep
' matches the template's file extension against the document fillers of the default application
' completer and keeps the first one that accepts it. FillDocumentStep, which GetNextStep returns,
' then reads Template, ProvideDiagnostics and DocumentFiller.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports MiraRex.Configuration
Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities.Logging
Imports System.Linq

Namespace DocumentFilling

   ''' <summary>Begins the document filling wizard.</summary>
   Public Class ChooseTemplateStep
      Inherits FieldValuePairWizardStep

      Private myTemplateField As FileNameField
      Private myPlaceholdersField As StringField
      Private myProvideDiagnosticsField As BooleanField

      Friend Sub New()
         MyBase.New("Intro")
      End Sub

      <SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="MiraRex.ApplicationCreator.Wizards.LogWorkWizardStepBase.set_FriendlyName(System.String)")>
      <SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="MiraRex.ApplicationCreator.Wizards.LogWorkWizardStepBase.set_Description(System.String)")>
      <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
      Public Overrides Sub InitializeStep()
         MyBase.InitializeStep()

         FriendlyName = "Willkommen"

         Dim collectDataStep As CollectDataStep = Parent.GetFirstStep(Of CollectDataStep)()
         ' With no collected placeholders, the page only shows an error text and adds no fields,
         ' and CanGoForward is not set to True here, so aborting is left to the user.
         If collectDataStep.Placeholders.Count = 0 Then
            Description = "Der gewünschte Datensatz existiert nicht oder ist nicht lesbar."
         Else
            Dim providerNames As String
            ' Without a default application completer the provider list in the description is left
            ' empty instead of failing.
            If ApplicationCompleter.DefaultApplicationCompleter Is Nothing Then
               providerNames = String.Empty
            Else
               ' The names of all registered fillers are joined into one line, for example "A, B"
               ' for two fillers, so the user sees which document types can be filled.
               providerNames = String.Join(", ", ApplicationCompleter.DefaultApplicationCompleter.DocumentFillers.Select(Function(p) p.ProviderName))
            End If

            Description = "Dieser Assistent kann ein vorhandenes, als " &
               "Vorlage dienendes Dokument, mit Platzhaltern des folgenden Datensatzes ausfüllen:" & Environment.NewLine & Environment.NewLine &
               collectDataStep.Table.FriendlyName & ": " & collectDataStep.Table.RowDescription(UnitTestTransaction, collectDataStep.PrimaryKey) & Environment.NewLine & Environment.NewLine &
               "Bitte wählen Sie das als Vorlage dienende Dokument (welches selbst nicht verändert " &
               "wird): " & Environment.NewLine & providerNames & Environment.NewLine & Environment.NewLine &
               "Im Dokument werden Platzhalter in der Form {Platzhaltername} durch die unten angezeigten Inhalte ersetzt."

            'field: Template
            myTemplateField = New FileNameField("Template", False, True)
            myTemplateField.FriendlyName = "Vorlagendokument"
            Data.Add(myTemplateField)

            'field: Placeholders
            myPlaceholdersField = New StringField("Placeholders", True, 1, 10000000)
            myPlaceholdersField.FriendlyName = "Platzhalter"
            myPlaceholdersField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
            myPlaceholdersField.Hints.Add(New StringFieldLayoutHint(10, True, False, False))
            ' Each placeholder's ToString goes on its own line, and the joined text is cut to the
            ' field's maximum length so very large collections still fit into the field.
            Data.Add(myPlaceholdersField, myPlaceholdersField.TrimToMaxLength(String.Join(Environment.NewLine, collectDataStep.Placeholders.Values.Select(Function(p) p.ToString))))

            myProvideDiagnosticsField = New BooleanField("ProvideDiagnostics")
            myProvideDiagnosticsField.FriendlyName = "Ausführliche Diagnoseinformationen ausgeben"
            Data.Add(myProvideDiagnosticsField)

            ' The chosen template is remembered per user, and the suffix of the table name gives
            ' every table its own remembered template.
            SetFieldPersistence(OptionScope.User, myTemplateField)
            FieldPersistenceKeySuffix(myTemplateField) = collectDataStep.Table.Name

            CanGoForward = True
         End If

         CanAbort = True
         ' Going back is disabled because the previous step is the automatic data collection, not
         ' a page with user input.
         CanGoBack = False
      End Sub

      Public ReadOnly Property Template As String
         Get
            Return Data(myTemplateField).StringValue
         End Get
      End Property

      Public ReadOnly Property ProvideDiagnostics As Boolean
         Get
            Return Data(myProvideDiagnosticsField).IsTrue
         End Get
      End Property

      Public ReadOnly Property DocumentFiller As IDocumentFiller
         Get
            Return myDocumentFiller
         End Get
      End Property
      Private myDocumentFiller As IDocumentFiller

      <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
      Public Overrides Function CommitStep() As Boolean
         If MyBase.CommitStep Then
            ' The extension becomes the type name without its dot, so "Letter.docx" gives "docx",
            ' and a file without an extension gives an empty string.
            Dim typeName As String = System.IO.Path.GetExtension(Template).Replace(".", String.Empty)
            ' Reset so that a filler chosen in an earlier commit with another template cannot
            ' survive a failed match.
            myDocumentFiller = Nothing
            If ApplicationCompleter.DefaultApplicationCompleter IsNot Nothing Then
               ' The first filler whose CanHandle accepts the type wins, so the order of
               ' DocumentFillers decides between fillers that handle the same type.
               For Each documentFiller As IDocumentFiller In ApplicationCompleter.DefaultApplicationCompleter.DocumentFillers
                  If documentFiller.CanHandle(typeName) Then
                     myDocumentFiller = documentFiller
                     Exit For
                  End If
               Next
            End If
            ' When no filler matches, an error is shown and False keeps the user on this page.
            If myDocumentFiller Is Nothing Then
               DisplayErrorMessage("Dateien dieses Typs können leider nicht ausgefüllt werden.")
            Else
               Return True
            End If
         End If
         ' Also reached when the base commit fails, for example on invalid field values.
         Return False
      End Function

      <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
      Public Overrides Function GetNextStep() As WizardStepBase
         Return New FillDocumentStep
      End Function

   End Class

End Namespace
