Partial Class ConfirmaNetDEVOLUCION
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdRevertir As System.Windows.Forms.Button
End Class
