' Sets up the form's code-lookup fields, disposes its designer components, and prepares its
' working parameters. Both constructors call the base with True and the given option, build the
' fields, then run CistNov, which sets the mask type and fixed org-unit and document codes from
' configuration. The second constructor also stores an org unit, document type and number passed
' in by the caller. It then starts a timer whose single tick writes those values into the fields
' and sends three Enter keystrokes.
Imports WTrgP.dsIzv1
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Threading
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.ComponentModel
Imports System.Web.UI
Imports WTrgP.Logga
Imports WTrgP.Utils
Imports System.Object
Imports WTrgP.XMLParser
Imports System.Web.Mail
Imports System.Math
Imports WTrgP.CenBaza
Imports WTrgP.wdns2
Imports System.Data.SqlClient.SqlConnection

Partial Public Class MaskDokr
    Inherits MaskOpst
    ''' <summary>
    ''' Designer components are released only when disposing is True, but the base Dispose is always
    ''' called.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtSifra_oe = New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
        Me.txtSifra_dok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
        Me.txtSifra_prim = New TugaSifra("OrgEd", 3, lblImePrima, GreskaProv)
        Me.txtSifra_kup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
        Me.txtSifKlient = New TugaSifra("Klienti", 6, lblImeKlient, GreskaProv)
        Me.txtNivo = New TugaSifra("Nivo", 3, lblImeNivo, True, GreskaProv, True)
        Me.txtSifra_Pat = New TugaSifra("Patnici", 4, lblImePat, GreskaProv)
        Me.txtKojaSmetka = New TugaSifra("BankSmetki", 1, lblKojaSmetkaOpis, True, GreskaProv, True)
        Me.txtKto = New TugaSifra("Anal", 10, lblImeKto, Nothing)
        Me.txtPrev = New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
        Me.txtProekt = New TugaSifra("Proekt", 6, lblImeBrProekt, Nothing)
        Me.txtMest = New TugaSifra("ProdMest", 6, lblImeMest, Nothing, True)
        Me.txtSpremac = New TugaSifra("Spremac", lblOpisSpremac, Nothing, True)
        Me.txtSifMas = New TugaSifra("Masini", lblImeMas, GreskaProv, True)
        '
        'MaskDokr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDokr"

    End Sub

#Region " VbWin Code     "
#Region " VbWin Variables     "
    Dim bPmalDok As String = ""
    Dim bDefPecFisc As String = ""

    Public Sub New(ByVal LokObj As BazaDokr, ByVal AktMoznost As String, ByVal PodTip As TipoviMaskaDokr)
        'This call is required by the Windows Form Designer.
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()

        CistNov(LokObj, PodTip)


    End Sub

    Public Sub New(ByVal LokObj As BazaDokr, ByVal AktMoznost As String, ByVal PodTip As TipoviMaskaDokr, ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wPovikanOdForm As System.Windows.Forms.Form)
        'This call is required by the Windows Form Designer.
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()

        CistNov(LokObj, PodTip)

        bOdnadvorSifOe = wSifOe
        bOdnadvorSifDok = wSifDok
        bOdnadvorBrDok = wBrDok
        bPovikanOdForm = wPovikanOdForm

        ' A Windows Forms timer ticks on the UI message loop, so the stored values are applied
        ' only after construction finishes and the form is processing messages.
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
    End Sub

    Private Sub CistNov(ByVal LokObj As BazaDokr, ByVal PodTip As TipoviMaskaDokr)
        If InicParamOdKonfig() = False Then
        End If

        If TekParam.VrziMagcPriem = "D" Then PodigniClenoviGrupaVrziMagcPriem() 'zosto imajki ja ova vo load ne go zema magacinot pri priem

        bTipMaska = PodTip

        ' Only the first matching mask type applies. For example, IzlFriFix with an empty
        ' SpecFixOrg gives bFixOe "1", bFixDok "1" and FaktSamoPoNar "D". Types not listed leave
        ' the fixed codes unchanged.
        If bTipMaska = TipoviMaskaDokr.NaMalo Then
            NajdiParamNaMalo()
        ElseIf bTipMaska = TipoviMaskaDokr.IzlFriFix Then
            bFixOe = SpecFixOrg
            If bFixOe = "" Then bFixOe = "1"
            bFixDok = "1"
            FaktSamoPoNar = "D"
        ElseIf bTipMaska = TipoviMaskaDokr.FixDrgFri Then
            bFixOe = SpecFixOrg
            If bFixOe = "" Then bFixOe = "1"
            bFixDok = "3"
        ElseIf bTipMaska = TipoviMaskaDokr.VlzFri Then
            bFixOe = SpecFixOrg
            If bFixOe = "" Then bFixOe = "1"
            bFixDok = "2"
        ElseIf bTipMaska = TipoviMaskaDokr.Prodavnica Then
            ' A fixed org unit for Prodavnica is set only when the configured restriction is not
            ' blank after trimming.
            If OgraniciSamoNaOrgedVns.Trim() <> "" Then
                bFixOe = OgraniciSamoNaOrgedVns.Trim()  'treba da e = 2
                If bFixOe = "" Then bFixOe = "999" 'da napravi dal za org ed da udrii bidejki ovo zavisi od konfiguraciski
            End If
        End If
        NajdiDrugiParam()
        MojDokr = LokObj       'MyBase.?
        ' This is read after the branch, so IzlFriFix's forced "D" becomes the default too.
        bDefSamoPoNar = FaktSamoPoNar
        ' A configured "K" is split into PakuvMaska "D" plus PakuvOpc "K".
        If PakuvMaska = "K" Then PakuvMaska = "D" : PakuvOpc = "K"
    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is disabled first, so the fill runs once. Any exception while filling is
        ' swallowed.
        bTimer.Enabled = False
        Try
            txtSifra_oe.Text = bOdnadvorSifOe
            txtSifra_dok.Text = bOdnadvorSifDok
            txtBroj_dok.Text = bOdnadvorBrDok
            ' The keystrokes go to whichever control has focus at that moment.
            System.Windows.Forms.SendKeys.Send(vbCr & vbCr & vbCr)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub NajdiParamNaMalo()
        ' The org-unit and document parameters are stored as text. Pmal_fixc is kept as ZemiInt
        ' returns it.
        bPmalOe = TekParam.ZemiInt("Pmal_oe").ToString
        bPmalDok = TekParam.ZemiInt("Pmal_dok").ToString
        bPmalKomint = TekParam.ZemiStr("Pmal_komint")
        bPmalFixc = TekParam.ZemiInt("Pmal_fixc")
    End Sub

#End Region
#End Region

End Class
