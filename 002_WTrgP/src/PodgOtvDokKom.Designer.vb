Partial Class PodgOtvDokKom
    Inherits WTrgP.PodgOpst
#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Dim GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label

    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label

    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblOd As New Label

    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblKomint As New Label

    Private lblImeKomint As New Label
    Private lblImeKomintOd As New Label

    Private WithEvents txtKomintOd As New WTrgP.TugaSifra("Komint", 6, lblImeKomintOd, Nothing)

    Private WithEvents txtKomintDo As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, Nothing)

    Private lblPod1 As New Label
    Private lblImePod1 As New Label

    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As New Label
    Private lblImePod2 As New Label

    Private WithEvents txtPod2 As New WTrgP.TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As New Label
    Private lblImePod3 As New Label

    Private WithEvents txtPod3 As New WTrgP.TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As New Label
    Private lblImePod4 As New Label

    Private WithEvents txtPod4 As New WTrgP.TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As New Label
    Private lblImePod5 As New Label

    Private WithEvents txtPod5 As New WTrgP.TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPod6 As New Label
    Private lblImePod6 As New Label

    Private WithEvents txtPod6 As New WTrgP.TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)

    Private lblPod7 As New Label
    Private lblImePod7 As New Label

    Private WithEvents txtPod7 As New WTrgP.TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblTipKup As New Label
    Private lblImeKup As New Label

    Private WithEvents txtTipKup As New WTrgP.TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox


    Private lblReg As New Label
    Private lstReg As New WTrgP.OpstChkListBox


    Private lblKonto As New Label
    Private lblImeKonto As New Label

    Private WithEvents txtKonto As New WTrgP.TugaSifra("Anal", 6, lblImeKonto, GreskaProv)

    Private lblKomerc As New Label
    Private lblImeKomerc As New Label

    Private WithEvents txtKomerc As New WTrgP.TugaSifra("Patnici", 3, lblImeKomerc, Nothing)

    Private lblGrPat As New Label

    Private lblImeGrPat As New Label

    Private WithEvents txtGrPat As New WTrgP.TugaSifra("GrPat", 6, lblImeGrPat, Nothing)

    Private lblDivizija As New Label

    Private lblImeDivizija As New Label

    Private WithEvents txtDivizija As New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region
End Class
