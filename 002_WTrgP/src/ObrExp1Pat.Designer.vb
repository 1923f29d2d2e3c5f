Partial Class ObrExp1Pat

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Dim GreskaProv As New ErrorProvider

    Dim lblSifOE As New Label
    Dim lblImeOE As New Label

    Dim lblSifPodgr As New Label
    Dim lblImePodgr As New Label

    Dim lblSifKup As New Label
    Dim lblImeKup As New Label

    Dim WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, GreskaProv)
    Dim WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)

    Dim lblSifKDrugo3 As New Label
    Dim lblSifReg1 As New Label
    Dim lblSifReg2 As New Label
    Dim lblSifReg3 As New Label
    Dim lblSifReg4 As New Label
    Dim lblImeKDrugo3 As New Label
    Dim lblImeReg1 As New Label
    Dim lblImeReg2 As New Label
    Dim lblImeReg3 As New Label
    Dim lblImeReg4 As New Label
    Dim WithEvents txtSifKDrugo3 As New TugaSifra("KDrugo3", 3, lblImeKDrugo3, Nothing)
    Dim WithEvents txtSifReg1 As New TugaSifra("Gregion", 3, lblImeReg1, Nothing)
    Dim WithEvents txtSifReg2 As New TugaSifra("Gregion", 3, lblImeReg2, Nothing)
    Dim WithEvents txtSifReg3 As New TugaSifra("Gregion", 3, lblImeReg3, Nothing)
    Dim WithEvents txtSifReg4 As New TugaSifra("Gregion", 3, lblImeReg4, Nothing)
    Dim WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)

    Dim lblGrad As New Label
    Dim lblImeGrad As New Label
    Dim WithEvents txtGrad As New TugaSifra("Grad", 4, lblImeGrad, Nothing)


    Dim lblSifPat As New Label
    Dim lblImePat As New Label
    Dim WithEvents txtSifPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)

    Dim lblSifPat1 As New Label
    Dim lblImePat1 As New Label
    Dim WithEvents txtSifPat1 As New TugaSifra("Patnici", 3, lblImePat1, Nothing)

    Dim lblSifPat2 As New Label
    Dim lblImePat2 As New Label
    Dim WithEvents txtSifPat2 As New TugaSifra("Patnici", 3, lblImePat2, Nothing)


    Dim lblSifKDrugo4 As New Label
    Dim lblImeKDrugo4 As New Label
    Dim WithEvents txtSifKDrugo4 As New TugaSifra("KDrugo4", 3, lblImeKDrugo4, Nothing)

    Dim lblDatOd As New Label
    Dim lblDatDo As New Label

    Dim txtDatOd As New DatumTextBox
    Dim txtDatDo As New DatumTextBox


    Dim lblSifDok As New Label
    Dim lblImeDok As New Label
    Dim txtSifDok As New TugaSifra("TipDok", lblImeDok, Nothing, True)

    Dim chkSiteArt As New OpstCheckBox
    Dim lblSiteArt As New Label
    Dim chkPoNovo As New OpstCheckBox
    Dim lblPoNovo As New Label

End Class
