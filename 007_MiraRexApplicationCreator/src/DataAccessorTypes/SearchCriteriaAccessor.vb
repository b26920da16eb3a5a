Namespace DataAccessorTypes
  ''' <summary>
  ''' An accessor class which accesses data by the way of SearchCriteria.
  ''' </summary>
  Public Class SearchCriteriaAccessor
    Inherits DataAccessor

#Region "Constructors"
    Public Sub New(ByVal criteria As SearchCriteriaCollection)
      MyBase.New(DefaultObjects.DBFactory, criteria)
    End Sub

    ''' <summary>
    ''' A call with criteria alone binds to the first constructor; this one is chosen once at least
    ''' one field is passed.
    ''' </summary>
    Public Sub New(ByVal criteria As SearchCriteriaCollection, ByVal ParamArray fieldsToReturn() As ViewField)
      MyBase.New(DefaultObjects.DBFactory, criteria, fieldsToReturn)
    End Sub
#End Region

  End Class
End Namespace
