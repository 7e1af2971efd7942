''' <summary>
''' Has no code of its own; the docked ucImportExportClient does the work.
''' </summary>
Public Class frmImportExportClient

End Class
