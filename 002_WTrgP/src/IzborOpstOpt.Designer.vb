Option Strict Off
Option Explicit On

Partial Class IzborOpstOpt
    Private WithEvents KopceDA As System.Windows.Forms.Button = New System.Windows.Forms.Button
End Class
