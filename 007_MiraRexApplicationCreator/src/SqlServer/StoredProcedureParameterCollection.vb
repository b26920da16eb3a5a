Namespace SqlServer

    ''' <summary>
    ''' Eine Kollektion von StoredProcedureParameter-Objekten.
    ''' </summary>
    Public Class StoredProcedureParameterCollection _
            : Inherits MiraRex.Utilities.Collections.UniqueReferenceItemsCollection(Of StoredProcedureParameter)

#Region "Private Members"

        ''' <summary>
        ''' Length of the longest Name added so far, counting the "@". It only grows.
        ''' </summary>
        Private myMaxNameLength As Int32 = 0

#End Region 'Private Members

#Region "Public methods"

        ''' <summary>
        ''' fügt einen Parameter hinzu, der dem angegebenen Feld entspricht
        ''' </summary>
        ''' <param name="field">das Feld für das ein Parameter eingefügt werden soll.</param>
        ''' <param name="fullyQualified">wenn <b>True</b>, wird der vollständig qualifizierte Name 
        ''' des Parameters ermittelt. Dazu wird der Name des Feldes und der Name der View des Feldes
        ''' kombiniert..</param>
        ''' <param name="style">gibt an, um welchen Typ von Parameter es sich handelt.</param>
        ''' <returns>der eingefügte Parameter.</returns>
        Public Overloads Function Add(ByVal field As Field, ByVal style As FieldParameterNameStyle, _
                            ByVal fullyQualified As Boolean) As StoredProcedureParameter
            Dim SPParam As New StoredProcedureParameter(field, style, fullyQualified)
            With MyBase.Add(SPParam)
                Dim Length As Int32 = .Name.Length
                If Length > myMaxNameLength Then
                    myMaxNameLength = Length
                End If
            End With
            Return SPParam
        End Function

        ''' <summary>
        ''' fügt, gegebenfalls mehrere, Parameter für ein Feld ein.
        ''' </summary>
        ''' <param name="field">das Feld für das die(der) Parameter eingefügt werden soll(en).</param>
        ''' <param name="fullyQualified">gibt an, ob die Namen der Parameter vollständig qualifiziert
        ''' sein sollen oder nicht.</param>
        ''' <param name="markTimestampAsOutput">wenn <b>True</b>, wird ein eventueller Parameter für das 
        ''' Zeitstempel-Feld als reiner Output-Parameter erzeugt.</param>
        ''' <param name="forceExactFilter">gibt an, ob die Verwendung von "like"-Parametern für 
        ''' text-Felder erzwungen werden soll.</param>
        Public Overloads Sub Add(ByVal field As Field, ByVal fullyQualified As Boolean, _
                                 ByVal markTimestampAsOutput As Boolean, ByVal forceExactFilter As Boolean)
            ' Order of precedence: range fields, then string fields, then the timestamp check. A
            ' range field therefore gets Minimum and Maximum parameters even when
            ' markTimestampAsOutput is True, unless forceExactFilter is set. For example, "Amount"
            ' gives "@AmountMinimum" and "@AmountMaximum".
            If TypeOf field Is RangeValidatingField AndAlso Not forceExactFilter Then
                Add(field, FieldParameterNameStyle.MinimumSelectionInput, fullyQualified)
                Add(field, FieldParameterNameStyle.MaximumSelectionInput, fullyQualified)
            Else
                If TypeOf field Is FieldTypes.StringField AndAlso Not forceExactFilter Then
                    Add(field, FieldParameterNameStyle.LikeSelectionInput, fullyQualified)
                Else
                    ' field.Parent is read only when markTimestampAsOutput is True. The comparison
                    ' is by reference.
                    If markTimestampAsOutput AndAlso field Is field.Parent.TimeStampedField Then
                        Add(field, FieldParameterNameStyle.SimpleOutput, fullyQualified)
                    Else
                        Add(field, FieldParameterNameStyle.SimpleInput, fullyQualified)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' fügt Parameter für die Felder der ViewFieldCollection ein.
        ''' </summary>
        ''' <param name="viewFields">die Felder für die Parameter eingefügt werden sollen.</param>
        ''' <param name="fullyQualified">gibt an, ob die Namen der Parameter vollständig qualifiziert
        ''' sein sollen oder nicht.</param>
        ''' <param name="markTimestampAsOutput">wenn <b>True</b>, werden eventuelle Parameter für das 
        ''' Zeitstempel-Feld als reine Output-Parameter erzeugt.</param>
        Public Overloads Sub Add(ByVal viewFields As ViewFieldCollection, ByVal fullyQualified As Boolean, _
                                            ByVal markTimestampAsOutput As Boolean)
            For Each CurrentViewField As ViewField In viewFields
                Add(CurrentViewField.Field, fullyQualified, markTimestampAsOutput, CurrentViewField.ForceExactFilter)
            Next
        End Sub

        ''' <summary>
        ''' fügt einen Parameter für eine ArbitraryRestriction ein.
        ''' </summary>
        ''' <param name="restriction">die Restriction, für die der Parameter eingefügt werden soll.</param>
        Public Overloads Sub Add(ByVal restriction As ArbitraryRestriction)
            With MyBase.Add(New StoredProcedureParameter(restriction))
                Dim Length As Int32 = .Name.Length
                If Length > myMaxNameLength Then
                    myMaxNameLength = Length
                End If
            End With
        End Sub

        ''' <summary>
        ''' fügt die Einschränkungsfelder der enthaltenen ViewParts ein.
        ''' </summary>
        ''' <param name="viewPart">die View-Teile, deren Einschränkungsfelder eingefügt werden sollen.</param>
        Public Sub AddFilterFields(ByVal viewPart As ViewPart)
            For Each CurrentViewTable As ViewTable In viewPart.ViewTables
                ' Names are qualified with the parent's name only when the view part has more than
                ' one table, so equally named fields of different tables get different names.
                ' Timestamps stay input parameters here.
                Add(CurrentViewTable.FilterFields, (viewPart.ViewTables.Count > 1), False)
            Next CurrentViewTable
        End Sub

        ''' <summary>
        ''' fügt für die ArbitraryRestrictions der View einen Parameter ein.
        ''' </summary>
        ''' <param name="viewPart">die View-Teile, für die die Einschränkungen berücksichtigt werden sollen.</param>
        Public Sub AddArbitraryRestrictions(ByVal viewPart As ViewPart)
            ' Only the first table of the view part supplies restrictions.
            For Each Expr As ArbitraryRestrictionExpression In viewPart.ViewTables(0).Table.ArbitraryRestrictionExpressions
                Add(Expr.Restriction)
            Next Expr
        End Sub

        Public ReadOnly Property MaxNameLength() As Int32
            Get
                Return myMaxNameLength
            End Get
        End Property

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
        Default Public Overloads ReadOnly Property Item(ByVal [field] As Field) As StoredProcedureParameter
            Get
                For Each Param As StoredProcedureParameter In Me
                    If Param.Field Is [field] Then
                        Return Param
                    End If
                Next
                Return Nothing
            End Get
        End Property

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1023:IndexersShouldNotBeMultidimensional")> _
        Default Public Overloads ReadOnly Property Item(ByVal [field] As Field, ByVal [style] As FieldParameterNameStyle) As StoredProcedureParameter
            Get
                For Each Param As StoredProcedureParameter In Me
                    If Param.Field Is [field] AndAlso Param.Style = [style] Then
                        Return Param
                    End If
                Next
                Return Nothing
            End Get
        End Property

#End Region 'Public methods

    End Class

End Namespace
