Partial Class PromLozinka
    Inherits System.Windows.Forms.Form

    Private WithEvents txtIzbor3 As OpstTextBox
    Private WithEvents txtIzbor2 As OpstTextBox
    Private WithEvents txtIzbor1 As OpstTextBox
    Private WithEvents KopceNE As System.Windows.Forms.Button
    Private WithEvents KopceDA As System.Windows.Forms.Button
    Private lblPoraka1 As System.Windows.Forms.Label
    Private lblPoraka2 As System.Windows.Forms.Label
    Private lblPoraka3 As System.Windows.Forms.Label

End Class
