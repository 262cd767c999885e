Partial Class frmMain
    Inherits GARVADOR.WindowsForms.GARVADORForm

End Class
