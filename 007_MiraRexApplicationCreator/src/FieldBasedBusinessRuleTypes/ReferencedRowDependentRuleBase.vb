' Base for rules that watch a reference field. It provides a lookup, through a read-only row
' cache, of the master-table row that the field's Guid value points to.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

  Public MustInherit Class ReferencedRowDependentRuleBase
    Inherits FieldBasedBusinessRuleBase


#Region " Konstruktor und New-Routine "

    Protected Sub New(ByVal watchedReferenceField As ReferenceField, ByVal checkNullability As Boolean, ByVal neededFields() As Field)
      MyBase.New(watchedReferenceField, neededFields)
      ' With checkNullability set, a nullable reference field is rejected, and this check runs
      ' after the base constructor.
      If checkNullability AndAlso watchedReferenceField.IsNullable Then Throw New ArgumentException("watchedReferenceField must not be nullable.", "watchedReferenceField")
    End Sub

#End Region

    Protected Function GetReferencedRow(ByVal rowCache As ReadOnlyRowCache, ByVal newValue As Object) As System.Data.DataRow
      ' A DBNull reference returns Nothing without consulting the cache; any other value must be a
      ' Guid for the DirectCast to succeed.
      If Convert.IsDBNull(newValue) Then Return Nothing
      Return rowCache.GetRow(DirectCast(WatchedField, ReferenceField).MasterTable, DirectCast(newValue, Guid))
    End Function

  End Class

End Namespace
