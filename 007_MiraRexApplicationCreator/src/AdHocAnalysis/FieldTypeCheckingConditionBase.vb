Namespace AdHocAnalysis

   Partial Public MustInherit Class FieldTypeCheckingConditionBase(Of TField)

      ''' <summary>
      ''' Ensures that the condition's field is a TField. An aggregate condition on a Count group
      ''' calculation compares a number of rows, so any field type is allowed there.
      ''' </summary>
      Protected Sub Check()
         If Parent Is Nothing OrElse Parent.Field Is Nothing Then Return
         If IsAggregateCondition AndAlso Parent.GroupCalculation = FieldInfo.GroupCalculationType.Count Then Return
         If Not TypeOf Parent.Field Is TField Then
            Throw New InvalidOperationException(String.Format("{0} can only be used with fields of type {1}, not with {2}.", _
               Me.GetType().Name, GetType(TField).Name, Parent.Field.GetType().Name))
         End If
      End Sub

   End Class

End Namespace
