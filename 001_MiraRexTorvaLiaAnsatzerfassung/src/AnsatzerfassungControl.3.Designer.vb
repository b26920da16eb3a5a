Imports MiraRex.WinForms.Controls

Partial Public Class AnsatzerfassungControl
    Inherits System.Windows.Forms.UserControl

End Class
