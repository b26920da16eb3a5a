Option Strict On
Imports System.Data
Imports MiraRex.Configuration

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Describes an interception rule that saves the last used value of a given field
  ''' when the data access is saved.
  ''' </summary>
  Public Class SaveLastUsedFieldValue : Inherits RowBasedBusinessRuleBase

#Region " Constructors "
#Region " internal Constructor SaveLastUsedFieldValue(Field) "
    ''' <summary>
    ''' Creates a new <see cref="SaveLastUsedFieldValue"/> interceptor rule instance.
    ''' </summary>
    ''' <param name="field">
    ''' A <see cref="field"/> object. The value of this field is shown to the user as suggestion 
    ''' the next time the database data is entered through a <see cref="DataAccessor"/>.
    ''' </param>
    Public Sub New(ByVal field As Field, ByVal triggeringRowType As SaveLastUsedFieldValueTriggeringRowType)
      MyBase.New()
      ' The field is required. GetOptionKey derives the option key from it.
      If field Is Nothing Then Throw New ArgumentNullException("field")
      _Field = field
      myTriggeringRowType = triggeringRowType
    End Sub
#End Region
#End Region

#Region " Public Class Functions "
#Region " GetOptionKey(Field) As String "
    ''' <summary>
    ''' Returns the option key to be used to save the last useded value of a given <see cref="Field"/>
    ''' when necessary.
    ''' </summary>
    ''' <param name="field">
    ''' The <see cref="Field"/> for which the option key is to be returned.
    ''' </param>
    Public Shared Function GetOptionKey(ByVal field As Field) As String
      ' Example: field Customer in table Order gives "LastUsedFieldValue Order.Customer". A
      ' reference field adds each restriction of its master table, e.g. "LastUsedFieldValue
      ' Order.Customer Kind=3", so each restriction set keeps its own value.
      If field Is Nothing Then Throw New ArgumentNullException("field")
      Dim RestrictionExpressions As New Text.StringBuilder
      If TypeOf field Is FieldTypes.ReferenceField Then
        With CType(field, FieldTypes.ReferenceField)
          For Each expression As ArbitraryRestrictionExpression In .MasterTable.ArbitraryRestrictionExpressions
            RestrictionExpressions.Append(" "c)
            RestrictionExpressions.Append(expression.Restriction.Name)
            RestrictionExpressions.Append("="c)
            RestrictionExpressions.Append(expression.Restriction.Value.ToString)
          Next
        End With
      End If
      Return String.Format("LastUsedFieldValue {0}.{1}{2}", _
        field.Parent.Name, field.Name, RestrictionExpressions.ToString)
    End Function
#End Region
#End Region

#Region " Properties "
#Region " Field "
    ''' <summary>
    ''' Returns the <see cref="Field"/> whose last used value is saved.
    ''' </summary>
    Public ReadOnly Property Field As Field
#End Region
#Region " Triggering Row Types "
    Private myTriggeringRowType As SaveLastUsedFieldValueTriggeringRowType
    ''' <summary>
    ''' Describes the <see cref="DataRowVersion.Current"/> <see cref="DataRowState"/> of those rows that trigger the saving of the data
    ''' to the Configuration DataSet.
    ''' </summary>
    Public Property TriggeringRowType() As SaveLastUsedFieldValueTriggeringRowType
      Get
        Return myTriggeringRowType
      End Get
      Set(ByVal Value As SaveLastUsedFieldValueTriggeringRowType)
        myTriggeringRowType = Value
      End Set
    End Property
#End Region
#End Region

#Region " Working Data "
    Private myValueToSave As Object = Nothing
#End Region

#Region " InterceptBeforeSave(ByVal args As DataLayer.InterceptionArgs) : Remember value to be saved "
    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      ' Reset on every save so a value from an earlier save is not written again.
      myValueToSave = Nothing
      For Each row As DataRow In args.ChangedRows
        'When a suitable row is found, remember the value to be saved in working data.
        If row.RowState = DataRowState.Added Or (myTriggeringRowType = SaveLastUsedFieldValueTriggeringRowType.ModifiedOrAdded _
          And row.RowState = DataRowState.Modified) Then
          ' A NULL field reads as DBNull.Value, not Nothing, so NULL is stored too.
          myValueToSave = row(Field.Name)
        End If
      Next
    End Sub
#End Region

#Region " InterceptAfterSave(ByVal args As DataLayer.InterceptionArgs) : Really save value "
    Public Overrides Sub InterceptAfterSave(ByVal args As InterceptionArgs)
      ' Nothing means no row qualified in the preceding InterceptBeforeSave, so the option is left
      ' unchanged.
      If Not (myValueToSave Is Nothing) Then
        'Save the option value.
        ConfigurationManager.Item(GetOptionKey(Field), OptionScope.[Global]) = myValueToSave
      End If
    End Sub
#End Region

  End Class
End Namespace
