Partial Class ObrOdobrenija

    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New Button
    Private lblProcOdobr As New Label
    Private WithEvents txtProcOdobr As New NumTextBox
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", lblImeDok, Nothing, False)
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private lblPocDatFak As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private WithEvents txtPocDatFak As New DatumTextBox
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing, True)
    Private lblReg As New Label
    Private lblImeReg As New Label
    Private WithEvents txtReg As New TugaSifra("Gregion", 4, lblImeReg, Nothing, True)
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", lblImeKto, GreskaProv, False)
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblBrNal As New Label
    Private lblSifNalUpl As New Label
    Private lblImeNalUpl As New Label
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtBrNal As New NumTextBox("0+")
    Private WithEvents txtSifNalUpl As New TugaSifra("TipNal", 3, lblImeNalUpl, Nothing)
    Private lblRazlPlakOK As New Label
    Private WithEvents txtRazlPlakOK As New NumTextBox
    Private lblGrpDok As New Label
    Private lblPecOdob As New Label
    Private lblBrKopii As New Label
    Private WithEvents txtGrpDok As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtPecOdob As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtBrKopii As New NumTextBox
    Private lblDozvKasniDena As New Label
    Private WithEvents txtDozvKasniDena As New NumTextBox
    Private lblOeFakZaOdobr As New Label
    Private lbltxtOeZaFakZaOdobr As New Label

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    'Do not modify the following procedure
    'You can modify it using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
