' Strongly typed access to My Project/Resources.resx (the images and icons that the code reads through My.Resources).

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MiraRex.ApplicationCreator.WinForms.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property AdHocQueryIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AdHocQueryIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property CommandCopy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandCopy", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandLiveLink() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandLiveLink", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandOpen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandOpen", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandRefresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandRefresh", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandReminderCreate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandReminderCreate", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandReminderEdit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandReminderEdit", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandReminderFinish() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandReminderFinish", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CommandResetFilters() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CommandResetFilters", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataChangeRequestIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DataChangeRequestIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DataExplorerTable() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DataExplorerTable", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DefaultAddNewTableRowTaskPaneIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DefaultAddNewTableRowTaskPaneIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DefaultInvokeWizardTaskPaneIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DefaultInvokeWizardTaskPaneIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DefaultOpenTableTaskPaneIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DefaultOpenTableTaskPaneIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DefaultProcedureTaskPaneIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DefaultProcedureTaskPaneIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DefaultReportTaskPaneIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DefaultReportTaskPaneIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DefaultSearchTableTaskPaneIcon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DefaultSearchTableTaskPaneIcon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Reminder() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Reminder", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property TaskPaneHide() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("TaskPaneHide", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property TaskPaneShow() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("TaskPaneShow", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module

End Namespace
