' Windows Forms variant of the change request wizard that supplies layout hints for enumeration
' and multi-line string fields. It also replaces the finish step with one that adds a print
' option. After the base class saves the request row, HandleSavedRowAfterDoWork checks that
' option. If it is set, it opens a print preview built from the saved row and from the request
' held by the finish step.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.WinForms.Hints

Namespace DataChangeRequests
Public Class DataChangeRequestWizard
   Inherits ApplicationCreator.Wizards.DataChangeRequestWizard

   Public Sub New(ByVal table As Table, ByVal primaryKey As Guid)
      MyBase.New(table, primaryKey)
   End Sub

   Public Overrides Sub ConfigureEnumerationFieldForRadioButtons(ByVal field As ApplicationCreator.FieldTypes.EnumerationField)
      field.Hints.Add(New EnumerationFieldLayoutHint(EnumerationFieldLayoutHint.LayoutStyle.RadioButtonsVertical))
   End Sub

   Public Overrides Sub ConfigureStringFieldForDisplayLinesAndWordWrap(ByVal field As ApplicationCreator.FieldTypes.StringField, ByVal lines As Integer, ByVal acceptsTab As Boolean)
      ' The lines and acceptsTab values are passed through, while the other two hint arguments are
      ' always True, whatever the caller passes.
      field.Hints.Add(New StringFieldLayoutHint(lines, True, acceptsTab, True))
   End Sub

   Public Overrides Function CreateFinishStep() As ApplicationCreator.Wizards.DataChangeRequestWizardSteps.FinishStep
      ' The base wizard builds its finish step through this factory, which is why GetFirstStep(Of
      ' PrintingFinishStep) later finds the print option.
      Return New PrintingFinishStep
   End Function

   ''' <summary>
   ''' The preview is not disposed here because it stays open as an MDI child after this method
   ''' returns.
   ''' </summary>
   <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
   Private Sub DisplayPrintPreview(ByVal row As System.Data.DataRow)
      Dim preview = New DataChangeRequestPrintPreview
      ' Printed as an accepted pure request with no reject reason or error; the requester comes
      ' from the saved row's creation columns and the handler from its last update columns.
      preview.PrintData = New DataChangeRequestPrintData(True, _
                                                         CStr(row("CreationUser")), _
                                                         CDate(row("CreationTime")), _
                                                         MyBase.GetFirstStep(Of ApplicationCreator.Wizards.DataChangeRequestWizardSteps.FinishStep)().Request, _
                                                         row("RemarksOrReason").ToString, _
                                                         Nothing, _
                                                         Nothing, _
                                                         CStr(row("LastUpdateUser")), _
                                                         CDate(row("LastUpdateTime")))
      preview.MdiParent = ApplicationCompleter.DefaultApplicationCompleter.MainForm
      preview.Show()
   End Sub

   Protected Overrides Sub HandleSavedRowAfterDoWork(ByVal row As System.Data.DataRow)
      ' Print reads False when the box was never set.
      If MyBase.GetFirstStep(Of PrintingFinishStep)().Print Then
         DisplayPrintPreview(row)
      End If
   End Sub

   Private Class PrintingFinishStep
      Inherits ApplicationCreator.Wizards.DataChangeRequestWizardSteps.FinishStep

      ''' <summary>
      ''' Created in InitializeStep, which must run before Print is read.
      ''' </summary>
      Private myPrintField As BooleanField

      Public Overrides Sub InitializeStep()
         MyBase.InitializeStep()

         myPrintField = New BooleanField("Print")
         myPrintField.FriendlyName = "Ich möchte zusätzlich einen Ausdruck des Vorschlags."
         ' Adding the field to Data makes the checkbox part of the step's input.
         Me.Data.Add(myPrintField)
      End Sub

      Public ReadOnly Property Print() As Boolean
         Get
            Return MyBase.FieldValueTyped(Of Boolean)(myPrintField, False)
         End Get
      End Property
   End Class
End Class
End Namespace
