' Keeps the field's usage mode, which starts as date-only until a constructor or the Usage setter
' changes it.
Namespace FieldTypes
Partial Public Class DateTimeField

    Private myUsage As DateTimeUsage = DateTimeUsage.DateOnly

End Class
End Namespace
