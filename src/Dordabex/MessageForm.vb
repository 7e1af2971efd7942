''' <summary>
''' Has no code of its own; the designer sets up a borderless window with the single label lblmsg.
''' </summary>
Public Class MessageForm

End Class
