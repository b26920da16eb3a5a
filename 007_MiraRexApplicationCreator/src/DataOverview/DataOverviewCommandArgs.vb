Option Strict On

Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace DataOverview
	
	''' <summary>Beinhaltet die Argumente, die bei der Ausführung eines Befehls in einer Datenübersicht an den Befehl übergeben werden.</summary>
	Public Class DataOverviewCommandArgs
		''' <summary>
		''' Definition and query are required. The rows and the connector may be Nothing, and the
		''' value accessors treat a missing row as null.
		''' </summary>
		Private myDefinition As DataOverviewDefinitionBase
		Private myQuery As QueryDefinition
		Private myUnformattedRow As DataRow
		Private myFormattedRow As DataRow
		Private myUserInterfaceConnector As IDataOverviewUserInterfaceConnector

		''' <summary>Erstellt eine neue DataOverviewCommandArgs-Instanz.</summary>
		''' <param name="definition">Die ausführende Datenübersicht-Definition.</param>
		''' <param name="query">Die Suchdefinition.</param>
		''' <param name="unformattedRow">Der unformatierte (und vom Datentyp richtige) Suchresultat-Datenzeile.</param>
		''' <param name="formattedRow">Der bereits vom Format beeinflusste Suchresultat-Datenzeile.</param>
		''' <param name="userInterfaceConnector">Das UserInterfaceConnector-Objekt des Hostcontrols.</param>
		Public Sub New(ByVal definition As DataOverviewDefinitionBase, ByVal query As QueryDefinition, ByVal unformattedRow As DataRow, ByVal formattedRow As DataRow, ByVal userInterfaceConnector As IDataOverviewUserInterfaceConnector)
			If definition Is Nothing Then Throw New ArgumentNullException("definition")
			If query Is Nothing Then Throw New ArgumentNullException("query")
			myDefinition = definition
			myQuery = query
			myUnformattedRow = unformattedRow
			myFormattedRow = formattedRow
			myUserInterfaceConnector = userInterfaceConnector
		End Sub
		''' <summary>Liefert die ausführende Datenübersicht-Definition.</summary>
		Public ReadOnly Property Definition() As DataOverviewDefinitionBase
			Get
				Return myDefinition
			End Get
		End Property
		''' <summary>Liefert die Suchdefinition.</summary>
		Public ReadOnly Property Query() As QueryDefinition
			Get
				Return myQuery
			End Get
		End Property
		''' <summary>Liefert den unformatierte (und vom Datentyp richtige) Suchresultat-Datenzeile.</summary>
		Public ReadOnly Property UnformattedRow() As DataRow
			Get
				Return myUnformattedRow
			End Get
		End Property
		''' <summary>Liefert den formatierten (und vom Datentyp richtige) Suchresultat-Datenzeile.</summary>
		Public ReadOnly Property FormattedRow() As DataRow
			Get
				Return myFormattedRow
			End Get
		End Property
		''' <summary>Liefert das UserInterfaceConnector-Objekt des Hostcontrols.</summary>
		Public ReadOnly Property UserInterfaceConnector() As IDataOverviewUserInterfaceConnector
			Get
				Return myUserInterfaceConnector
			End Get
		End Property

		''' <summary>
		''' Gibt an, ob der kapselte Wert in der aktuellen Ergebniszeile NULL ist.
		''' </summary>
		''' <param name="field">Das Feld, welches in der Suchdefinition vorhanden sein muss.</param>
		Public Function IsDBNull(ByVal [field] As Field) As Boolean
			If field Is Nothing Then Throw New ArgumentNullException("field")
			' With no result row, every field counts as null.
			If UnformattedRow Is Nothing Then Return True
			Dim aliasName As String = Query.FindFieldInfo(field).AliasName
			' A field whose alias column is missing from the result table also counts as null.
			Return Not UnformattedRow.Table.Columns.Contains(aliasName) OrElse Convert.IsDBNull(UnformattedRow(aliasName))
		End Function

		''' <summary>
		''' Liest den Wert für das angegebene Feld typisiert aus der aktuellen Ergebniszeile aus.
		''' </summary>
		''' <param name="field">Das Feld, welches in der Suchdefinition vorhanden sein muss.</param>
		''' <param name="nullValue">Der Wert, der anstatt von DBNull.Value zurückgegeben werden soll.</param>
		Public Function FieldValueTyped(Of T)(ByVal [field] As Field, ByVal nullValue As T) As T
			If field Is Nothing Then Throw New ArgumentNullException("field")
			' nullValue is returned when there is no row, the field is not found in the query, the
			' column is missing, or the value is DBNull.
			If UnformattedRow IsNot Nothing Then
				Dim info As FieldInfo = Query.FindFieldInfo([field])
				If info IsNot Nothing AndAlso UnformattedRow.Table.Columns.Contains(info.AliasName) Then
					Dim value As Object = UnformattedRow(info.AliasName)
					If Not Convert.IsDBNull(value) Then Return CType(value, T)
				End If
			End If
			Return nullValue
		End Function

		''' <summary>
		''' Liefert den Wert für das angegebene Feld aus der aktuellen Ergebniszeile.
		''' </summary>
		''' <param name="field">Das Feld, welches in der Suchdefinition vorhanden sein muss.</param>
		Public Function FieldValueNullable(Of T As Structure)(ByVal [field] As Field) As T?
			' Passing Nothing yields a T? without a value for all of these null cases.
			Return FieldValueTyped(Of T?)([field], Nothing)
		End Function

		''' <summary>
		''' Liefert den Wert eines Referenzfelds aus der aktuellen Ergebniszeile.
		''' </summary>
		''' <param name="field">Das Referenzfeld, welches in der Suchdefinition vorhanden sein muss.</param>
		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
		Public Function GuidValue(ByVal [field] As FieldTypes.GuidField) As Guid
			' Guid.Empty stands for both null and a missing field, so the two cannot be told
			' apart.
			Return FieldValueTyped(Of Guid)([field], Guid.Empty)
		End Function

		''' <summary>
		''' Gibt an, ob der aktuelle Wert des Boolean-Feldes True ist.
		''' </summary>
		''' <param name="field">Das Boolean-Feld, welches in der Suchdefinition vorhanden sein muss.</param>
		<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
		Public Function IsTrue(ByVal [field] As FieldTypes.BooleanField) As Boolean
			' Null or missing values count as False.
			Return FieldValueTyped(Of Boolean)([field], False)
		End Function

	End Class


    ''' <summary>Wird in der <see cref="E:DataOverviewDefinitionBase.FilterFieldValueChanged"></see>-Methode übergeben und
    ''' beinhaltet zusätzlich zu den übliche Argumenten ein Connector-Objekt für den Zugriff auf das Hostcontrol.</summary>
    Public Class FilterFieldValueChangedEventArgs
        Inherits FieldValuePairCollection.PairValueChangedEventArgs

        ''' <summary>Erstellt eine neue FilterFieldValueChangedEventArgs-Instanz.</summary>
        ''' <param name="pair">Die Feldref- und Wert-Kombination.</param>
        ''' <param name="userInterfaceConnector">Das UserInterfaceConnector-Objekt des Hostcontrols.</param>
        Friend Sub New(ByVal pair As FieldValuePair, ByVal userInterfaceConnector As IDataOverviewUserInterfaceConnector)
            ' The constructor is Friend, so these args are created only within this assembly. The
            ' connector is not checked and may be Nothing.
            MyBase.New(pair)
            myUserInterfaceConnector = userInterfaceConnector
        End Sub

        Public ReadOnly Property UserInterfaceConnector() As IDataOverviewUserInterfaceConnector
            Get
                Return myUserInterfaceConnector
            End Get
        End Property
        Private myUserInterfaceConnector As IDataOverviewUserInterfaceConnector

    End Class

End Namespace
