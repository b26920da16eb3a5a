' Defines a field whose values point at a row in any table of the database. Values are stored as
' serialized ArbitraryReferenceValue objects and shown as the target table's friendly name
' followed by a description of the row. FormatValue accepts either the typed value or its
' serialized string form.
Imports System
Imports System.Data

Namespace FieldTypes

  Public Class ArbitraryReferenceField
    Inherits SerializableValueField(Of ArbitraryReferenceValue)


    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      ' The null value is Nothing, so Deserialize of a null or DBNull input yields Nothing.
      MyBase.New(name, isNullable, Nothing)
    End Sub


    ' Gibt einen Anzeigetext für einen Wert des Felds zurück.
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      If value Is Nothing OrElse IsDBNull(value) Then
        Return String.Empty
      End If

      Dim typedValue As ArbitraryReferenceValue = TryCast(value, ArbitraryReferenceValue)

      If typedValue IsNot Nothing Then
        Dim db As DatabaseDefinition
        ' If the field is not yet attached to a table that sits in a database, the lookup falls
        ' back to the application's default database.
        If Me.Parent Is Nothing OrElse Me.Parent.Parent Is Nothing Then
          db = DefaultObjects.ApplicationDescription.Database
        Else
          db = Me.Parent.Parent
        End If

        Dim table As Table = db.Tables(typedValue.TableName)
        If table Is Nothing Then
          ' An unknown table name yields a readable placeholder that names the table, instead of
          ' an exception.
          Return "(Verweis auf unbekannte Datei " & typedValue.TableName & ")"
        Else
          Return table.FriendlyName & ": " & table.RowDescription(transaction, typedValue.PrimaryKey, ignoreArbitraryRestrictions)
        End If
      End If

      Dim stringValue As String = TryCast(value, String)

      If stringValue IsNot Nothing Then
        ' A string is deserialized and passed back into this method. This recursion goes at most
        ' one level deep, because the result is either an ArbitraryReferenceValue or Nothing.
        Return Me.FormatValue(transaction, ignoreArbitraryRestrictions, Me.Deserialize(stringValue))
      End If

      Return String.Empty
    End Function

    Public Overrides ReadOnly Property IsSearchable As Boolean
      Get
        Return True
      End Get
    End Property


    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery As Boolean
      Get
        Return True
      End Get
    End Property

  End Class

End Namespace
