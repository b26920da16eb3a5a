Partial Class AnsatzerfassungControl
    Inherits System.Windows.Forms.UserControl

End Class
