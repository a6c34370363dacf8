Imports MahApps.Metro

Partial Public Class SubPage_ExportERechnung

End Class
