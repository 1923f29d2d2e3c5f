Imports WTrgP.BazaTenokSMCenArtProd

Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Private WithEvents txtIme1 As WTrgP.OpstTextBox
    Private WithEvents cmdIstorNabC As System.Windows.Forms.Button
    Private WithEvents txtArt As WTrgP.TugaSifra
    Private WithEvents cmdSetZgolX As System.Windows.Forms.Button
    Private WithEvents txtXVaziDo As WTrgP.DatumTextBox

    Private WithEvents txtXVaziOd As WTrgP.DatumTextBox
    Private WithEvents txtSifra_LayOutX As WTrgP.TugaSifra
    Private WithEvents lstSifPodgX As WTrgP.OpstTugaComboBox
    Private WithEvents txtSifArtTocenX As WTrgP.TugaSifra
    Private WithEvents optAkciskiX As WTrgP.OpstRadioButton
    Private WithEvents optRedovenX As WTrgP.OpstRadioButton
    Private WithEvents optAnalizaX As WTrgP.OpstRadioButton
    Private WithEvents MojTabOtvAkc As WTrgP.OpstEdenTabPage
    Private WithEvents MojTabPoed As WTrgP.OpstEdenTabPage
    Private WithEvents MojTabAnaliza As WTrgP.OpstEdenTabPage
    Private WithEvents MojTabAkc As WTrgP.OpstEdenTabPage
    Private WithEvents cmdBrowse As System.Windows.Forms.Button
    Private WithEvents lstPerCenCeni As WTrgP.NasLstEd

#End Region

#Region "Deklaracii"

    ''' <summary>
    ''' A Date field holds Date.MinValue until it is assigned, so reading it before then gives
    ''' year 1, not the server date.
    ''' </summary>
    Private bDenesNaServerot As Date
    ''' <summary>
    ''' String fields start as Nothing until assigned, and calling an instance member on one
    ''' before then throws NullReferenceException.
    ''' </summary>
    Private SmProdGrupna As String
    Private DenAkcNabPred As Integer
    Private DenAkcNabPo As Integer
    Private DenAkcNabPredDef As Integer
    ''' <summary>
    ''' There is one TekOperac field for each control-group suffix (none, _W, _Y, _Z, _OTV), so
    ''' setting one group's value never changes another's.
    ''' </summary>
    Private bTekOperac As TekOperac
    Private bTekOperac_W As TekOperac
    Private bTekOperac_Y As TekOperac
    Private bTekOperac_Z As TekOperac
    Private bTekOperac_OTV As TekOperac
    Private bImaPromena As Boolean
    Private bBeseGlava As BazaTenokSMCenArtProd.SMCenArtProdGlava
    Private bDaliMozeEdit As Boolean
    Private bDaliImaPromena As Boolean
    ''' <summary>
    ''' Color is a structure, so this field holds Color.Empty until assigned; applying it
    ''' earlier gives no visible colour.
    ''' </summary>
    Private BojaEdit As Color
    Private bGridAktivenCenDob As Boolean
    Private bGridAktivenY As Boolean
    Private bGridAktivenX As Boolean
    ''' <summary>
    ''' The fields below have no WithEvents, so no Handles clause can refer to them. Any event
    ''' on them has to be attached with AddHandler.
    ''' </summary>
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private grboxOsn As System.Windows.Forms.GroupBox
    Private grboxTek As System.Windows.Forms.GroupBox
    Private grboxUslovi As System.Windows.Forms.GroupBox
    Private grboxOsnX As System.Windows.Forms.GroupBox
    Private grboxOptX As System.Windows.Forms.GroupBox

    Private lblSifArtTocenX As System.Windows.Forms.Label

    Private lblImeArtTocenX As System.Windows.Forms.Label

    Private lblSifPodgX As System.Windows.Forms.Label
    Private lblSifra_LayOutX As System.Windows.Forms.Label
    Private lblImeLayOutX As System.Windows.Forms.Label

    Private lblXVaziOd As System.Windows.Forms.Label
    Private lblXVaziDo As System.Windows.Forms.Label
    Private lblSetZgolX As System.Windows.Forms.Label
    Private txtSetZgolX As WTrgP.NumTextBox
    Private lblSetMarzaX As System.Windows.Forms.Label
    Private txtSetMarzaX As WTrgP.NumTextBox

    Private txtImeArtX As OpstTextBox
    Private txtProcOsnX As NumTextBox

    Private lblXIdAkcCen As System.Windows.Forms.Label
    Private lblXImeAkcCen As System.Windows.Forms.Label
    Private txtXImeAkcCen As OpstTextBox


    ''' <summary>
    ''' Decimal fields start at 0 until assigned, so anything compared with them before the
    ''' first assignment is compared with zero.
    ''' </summary>
    Private bBeseZgolProcX As Decimal
    Private bBeseNabRX As Decimal
    Private bBeseMarzaX As Decimal
    Private bBeseCenaRX As Decimal
    Private grWboxOsn As System.Windows.Forms.GroupBox
    Private bTekCen_SifArt_Org_W As String
    Private bTekCen_ID_Org_W As Integer
    Private bTekCenVerif As Boolean 'Dali tekovnata cena e potvrdena
    ''' <summary>
    ''' This array is Nothing until assigned, so Length or indexing on it before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private acSmCenArtPr_Org_W() As BazaTenokSMCenArtProd.SmCenArtPr_Org
    Private lblWArt As System.Windows.Forms.Label
    Private lblWImeArt As System.Windows.Forms.Label

    Private lblIdAkcCen_W As System.Windows.Forms.Label
    Private lbltxtIDAkcCen_W As System.Windows.Forms.Label
    Private lblImeAkcCen_W As System.Windows.Forms.Label

    Private lblWTekNabCena As System.Windows.Forms.Label
    Private lbltxtWTekNabCena As System.Windows.Forms.Label
    Private lblWTekProdCena As System.Windows.Forms.Label
    Private lbltxtWTekProdCena As System.Windows.Forms.Label
    Private lblWTekMarzaProc As System.Windows.Forms.Label
    Private lbltxtWTekMarzaProc As System.Windows.Forms.Label
    Private lblWZemiVaznost As System.Windows.Forms.Label
    Private lblTekOperac_W As System.Windows.Forms.Label
    Private lblWVaziOd As System.Windows.Forms.Label
    Private lblWVaziDo As System.Windows.Forms.Label
    Private lblWNovaCenaProd As System.Windows.Forms.Label
    Private lblWNovaMarzaProc As System.Windows.Forms.Label
    Private lblWTekSost As System.Windows.Forms.Label
    Private lbltxtWTekSost As System.Windows.Forms.Label


    Private bBeseProcMarza_W As Decimal
    Private lblYIdAkcCen As System.Windows.Forms.Label
    Private lblYImeAkcCen As System.Windows.Forms.Label
    Private lbltxtYImeAkcCen As System.Windows.Forms.Label
    Private lblYVaziOd As System.Windows.Forms.Label
    Private lblYVaziDo As System.Windows.Forms.Label
    Private lblYDefDatNabC As System.Windows.Forms.Label
    Private lblYOdberiAkcCen As System.Windows.Forms.Label
    Private txtYImeArt As OpstTextBox
    Private bBeseYDatumNabC As Date
    Private txtYTekCena As NumTextBox
    Private txtYTekNabCena As NumTextBox
    Private txtYMarzaSoAkc As NumTextBox
    Private txtYId1 As OpstTextBox
    Private txtSifArtOrigY As OpstTextBox
    Private txtProcOsnY As NumTextBox
    Private bBeseY_Art As String
    Private bBeseNamalProc_Y As Decimal

    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblIDCen As System.Windows.Forms.Label
    Private lblImeCen As System.Windows.Forms.Label
    Private lblVaziOd As System.Windows.Forms.Label
    Private lblVaziDo As System.Windows.Forms.Label
    Private lblAkciski As System.Windows.Forms.Label
    Private lblAktiven As System.Windows.Forms.Label
    Private lblTekOperac As System.Windows.Forms.Label
    Private lblCenaProd As System.Windows.Forms.Label
    Private lblRabat As System.Windows.Forms.Label
    Private lblKask As System.Windows.Forms.Label
    Private lblDodaj As System.Windows.Forms.Label
    Private lblNaFakt As System.Windows.Forms.Label
    Private lblAktivenStav As System.Windows.Forms.Label
    Private lblCenID As System.Windows.Forms.Label
    Private bSifraOdnadvor As String

    Private lblIdAkcCen_OTV As System.Windows.Forms.Label
    Private lblImeAkcCen_OTV As System.Windows.Forms.Label
    Private txtImeAkcCen_OTV As OpstTextBox
    Private grboxTek_OTV As System.Windows.Forms.GroupBox
    Private lblVaziOd_OTV As System.Windows.Forms.Label
    Private lblVaziDo_OTV As System.Windows.Forms.Label
    Private lblNovAkcCen_OTV As System.Windows.Forms.Label
    Private lblEditAkcCen_OTV As System.Windows.Forms.Label
    Private lblTekOperac_OTV As System.Windows.Forms.Label


#End Region

    ''' <summary>
    ''' The field is typed as the IContainer interface, so any container implementation can be
    ''' assigned to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class 'ObrSMCenArtProdGen
