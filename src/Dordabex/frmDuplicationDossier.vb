''' <summary>
''' Has no code of its own; the docked ucDuplicationDossier does the work.
''' </summary>
Public Class frmDuplicationDossier

End Class
