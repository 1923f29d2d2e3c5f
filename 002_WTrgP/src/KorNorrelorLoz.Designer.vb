Partial Class KorNorrelorLoz
    Inherits System.Windows.Forms.Form

    Private WithEvents txtIzbor1 As OpstTextBox
    Private WithEvents KopceNE As System.Windows.Forms.Button
    Private WithEvents KopceDA As System.Windows.Forms.Button
    Private lblPoraka1 As System.Windows.Forms.Label

End Class
