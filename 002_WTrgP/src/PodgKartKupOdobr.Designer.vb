Partial Class PodgKartKupOdobr
    Inherits PodgOpst

    Private WithEvents txtDatDospOd As DatumTextBox
    Private WithEvents txtDatDospDo As DatumTextBox
    Private WithEvents optSite As OpstRadioButton
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents optPlateni As WTrgP.OpstRadioButton
    Private WithEvents optNeplat As WTrgP.OpstRadioButton
    Private WithEvents optPoDatDok As WTrgP.OpstRadioButton
    Private WithEvents txtVal As WTrgP.TugaSifra
    Private WithEvents txtPat As WTrgP.TugaSifra

    Private WithEvents txtDatNalOd As DatumTextBox
    Private WithEvents txtKto As WTrgP.TugaSifra
    Private WithEvents txtDatNalDo As DatumTextBox
    Private WithEvents optPoDatDosp As WTrgP.OpstRadioButton
    Private WithEvents txtKomint As WTrgP.TugaSifra
    Private WithEvents txtTipNal As WTrgP.TugaSifra
    Private WithEvents txtDivizija As WTrgP.TugaSifra
    Private WithEvents optPoDatNal As WTrgP.OpstRadioButton

    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private GreskaProv As ErrorProvider = New ErrorProvider()
    Private lblKomint As Label = New Label()
    Private lblImeKomint As Label = New Label()

    Private lblKto As Label = New Label()
    Private lblImeKto As Label = New Label()

    Private lblOrgEd As Label = New Label()
    Private lblImeOrgEd As Label = New Label()
    Private lblGOrgEd As Label = New Label()
    Private lblGImeOrgEd As Label = New Label()
    Private lblVal As Label = New Label()
    Private lblImeVal As Label = New Label()
    Private lblPatnik As Label = New Label()
    Private lblImePat As Label = New Label()

    Private lblOd As Label = New Label()
    Private lblDo As Label = New Label()
    Private chSite As OpstCheckBox
    Private lblDatNalOd As Label = New Label()
    Private lblDatNalDo As Label = New Label()
    Private chSite1 As OpstCheckBox
    Private lblDatDospOd As Label = New Label()
    Private lblDatDospDo As Label = New Label()
    Private chSite2 As OpstCheckBox
    Private grboxKoiFri As GroupBox = New GroupBox()
    Private lblch As Label = New Label()
    Private lblch1 As Label = New Label()
    Private grboxPodr As GroupBox = New GroupBox()
    Private grboxKojaKart As GroupBox = New GroupBox()
    Private grboxPoSto As GroupBox = New GroupBox()

    Private lblTipNal As Label = New Label()
    Private lblImeTipNal As Label = New Label()
    Private lblDivizija As Label = New Label()
    Private lblImeDivizija As Label = New Label()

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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
