' Pairs a reference box with the non-empty Guid primary key chosen for it. The box is held only
' through a WeakReference, so this object does not keep the control from being garbage-collected,
' and ReferenceBox returns Nothing once it has been collected.
Imports MiraRex.WinForms.Controls

Public Class ReferenceFieldReturnInfo

  Public Sub New(ByVal referenceBox As ReferenceBoxBase, ByVal primaryKey As Guid)

    If referenceBox Is Nothing Then Throw New ArgumentNullException("referenceBox")
    ' Guid.Empty counts as a missing key and is rejected.
    If primaryKey = Guid.Empty Then Throw New ArgumentNullException("primaryKey")

    Me.myReferenceBox = New WeakReference(referenceBox)
    Me.myPrimaryKey = primaryKey

  End Sub

  Private myReferenceBox As WeakReference
  Public ReadOnly Property ReferenceBox() As ReferenceBoxBase
    Get
      Return DirectCast(Me.myReferenceBox.Target, ReferenceBoxBase)
    End Get
  End Property

  Private ReadOnly myPrimaryKey As Guid
  Public ReadOnly Property PrimaryKey() As Guid
    Get
      Return Me.myPrimaryKey
    End Get
  End Property

End Class
