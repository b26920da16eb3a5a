' Formats a stored reference to a row of any table as the table's friendly name followed by the
' row's description. Values arrive either as ArbitraryReferenceValue objects or as their
' serialized XML text, which is deserialized and fed back through the same formatting path. Both
' search properties are switched on for this field.
Namespace FieldTypes

  ''' <summary>
  '''   Stores a reference to a <see cref="System.Data.DataRow">data
  '''   row</see> in any <see cref="Table" /> in the <see
  '''   cref="DatabaseDefinition" /> in the database as <see
  '''   cref="ArbitraryReferenceValue">arbitrary reference value</see>.
  ''' </summary>
  '''
  Public Class ArbitraryReferenceField

    Inherits SerializableValueField(Of ArbitraryReferenceValue)


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      ' No null value is given, so deserializing a null or DBNull input yields Nothing.
      MyBase.New(name, isNullable, Nothing)

    End Sub


    ''' <exclude />
    '''
    Public Overrides Function FormatValue(
          ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean,
          ByVal value As Object) As String

      If (value IsNot Nothing) AndAlso (Not TypeOf value Is DBNull) Then
        Dim referenceValue As ArbitraryReferenceValue
        Dim serializedValue As String

        referenceValue = TryCast(value, ArbitraryReferenceValue)
        If referenceValue IsNot Nothing Then
          Dim db As DatabaseDefinition

          ' A field not yet attached to a table inside a database falls back to the application's
          ' default database for the lookup.
          If (Parent Is Nothing) OrElse (Parent.Parent Is Nothing) Then
            db = DefaultObjects.ApplicationDescription.Database
          Else
            db = Parent.Parent
          End If

          Dim targetTable As Table = db.Tables(referenceValue.TableName)

          ' A table name that no longer resolves still produces readable text instead of an
          ' exception.
          If targetTable Is Nothing Then
            Return "(Verweis auf unbekannte Datei " & referenceValue.TableName & ")"

          Else
            Return targetTable.FriendlyName & ": " &
                targetTable.RowDescription(
                transaction, referenceValue.PrimaryKey, ignoreArbitraryRestrictions)
          End If

        Else
          ' Strings are taken as serialized XML, and any other type falls through to an empty
          ' result.
          serializedValue = TryCast(value, String)
          If serializedValue IsNot Nothing Then
            Return FormatValue(transaction, ignoreArbitraryRestrictions, Deserialize(serializedValue))
          End If
        End If

      End If

      Return String.Empty

    End Function


    ''' <exclude />
    '''
    Public Overrides ReadOnly Property IsSearchable As Boolean
      Get
        Return True
      End Get
    End Property


    ''' <exclude />
    '''
    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery As Boolean
      Get
        Return True
      End Get
    End Property

  End Class

End Namespace
