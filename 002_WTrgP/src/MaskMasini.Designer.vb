Partial Class MaskMasini

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtImeMas As New WTrgP.StrTextBox(40, "", False, GreskaProv)
    Private lblSifraMas As New Label, lblImeMas As New Label, lblLinija As New Label, lblImeLinija As New Label
    Private lblSifra_MasVid As New Label, lblImeMasVid As New Label, lblSifra_Oe As New Label, lblImeSifra_Oe As New Label
    Private lblInv_Broj As New Label, lblImeInv_Broj As New Label

    Private WithEvents txtLinija As New WTrgP.TugaSifra("Linii", 6, lblImeLinija, GreskaProv, True)
    Private WithEvents txtSifra_Oe As New WTrgP.TugaSifra("OrgEd", 6, lblImeSifra_Oe, GreskaProv, True)
    Private WithEvents txtSifra_MasVid As New WTrgP.TugaSifra("MasinaVid", lblImeMasVid, GreskaProv, True)
    Private WithEvents txtInv_Broj As New WTrgP.TugaSifra("OsnSred", lblImeInv_Broj, GreskaProv, True)
    Private WithEvents txtSifra As WTrgP.Kluc

    Private grboxOsn As New GroupBox '*dodadeno 
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

        ' Add any cleanup code here.

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskMasini
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskMasini"

    End Sub

End Class
