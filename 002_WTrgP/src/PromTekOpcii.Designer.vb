Partial Class PromTekOpcii
    Inherits System.Windows.Forms.Form

    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private WithEvents KopceNE As New System.Windows.Forms.Button

    Private lblTimeOut As New System.Windows.Forms.Label
    Private lblTimeOutIzv As New System.Windows.Forms.Label

    Private WithEvents txtTimeOut As New NumTextBox
    Private WithEvents txtTimeOutIzv As New NumTextBox

End Class
