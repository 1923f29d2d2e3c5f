' Declares the controls and working fields of a form class that inherits ObrOpst; no methods
' appear, only state. The fields fall into sets by suffix (none, X, W, Y, OTV), each with its own
' labels, inputs and TekOperac field, so each set tracks its own current operation. Several values
' come from TekParam while the instance is built, so later changes to those parameters do not
' reach a form that is already open.
Imports WTrgP.BazaTenokSMCenArtProd

Partial Public Class ObrSMCenArtProdGen
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class attach to these controls' events; assigning a
    ''' new instance to such a field moves the handlers to the new object.
    ''' </summary>
    Private WithEvents txtIme1 As New OpstTextBox
    Private WithEvents cmdIstorNabC As New System.Windows.Forms.Button
    ''' <summary>
    ''' Declared without New, so it is Nothing until assigned, and its handlers only fire once an
    ''' instance is stored here; the same holds for txtSifra_LayOutX, txtSifArtTocenX and
    ''' lstPerCenCeni.
    ''' </summary>
    Private WithEvents txtArt As WTrgP.TugaSifra
    Private WithEvents cmdSetZgolX As New System.Windows.Forms.Button
    ''' <summary>
    ''' Both date boxes take OgranicuvanjaDatum.Nema, so the X from and to dates share the same
    ''' setting.
    ''' </summary>
    Private WithEvents txtXVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents txtXVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSifra_LayOutX As WTrgP.TugaSifra
    ''' <summary>
    ''' IIf evaluates both arguments and returns Object, which is converted to the parameter's type:
    ''' AlfaPodgrupa equal to "D" gives ImePaSifra, and any other value, including "d" or " D",
    ''' gives SifraPaIme.
    ''' </summary>
    Private WithEvents lstSifPodgX As New OpstTugaComboBox("Podgrupi", True, IIf(TekParam.AlfaPodgrupa = "D", OpstSifrovnik.KakovSifrovnikString.ImePaSifra, OpstSifrovnik.KakovSifrovnikString.SifraPaIme), False)
    Private WithEvents txtSifArtTocenX As WTrgP.TugaSifra
    Private WithEvents optAkciskiX As New OpstRadioButton
    Private WithEvents optRedovenX As New OpstRadioButton
    Private WithEvents optAnalizaX As New OpstRadioButton
    ''' <summary>
    ''' The four tab pages start with an empty first argument and TipoviEkrani.Obr.
    ''' </summary>
    Private WithEvents MojTabOtvAkc As New OpstEdenTabPage("", TipoviEkrani.Obr)
    Private WithEvents MojTabPoed As New OpstEdenTabPage("", TipoviEkrani.Obr)
    Private WithEvents MojTabAnaliza As New OpstEdenTabPage("", TipoviEkrani.Obr)
    Private WithEvents MojTabAkc As New OpstEdenTabPage("", TipoviEkrani.Obr)
    Private WithEvents cmdBrowse As New System.Windows.Forms.Button
    Private WithEvents lstPerCenCeni As WTrgP.NasLstEd

#End Region

#Region "Deklaracii"

    ''' <summary>
    ''' A Date field starts as Date.MinValue, not the current date, until something assigns it.
    ''' </summary>
    Private bDenesNaServerot As Date
    ''' <summary>
    ''' Read once, when the form instance is built, as in ObrSMCenArtProdTab: "D" adds the
    ''' group-change tab.
    ''' </summary>
    Private SmProdGrupna As String = TekParam.ZemiStr("SmProd_Grupna").Trim
    ''' <summary>
    ''' Field initialisers run while the object is constructed, after the base constructor and
    ''' before the rest of this class's constructor, so each of these three integers is fixed per
    ''' form instance.
    ''' </summary>
    Private DenAkcNabPred As Integer = TekParam.ZemiInt("denakc_nab_pred")
    Private DenAkcNabPo As Integer = TekParam.ZemiInt("denakc_nab_po")
    Private DenAkcNabPredDef As Integer = TekParam.ZemiInt("denakc_nab_pred_def")
    ''' <summary>
    ''' There are five separate operation fields (unsuffixed, W, Y, Z, OTV), so one set's operation
    ''' state does not overwrite another's.
    ''' </summary>
    Private bTekOperac As TekOperac
    Private bTekOperac_W As TekOperac
    Private bTekOperac_Y As TekOperac
    Private bTekOperac_Z As TekOperac
    Private bTekOperac_OTV As TekOperac
    ''' <summary>
    ''' Both change flags start False; nothing here links bImaPromena to bDaliImaPromena, so each
    ''' keeps its own value.
    ''' </summary>
    Private bImaPromena As Boolean
    Private bBeseGlava As BazaTenokSMCenArtProd.SMCenArtProdGlava
    Private bDaliMozeEdit As Boolean
    Private bDaliImaPromena As Boolean
    ''' <summary>
    ''' A Color structure defaults to Color.Empty until assigned.
    ''' </summary>
    Private BojaEdit As Color
    ''' <summary>
    ''' The three grid-active flags all start False.
    ''' </summary>
    Private bGridAktivenCenDob As Boolean
    Private bGridAktivenY As Boolean
    Private bGridAktivenX As Boolean
    ''' <summary>
    ''' A single ErrorProvider instance is created with the form.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxTek As New System.Windows.Forms.GroupBox
    Private grboxUslovi As New System.Windows.Forms.GroupBox
    Private grboxOsnX As New System.Windows.Forms.GroupBox
    Private grboxOptX As New System.Windows.Forms.GroupBox

    Private lblSifArtTocenX As New System.Windows.Forms.Label

    Private lblImeArtTocenX As New System.Windows.Forms.Label

    Private lblSifPodgX As New System.Windows.Forms.Label
    Private lblSifra_LayOutX As New System.Windows.Forms.Label
    Private lblImeLayOutX As New System.Windows.Forms.Label

    Private lblXVaziOd As New System.Windows.Forms.Label
    Private lblXVaziDo As New System.Windows.Forms.Label
    Private lblSetZgolX As New System.Windows.Forms.Label
    Private txtSetZgolX As New NumTextBox
    Private lblSetMarzaX As New System.Windows.Forms.Label
    Private txtSetMarzaX As New NumTextBox

    Private txtImeArtX As New OpstTextBox
    Private txtProcOsnX As New NumTextBox

    Private lblXIdAkcCen As New System.Windows.Forms.Label
    Private lblXImeAkcCen As New System.Windows.Forms.Label
    Private txtXImeAkcCen As New OpstTextBox


    ''' <summary>
    ''' These Decimal fields start at 0 until assigned, so any arithmetic on them before then works
    ''' with zero.
    ''' </summary>
    Private bBeseZgolProcX As Decimal
    Private bBeseNabRX As Decimal
    Private bBeseMarzaX As Decimal
    Private bBeseCenaRX As Decimal
    Private grWboxOsn As New System.Windows.Forms.GroupBox
    Private bTekCen_SifArt_Org_W As String
    Private bTekCen_ID_Org_W As Integer
    Private bTekCenVerif As Boolean 'Dali tekovnata cena e potvrdena
    ''' <summary>
    ''' An array field with no initialiser is Nothing, not an empty array, until assigned, so
    ''' reading its length before then throws.
    ''' </summary>
    Private acSmCenArtPr_Org_W() As BazaTenokSMCenArtProd.SmCenArtPr_Org
    Private lblWArt As New System.Windows.Forms.Label
    Private lblWImeArt As New System.Windows.Forms.Label

    Private lblIdAkcCen_W As New System.Windows.Forms.Label
    Private lbltxtIDAkcCen_W As New System.Windows.Forms.Label
    Private lblImeAkcCen_W As New System.Windows.Forms.Label

    Private lblWTekNabCena As New System.Windows.Forms.Label
    Private lbltxtWTekNabCena As New System.Windows.Forms.Label
    Private lblWTekProdCena As New System.Windows.Forms.Label
    Private lbltxtWTekProdCena As New System.Windows.Forms.Label
    Private lblWTekMarzaProc As New System.Windows.Forms.Label
    Private lbltxtWTekMarzaProc As New System.Windows.Forms.Label
    Private lblWZemiVaznost As New System.Windows.Forms.Label
    Private lblTekOperac_W As New System.Windows.Forms.Label
    Private lblWVaziOd As New System.Windows.Forms.Label
    Private lblWVaziDo As New System.Windows.Forms.Label
    Private lblWNovaCenaProd As New System.Windows.Forms.Label
    Private lblWNovaMarzaProc As New System.Windows.Forms.Label
    Private lblWTekSost As New System.Windows.Forms.Label
    Private lbltxtWTekSost As New System.Windows.Forms.Label


    ''' <summary>
    ''' Starts at 0, like the X-set Decimal fields above.
    ''' </summary>
    Private bBeseProcMarza_W As Decimal
    Private lblYIdAkcCen As New System.Windows.Forms.Label
    Private lblYImeAkcCen As New System.Windows.Forms.Label
    Private lbltxtYImeAkcCen As New System.Windows.Forms.Label
    Private lblYVaziOd As New System.Windows.Forms.Label
    Private lblYVaziDo As New System.Windows.Forms.Label
    Private lblYDefDatNabC As New System.Windows.Forms.Label
    Private lblYOdberiAkcCen As New System.Windows.Forms.Label
    Private txtYImeArt As New OpstTextBox
    ''' <summary>
    ''' Starts as Date.MinValue, the same as bDenesNaServerot.
    ''' </summary>
    Private bBeseYDatumNabC As Date
    Private txtYTekCena As New NumTextBox
    Private txtYTekNabCena As New NumTextBox
    Private txtYMarzaSoAkc As New NumTextBox
    Private txtYId1 As New OpstTextBox
    Private txtSifArtOrigY As New OpstTextBox
    Private txtProcOsnY As New NumTextBox
    ''' <summary>
    ''' String fields without an initialiser are Nothing, not "", so comparing with = "" is True in
    ''' Visual Basic but calling an instance method such as Trim throws.
    ''' </summary>
    Private bBeseY_Art As String
    Private bBeseNamalProc_Y As Decimal

    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private lblIDCen As New System.Windows.Forms.Label
    Private lblImeCen As New System.Windows.Forms.Label
    Private lblVaziOd As New System.Windows.Forms.Label
    Private lblVaziDo As New System.Windows.Forms.Label
    Private lblAkciski As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblTekOperac As New System.Windows.Forms.Label
    Private lblCenaProd As New System.Windows.Forms.Label
    Private lblRabat As New System.Windows.Forms.Label
    Private lblKask As New System.Windows.Forms.Label
    Private lblDodaj As New System.Windows.Forms.Label
    Private lblNaFakt As New System.Windows.Forms.Label
    Private lblAktivenStav As New System.Windows.Forms.Label
    Private lblCenID As New System.Windows.Forms.Label
    ''' <summary>
    ''' Nothing until assigned, with the same string rules as bBeseY_Art.
    ''' </summary>
    Private bSifraOdnadvor As String

    Private lblIdAkcCen_OTV As New System.Windows.Forms.Label
    Private lblImeAkcCen_OTV As New System.Windows.Forms.Label
    Private txtImeAkcCen_OTV As New OpstTextBox
    Private grboxTek_OTV As New System.Windows.Forms.GroupBox
    Private lblVaziOd_OTV As New System.Windows.Forms.Label
    Private lblVaziDo_OTV As New System.Windows.Forms.Label
    Private lblNovAkcCen_OTV As New System.Windows.Forms.Label
    Private lblEditAkcCen_OTV As New System.Windows.Forms.Label
    Private lblTekOperac_OTV As New System.Windows.Forms.Label


#End Region

    ''' <summary>
    ''' Stays Nothing unless something assigns a container.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class 'ObrSMCenArtProdGen
