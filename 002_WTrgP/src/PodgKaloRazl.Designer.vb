Partial Class PodgKaloRazl
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArt As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblStavki As New Label
    Private WithEvents chStavki As New WTrgP.OpstCheckBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblCh As New Label
    Private chSite As New OpstCheckBox
    Private WithEvents optPoArt As New WTrgP.OpstRadioButton
    Private WithEvents optpoDat As New WTrgP.OpstRadioButton
    Private WithEvents optpoNalog As New WTrgP.OpstRadioButton
    Private grboxOpt As New GroupBox
    Private lblBrNalOd As New Label
    Private lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtBrNalDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private lblTezina As New Label
    Private WithEvents chTezina As New WTrgP.OpstCheckBox
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblImeDr6 As New Label
    Private lblImeDr7 As New Label

    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private lblDr6 As New Label
    Private lblDr7 As New Label
    Private WithEvents txtDrugo1 As New WTrgP.TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New WTrgP.TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New WTrgP.TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New WTrgP.TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New WTrgP.TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New WTrgP.TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New WTrgP.TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'НАПОМЕНА: следнава процедура е неопходна за Windows Form Designer-от
    'Може да се менува со користење на Windows Form Designer.  
    'Не го менувајте со уредувачот на кодот.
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
        'PodgKaloRazl
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

#End Region

End Class
