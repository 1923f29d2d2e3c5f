Partial Class PodgCenDog
#Region " Windows Form Designer generated code "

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
        'PodgCenDog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgCenDog"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider

    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label

    Private lblPromet As New System.Windows.Forms.Label
    Private WithEvents txtPrometOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtPrometDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSitePromet As New OpstCheckBox
    Private lblchPromet As New System.Windows.Forms.Label

    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblTipKup As New System.Windows.Forms.Label
    Private lblImeTipKup As New System.Windows.Forms.Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeTipKup, True, Nothing)
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblOpisAktiven As New System.Windows.Forms.Label
    Private WithEvents txtAktiven As New StrTextBox(1, "SDN", False, GreskaProv)
    Private lblAktivenS As New System.Windows.Forms.Label
    Private lblOpisAktivenS As New System.Windows.Forms.Label
    Private WithEvents txtAktivenS As New StrTextBox(1, "SDN", False, GreskaProv)
    Private lblTipCen As New System.Windows.Forms.Label
    Private lblOpisTipCen As New System.Windows.Forms.Label
    Private WithEvents txtTipCen As New StrTextBox(1, "SVI", False, GreskaProv)
    Private lblDogBr As New System.Windows.Forms.Label
    Private WithEvents txtDogBr As New OpstTextBox
    Private WithEvents lblBrKopii As New System.Windows.Forms.Label
    Private WithEvents txtBrKopii As New NumTextBox("0+")


    Private lblProdBezDog As New System.Windows.Forms.Label
    Private chProdBezDog As New OpstCheckBox
    Private lblPrikPromet As New System.Windows.Forms.Label
    Private chPrikPromet As New OpstCheckBox
    Private lblVkupnoPoDogovor As New Label
    Private WithEvents chVkupnoPoDogovor As New OpstCheckBox

End Class
