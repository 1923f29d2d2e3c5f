Partial Class PodgPregTrans
    Inherits WTrgP.PodgOpst

    Private WithEvents txtDatum As WTrgP.DatumTextBox
    Private WithEvents txtPatnik As WTrgP.TugaSifra
    Private WithEvents txtKomint As WTrgP.TugaSifra
    Private WithEvents txtGrPat As WTrgP.TugaSifra
    Private WithEvents lblImeKomint As System.Windows.Forms.Label
    Private WithEvents lblPatnik As System.Windows.Forms.Label
    Private WithEvents lblImePatnik As System.Windows.Forms.Label
    Private WithEvents lblKomint As System.Windows.Forms.Label


#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not IsNothing(components) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

#End Region
    Private WithEvents optPregAnal As WTrgP.OpstRadioButton
    Private WithEvents txtPozicija As WTrgP.TugaSifra
    Private WithEvents lblImePozicija As System.Windows.Forms.Label
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents lblPozicija As System.Windows.Forms.Label

    Private WithEvents lblImeGrPat As System.Windows.Forms.Label
    Private WithEvents txtDo As WTrgP.DatumTextBox
    Private WithEvents lblGrPat As System.Windows.Forms.Label
    Private WithEvents lblCh As System.Windows.Forms.Label
    Private WithEvents lblDatum As System.Windows.Forms.Label
    Private WithEvents lblDo As System.Windows.Forms.Label
    Private WithEvents lblOd As System.Windows.Forms.Label
    Private WithEvents optSostDat As WTrgP.OpstRadioButton
End Class
