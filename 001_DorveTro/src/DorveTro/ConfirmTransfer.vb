Namespace DorveTro
''' <summary>
''' Asks to confirm the transfer: OK goes on, Cancel stops it.
''' </summary>
Public Class ConfirmTransfer

End Class
End Namespace
