' Abstract base for layout cells whose content is a field. It rejects system and hidden fields up
' front. It also decides whether a control is created for its field, taking into account the
' detail reference field, arbitrary restrictions and the current user's permissions.
Imports Microsoft.VisualBasic.CallType
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.Utilities.Collections

Namespace Hints
    Public MustInherit Class FieldCellBase
        Inherits LayoutTableCellBase(Of Field)

        Protected Sub New(ByVal parent As LayoutTable, ByVal coordinate As LayoutCellCoordinate, ByVal field As Field)
            ' The base constructor runs first and throws ArgumentNullException for a null field,
            ' so the checks below can safely read the field's properties.
            MyBase.new(parent, coordinate, field)
            If field.IsSystemField Then Throw New ArgumentException("field must not be a SystemField.", "field")
            If field.UserInterface = Field.UserInterfaceOption.Hidden Then Throw New ArgumentException("field must not have UserInterface = Hidden.", "field")
        End Sub

        ''' <summary>
        ''' Determines whether a control for the current <see cref="LayoutTableCellBase(Of TContent)" />
        ''' will be created.
        ''' </summary>
        Protected Function IsControlToCreate(ByVal detailReferenceField As ReferenceField) As Boolean
            ' Returns False when the field is a system field, is the detail reference field
            ' itself, or is hidden.
            If Not (Not Me.Content.IsSystemField AndAlso Not Me.Content Is detailReferenceField) OrElse Me.Content.UserInterface = [Field].UserInterfaceOption.Hidden Then Return False
            Dim actReferenceField As ReferenceField = TryCast(Me.Content, ReferenceField)
            If actReferenceField Is Nothing Then Return True
            ' With this flag set, any arbitrary restriction on the master table hides the
            ' reference field.
            If actReferenceField.SuppressDisplayForArbitraryRestrictions Then
                For Each restriction As ArbitraryRestriction In DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions
                    If restriction.Table Is actReferenceField.MasterTable Then Return False
                Next
            End If
            ' Otherwise the control is created only if the current user is granted
            ' SelectFromAllTables through the master table's edit view.
            Return actReferenceField.MasterTable.EditView.GetCurrentUserPermissions().IsGranted(Operations.SelectFromAllTables)
        End Function
    End Class

End Namespace
