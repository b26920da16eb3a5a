' Defines the common base for rows in a checkable table. Each row carries a checked flag and
' supplies per-column values through GetColumnData, which each subclass implements for its own
' storage.
Imports System
Imports System.Diagnostics.CodeAnalysis

Namespace Wizards
    <SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="DataBase")> Public MustInherit Class CheckableTabularDataBase

        Public MustOverride Function GetColumnData(ByVal index As Integer, ByVal field As Field) As Object

        Private myChecked As Boolean

        Public Property Checked() As Boolean
            Get
                Return myChecked
            End Get
            Set(ByVal value As Boolean)
                myChecked = value
            End Set
        End Property

        Public Event CheckedChanged As EventHandler

        ''' <summary>
        ''' Subclasses call this to notify listeners, because setting Checked does not raise the
        ''' event on its own.
        ''' </summary>
        Protected Sub OnCheckedChanged()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Sub

    End Class 'CheckableTabularDataBase

End Namespace
