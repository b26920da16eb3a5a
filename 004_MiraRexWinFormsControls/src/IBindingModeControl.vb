' Declares a read-only DataSourceUpdateMode that a control exposes for its data bindings.
Imports System.Windows.Forms

Public Interface IBindingModeControl
    ReadOnly Property DataSourceUpdateMode() As DataSourceUpdateMode

End Interface
