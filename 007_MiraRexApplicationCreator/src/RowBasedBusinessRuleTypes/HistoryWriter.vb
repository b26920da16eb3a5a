Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Writes the non-system fields to a history table in a second database whenever a
  ''' row is modified (persisted).
  ''' </summary>
  ''' <remarks>
  ''' <para>The history table must have identical column names to the source table.</para>
  ''' <para>The primary key field must have <see cref="Field.AutoIncrement">auto-increment</see> 
  ''' switched on.</para>
  ''' <para>Since version 1.0.3853.38163:</para>
  ''' <para>
  ''' Writes a specific <see cref="FieldTypes.DateTimeField">DateTimeField</see> in the history
  ''' table to the time the history entry is being created.
  ''' </para>
  ''' </remarks>
  Public Class HistoryWriter
    Inherits RowBasedBusinessRuleBase

    Private myHistoryTable As Table
    Private myChangeTimeField As FieldTypes.DateTimeField

    Public Sub New(ByVal historyTable As Table)
      MyBase.New()
      If historyTable Is Nothing Then Throw New ArgumentNullException("historyTable")
      Me.myHistoryTable = historyTable
    End Sub

    Public Sub New(ByVal changeTimeField As FieldTypes.DateTimeField)
      MyBase.New()
      If changeTimeField Is Nothing Then Throw New ArgumentNullException("changeTimeField")
      ' The history table is taken from the change time field's parent, so that field is always
      ' one of the history table's own fields.
      Me.myHistoryTable = changeTimeField.Parent
      Me.myChangeTimeField = changeTimeField
    End Sub

    Public ReadOnly Property HistoryTable() As Table
      Get
        Return Me.myHistoryTable
      End Get
    End Property

    Public ReadOnly Property ChangeTimeField() As FieldTypes.DateTimeField
      Get
        Return Me.myChangeTimeField
      End Get
    End Property

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      Dim histAccessor As DataAccessor
      Dim histRow As DataRow
      Dim nowValue As System.DateTime

      ' Read once, so all history rows written in one save share the same time.
      nowValue = Now()
      histAccessor = New DataAccessor(Me.myHistoryTable)
      For Each row As DataRow In args.ChangedRows
        If row.RowState = DataRowState.Added Or row.RowState = DataRowState.Modified Then
          histRow = histAccessor.AddNewRow()
          For Each fld As Field In Me.myHistoryTable.Fields
            ' System fields are not copied and are left for the history table to fill.
            If fld.IsSystemField = False Then
              If fld Is Me.myChangeTimeField Then
                'this field has the desired value
                histRow(fld.Name) = nowValue
              Else
                ' Every non-system history field except the change time field must exist by name
                ' in the saved row. ADO.NET throws ArgumentException for a missing column.
                histRow(fld.Name) = row(fld.Name)
              End If
            End If
          Next
        End If
      Next

      If histAccessor.Data.HasChanges Then
        ' Written in the main save's transaction, so the history rows are committed or rolled back
        ' together with it.
        histAccessor.SaveData(args.Transaction)
        args.Accessor.TablesModifiedByBusinessRules.Include(Me.myHistoryTable)
      End If
    End Sub
  End Class
End Namespace
