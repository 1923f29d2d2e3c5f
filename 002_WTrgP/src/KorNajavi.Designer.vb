Partial Class KorNajavi

#Region " Windows Form Designer generated code "

    Private WithEvents KopceDA As System.Windows.Forms.Button
    Private WithEvents KopceNE As System.Windows.Forms.Button
    Private WithEvents txtIzbor1 As WTrgP.OpstTextBox
    Private WithEvents txtIzbor2 As WTrgP.OpstTextBox
    Private WithEvents chkEksterna As WTrgP.OpstCheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

#End Region

End Class
