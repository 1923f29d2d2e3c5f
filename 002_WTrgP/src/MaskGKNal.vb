' A form class built on MaskOpst that works on a BazaGKNal object. It declares its input boxes,
' lists, link labels and buttons as WithEvents fields, so handlers elsewhere in the class can bind
' with Handles, and keeps plain fields for working state. Both constructors hand the same
' BazaGKNal to the base and keep a typed reference in MojGKNal. The five-argument constructor also
' stores a type and number from the caller and starts bTimer. Its Tick handler types them into
' txtSifNal and txtBrNal in turn, moving focus so the form's own validation loads the record as
' with manual entry.
Partial Public Class MaskGKNal
    Inherits MaskOpst

    Private WithEvents cmdVmetniRed As System.Windows.Forms.Button
    Private WithEvents txtRok As Global.WTrgP.NumTextBox
    Private WithEvents txtDatDok As Global.WTrgP.OpstTextDatum
    Private WithEvents txtDatum As Global.WTrgP.DatumTextBox
    Private WithEvents txtKto As TugaSifra
    Private WithEvents txtSifNal As TugaSifra
    ''' <summary>
    ''' WithEvents, so assigning it in the constructor attaches any Handles MojGKNal handlers in
    ''' this class; it references the same object the base class receives.
    ''' </summary>
    Private WithEvents MojGKNal As BazaGKNal
    Private WithEvents txtGStID As Global.WTrgP.OpstTextBox
    Private WithEvents IznZaZatv As Global.WTrgP.NumTextBox
    Private WithEvents IznNeZatv As Global.WTrgP.OpstTextBox
    Private WithEvents IznDok As Global.WTrgP.OpstTextBox
    Private WithEvents DatDok As Global.WTrgP.OpstTextBox
    Private WithEvents txtOpis As Global.WTrgP.OpstTextBox
    Private WithEvents BrDok As Global.WTrgP.OpstTextBox
    Private WithEvents CtrlOk As Global.WTrgP.OpstTextBox
    ''' <summary>
    ''' Created only by the five-argument constructor; with the other constructor it stays Nothing,
    ''' so bTimer_Tick is never wired and never runs.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents txtImeKup As Global.WTrgP.OpstTextBox
    Private WithEvents lstStavki As Global.WTrgP.NasLstEd
    Private WithEvents txtSifraDiv As TugaSifra
    Private WithEvents txtKurs As Global.WTrgP.NumTextBox
    Private WithEvents txtSifPat As TugaSifra
    Private WithEvents txtSifraOE As TugaSifra
    Private WithEvents txtAnID As OpstTextBox
    Private WithEvents txtOdAvt As Global.WTrgP.OpstTextBox
    Private WithEvents txtOdiNaRed As NumTextBox
    Private WithEvents cmdKrNalog As System.Windows.Forms.Button
    Private WithEvents cmdPocNalog As System.Windows.Forms.Button
    Private WithEvents txtDolziDev As Global.WTrgP.NumTextBox
    Private WithEvents txtSifraKup As TugaSifra
    Private WithEvents txtDolzi As Global.WTrgP.NumTextBox
    Private WithEvents txtSostSt As OpstTextBox
    Private WithEvents txtBrNal As Global.WTrgP.NumTextBox
    Private WithEvents txtDanok2 As Global.WTrgP.NumTextBox
    Private WithEvents txtDanok1 As Global.WTrgP.NumTextBox
    Private WithEvents txtPobarDev As Global.WTrgP.NumTextBox
    Private WithEvents txtFinKluc As Global.WTrgP.OpstTextBox
    Private WithEvents txtKojaVal As Global.WTrgP.OpstTextBox
    Private WithEvents txtFinElem As Global.WTrgP.OpstTextBox
    Private WithEvents txtDanokNeOdb As Global.WTrgP.NumTextBox
    Private WithEvents lstStZatv As Global.WTrgP.NasLstEd
    Private WithEvents lblPecFisc2 As System.Windows.Forms.LinkLabel
    Private WithEvents lblPecFisc As System.Windows.Forms.LinkLabel
    Private WithEvents lblPrikIOS As System.Windows.Forms.LinkLabel
    Private WithEvents lblPrikSaldoZaKonto As System.Windows.Forms.LinkLabel
    Private WithEvents txtBrDok As Global.WTrgP.OpstTextBox
    Private WithEvents lblPrikKartica As System.Windows.Forms.LinkLabel
    Private WithEvents txtPobar As Global.WTrgP.NumTextBox
    Private WithEvents lblPrikSintNalog As System.Windows.Forms.LinkLabel
    Private WithEvents lblPrikCelNalog As System.Windows.Forms.LinkLabel
    Private WithEvents lblPrikAnalNalog As System.Windows.Forms.LinkLabel
    Private WithEvents txtDivB As Global.WTrgP.OpstTextBox

    ''' <summary>
    ''' Shared fields: one value for every instance of this form, not one per instance.
    ''' </summary>
    Private Shared ProcDDV1 As Decimal = 18
    Private Shared ProcDDV2 As Decimal = 5

    Private bZafatNalog As ZafatNalog

    Private MojDefOe As String
    Private GlkNalogF11 As String
    Private PorakaCekajLokalna As JaviPor
    Private bKreiranNalogot As Boolean

    Private MojGstavUI() As GStavUI

    Dim SirinaForma As Integer
    Dim ZgolSirDev As Integer

    ''' <summary>
    ''' A compile-time constant, unlike SirinaForma, which is a per-instance variable.
    ''' </summary>
    Private Const VisinaForma As Integer = 610

    Dim GreskaProv As ErrorProvider
    Dim bGridAktiven As Boolean
    Dim bGridZAktiven As Boolean

    Dim bIznosFormat As String
    Dim bRokFormat As String
    Dim bKursFormat As String
    Dim bSumaDolzi As Decimal
    Dim bSumaPobar As Decimal
    Dim bImaseIznos As Boolean
    Dim bBeseOpis As String
    Dim bBeseDatDok As Date
    Dim bBeseBrDok As String
    Dim bBeseKto As String
    Dim bBeseRok As Decimal
    Dim bBeseDolzi As Decimal
    Dim bBesePobar As Decimal
    Dim bBeseKup As String
    Dim bBeseOe As String
    Dim bBeseDiv As String
    Dim bBesePat As String
    Dim bBeseKurs As Decimal
    Dim bBeseDolziDev As Decimal
    Dim bBesePobarDev As Decimal
    Dim bBeseDanok1 As Decimal
    Dim bBeseDanok2 As Decimal
    Dim bBeseKojaVal As String

    Dim bDaliKupuv As String
    Dim bDaliOrg As String
    Dim bDaliDev As String

    Dim bDanMaskKto As String

    Dim bDetalDiv As String
    Dim bDevZatvDen As String

    Dim bSoTrosok As String

    Dim bDaliVidTros As String
    Dim bDaliRazniTros As String

    Dim lblSifNal As Label
    Dim lblImeNal As Label
    Dim lblBrNal As Label
    Dim lblDatum As Label
    Dim grboxOsn As GroupBox
    Dim txtImeKto As Label
    Dim txtImeOE As Label
    Dim lblImeDiv As Label
    Dim lblImePat As Label
    Dim lblImeKto As Label
    Dim lblImeOE As Label
    Dim lblImeKup As Label
    Dim lbltxtImeKup As Label
    Dim lblImeDivGore As Label
    Dim lblDevIznos As Label
    Dim lbltxtDevIznos As Label
    Dim lblDolzi As Label
    Dim lblPobar As Label
    Dim lblZDolzi As Label
    Dim lblZPobar As Label
    Dim lblImeSaldoD As Label
    Dim lblImeSaldoP As Label
    Dim lblSaldoD As Label
    Dim lblSaldoP As Label
    Dim grboxDodStavki As GroupBox

    Dim decVkIznStav As Decimal
    Dim decPrethSost As Decimal

    Dim PrethIznDok As Decimal
    Dim bPoNovoZatv() As FinZatv
    Dim DatDosp As OpstTextBox
    Dim txtSifDivZatv As OpstTextBox
    Dim lblONeZatvIzn As Label
    Dim lblNeZatvIzn As Label
    Dim lblZbirStavki As Label

    Dim bGledajStavki As Boolean
    Dim bNacrtanZ As Boolean
    Dim bBeseDatum As Date

    Dim bPoslOpis As String
    Dim bPoslOrg As String

    Dim lblOdiNaRed As System.Windows.Forms.Label

    Dim GlkDanMaska As String
    Dim GlkPopolniRed As String
    Dim GlkDevKoloni As String
    Dim GlkPreduprMesGod As String
    Dim GlkSekogasBrDok As String
    Dim bZaokrDevVoDen As Integer

    Dim StaviPatVoDokKup As String
    Dim bProcOdobr As Decimal

    Dim bDaliDivizii As String
    Dim bAnalZatvFinEdnaOE() As String

    Dim bGlkDaliPat As String

    Dim bFiscOdKtoPobar As String
    Dim bDivizSpecGrid As String

    Dim bacSiteDiv() As BazaDivizii.DivizStr
    Dim bGlkOdmaKupKontr As String
    Dim bProvBrojDokGLK As String

    Dim bGLKPredlKurs As String

    Dim bOdnadvorTipNal As String
    Dim bOdnadvorBrNal As String

    Dim bPovikanOdForm As Form

    Dim bBeseDanokNeOdb As Decimal

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New(ByVal LokObj As BazaGKNal, ByVal AktMoznost As String)
        ' The base constructor runs before MojGKNal is assigned, so any code it triggers that
        ' reads MojGKNal sees Nothing.
        MyBase.New(LokObj, True, AktMoznost)
        MojGKNal = LokObj
    End Sub

    ''' <summary>
    ''' Nalogot wTipNal/wBrojNal se otvora od druga forma: bTimer go vnesuva otkako ovaa forma ke
    ''' se pokaze.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaGKNal, ByVal AktMoznost As String, ByVal wTipNal As String, ByVal wBrojNal As String, ByVal wPovikanOdForm As Form)
        ' Chaining first means the base setup and the MojGKNal assignment are done before the
        ' external values and the timer are set.
        Me.New(LokObj, AktMoznost)
        bOdnadvorTipNal = wTipNal
        bOdnadvorBrNal = wBrojNal
        bPovikanOdForm = wPovikanOdForm
        ' A Windows Forms timer raises Tick on the UI thread through the message loop, so no tick
        ' arrives until the loop runs; this lets the form finish showing first and keeps control
        ' access on the UI thread.
        bTimer = New System.Windows.Forms.Timer
        ' In the usual case, the type is entered at about 300 ms and the number at about 600 ms
        ' after the loop starts.
        bTimer.Interval = 300
        bTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Po otvoranjeto, vo dva cekora od po okolu 300 ms: prvo go vpisuva vidot na nalogot i odi na
    ''' slednoto pole kako so Enter (Validated na vidot go brise brojot), pa go vpisuva brojot i
    ''' odi ponatamu, taka sto nalogot se podiga kako da go vnel korisnikot. Fokusot se pomestuva
    ''' so SelectNextControl, a ne so SendKeys, koj pod Mono bez menadzer na prozorci ne stiga do
    ''' formata.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        Try
            ' Both sides are trimmed, so padding differences do not count as a mismatch; if the
            ' type is already present, the first tick goes straight to the number. A Nothing
            ' bOdnadvorTipNal raises an exception here and ends in the Catch.
            If txtSifNal.Text.Trim <> bOdnadvorTipNal.Trim Then
                txtSifNal.Text = bOdnadvorTipNal
                ' Arguments: forward, tab stops only, include nested controls, wrap around.
                ' Leaving txtSifNal this way fires its validation as Enter would. If the box's
                ' text still differs from the requested type afterwards, the next tick enters it
                ' again, so this branch repeats until they match.
                SelectNextControl(txtSifNal, True, True, True, True)
            Else
                ' The timer is stopped before the number is written, so the number is entered only
                ' once, and an exception in the next two lines cannot leave the timer running.
                bTimer.Enabled = False
                txtBrNal.Text = bOdnadvorBrNal
                ' Leaving txtBrNal runs its validation, so the number goes through the same path
                ' as typed input.
                SelectNextControl(txtBrNal, True, True, True, True)
            End If
        Catch ex As System.Exception
            ' Any failure stops the timer, so a bad value is not retried every 300 ms; the
            ' exception is swallowed and the form stays as it is.
            bTimer.Enabled = False
        End Try
    End Sub
End Class
