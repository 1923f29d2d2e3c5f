' Builds a form that collects filters (OrgEd code or OrgEd group, document code, document-number
' and date ranges, receiving OrgEd, customer, optional alternative book code, closing flag) and
' passes them to the shared AzurDokumenti. AzurDokumenti runs Proverki, loads OrgEd rows and
' current DDV rates through OdrPodZaOE, then fills the Nalozi array through OdrSifNal. It then
' either calls AzurDok directly or goes through PustajSoKontrola. PustajSoKontrola calls AzurDok
' once per OrgEd code and per order, and only for pairs that SrvKonfObj allows. TekstPoraki is
' passed down through every call for messages.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class obrKniz
    Inherits WTrgP.ObrOpst

    Private WithEvents txtOEPrima As TugaSifra
    Private WithEvents chIParalDok As WTrgP.OpstCheckBox
    Private WithEvents txtDatDo As WTrgP.DatumTextBox
    Private WithEvents txtDatOd As WTrgP.DatumTextBox
    Private WithEvents txtBrDokOd As WTrgP.NumTextBox
    Private WithEvents txtBrDokDo As WTrgP.NumTextBox
    Private WithEvents lstAltKniz As WTrgP.OpstSifComboBox


    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtSifDok As WTrgP.TugaSifra
    Private WithEvents txtBrNal As WTrgP.NumTextBox
    Private WithEvents txtKup As WTrgP.TugaSifra
    Private WithEvents txtGrOrgEd As WTrgP.TugaSifra

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Field initializers run before the constructor body, so the parameter is read and split on
    ''' commas once per form instance. The resulting array is passed unchanged through AzurDokumenti
    ''' to AzurDok.
    ''' </summary>
    Private KonsVlezDok As String = TekParam.ZemiStr("kons_vlez_dok")
    Public acKonsVlezDok As String() = KonsVlezDok.Split(",")


    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private lblGrOrgEd As New System.Windows.Forms.Label
    Private lblImeGrOrgEd As New System.Windows.Forms.Label
    Private lblOEPrima As New System.Windows.Forms.Label
    Private lblImeOEPrima As New System.Windows.Forms.Label
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblIParalDok As New System.Windows.Forms.Label
    Private lblBrDokOd As New System.Windows.Forms.Label
    Private lblDatOd As New System.Windows.Forms.Label

    Private lblPrazen, lblBrNal, lblZatvNal As New System.Windows.Forms.Label
    Private chZatvNal As WTrgP.OpstCheckBox
    Private lblKup, lblImeKup As New System.Windows.Forms.Label

    Dim iGreska As Integer
    Private lblAltKniz As New System.Windows.Forms.Label

    ''' <summary>
    ''' Fallback DDV rates. They are Shared, so a rate read by OdrPodZaOE stays in place for every
    ''' later call from any instance until the next successful read.
    ''' </summary>
    Private Shared ProcDDV1 As Decimal = 18
    Private Shared ProcDDV2 As Decimal = 5

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' All input controls are created before InitializeComponent and before the base class draws
    ''' the screen in NacrtajEkran. Each TugaSifra gets its name label, so the label must exist
    ''' first, which is why the labels are field initializers.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
        txtGrOrgEd = New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)
        txtOEPrima = New TugaSifra("OrgEd", 3, lblImeOEPrima, GreskaProv, True)
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
        chIParalDok = New OpstCheckBox
        Me.txtBrDokOd = New WTrgP.NumTextBox(True)
        Me.txtBrDokDo = New WTrgP.NumTextBox(True)
        Me.txtDatOd = New WTrgP.DatumTextBox()
        Me.txtDatDo = New WTrgP.DatumTextBox()
        txtBrNal = New NumTextBox(True)
        chZatvNal = New OpstCheckBox
        txtKup = New TugaSifra("Komint", 6, lblImeKup, Nothing, True)

        lstAltKniz = New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' This form offers no additional options to the base class.
    ''' </summary>
    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    ''' <summary>
    ''' Lays out the left panel field by field in on-screen order. The "to" boxes for the document
    ''' number and the date are placed right of the matching "from" box and share its label.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-azurdok", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)

        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)

        DodPoleMe("prazen", 10, lblIParalDok, chIParalDok)

        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)

        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)

        DodPoleOpisMe("m-SifPrima", 3, lblOEPrima, txtOEPrima, lblImeOEPrima, 10)
        DodPoleOpisMe("m-komint", 6, lblKup, txtKup, lblImeKup, 15)

        DodLabelaMe("prazen", lblPrazen)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        ' The alternative book selector exists only when AvtAltKniz is "D". Its label is shrunk by
        ' 50 and moved left by 40, and the combo is then placed 2 pixels right of the label's new
        ' right edge.
        If TekParam.AvtAltKniz = "D" Then
            DodPoleMeDesno("sema", 12, lblAltKniz, lstAltKniz)
            lblAltKniz.Width -= 50
            lblAltKniz.Left -= 40
            lstAltKniz.Left = lblAltKniz.Left + lblAltKniz.Width + 2
        End If

        DodPoleMe("m-zatvnalog", 1, lblZatvNal, chZatvNal)

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    ''' <summary>
    ''' Runs after the layout. It extends the shared labels with the "from - to" texts and sets the
    ''' default filter values.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        chIParalDok.Width += 140
        chIParalDok.Text = resTek.GetStrRob("m-iparaldokkn")
        ' With the checkbox hidden, IzvrsiObrabotka takes the Else branch and sets the parallel
        ' flag to True.
        chIParalDok.Visible = False

        lblBrDokOd.Text = lblBrDokOd.Text & " " & _
                            resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        TekstPoraki.Top += 70
        TekstPoraki.Height -= 20
        ' The order number is read-only here. It only reaches AzurDokumenti, where Proverki and
        ' OdrSifNal use it.
        txtBrNal.ReadOnly = True

        lblDatOd.Text = lblDatOd.Text & " " & _
                            resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        ' Default range is from the first day of the current year through yesterday. The "01/01/"
        ' string gives the first of January whether day or month is parsed first.
        txtDatOd.Value = Convert.ToDateTime("01/01/" & Convert.ToString(Year(Today)))
        txtDatDo.Value = Today.AddDays(-1)

        chZatvNal.Text = resTek.GetStrRob("m-zatvnalog")

        Me.ActiveControl = Me.txtOrgEd
        Me.Width = Me.Width + 80

    End Sub

    ''' <summary>
    ''' The returned height is passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 570
    End Function

    ''' <summary>
    ''' Turns the screen values into arguments for AzurDokumenti. It makes one call per OrgEd code
    ''' in the selected group, or a single call with txtOrgEd when no group is entered. PostAnID is
    ''' always passed as 0.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Dim sigIParal As Boolean
        Dim imeovojobj As String = txtOEPrima.Text.Trim
        Dim ZatvaranjeNaLogot As Boolean = False
        Dim AltKnigSifra As String

        Dim AEArr() As String
        Dim greski As Greski

        Dim i, iMaxIndex As Integer
        sigIParal = False

        If Me.chZatvNal.Checked = True Then
            ZatvaranjeNaLogot = True
        End If

        AltKnigSifra = ""
        ' The alternative book code is sent only when the feature is on and a document code is
        ' entered. Otherwise an empty string goes to AzurDokumenti.
        If TekParam.AvtAltKniz = "D" Then
            If Not txtSifDok.Text.Trim = "" Then
                ' АКО ПРАЗЕН СИФ ДОК НЕ ЗЕМИ АКТ СИФ-КНИГ , И НЕ ПРАКАЈ АКТ СИФ-КНИТ НА АЗУРДОК АКО СИФ ДОК Е ПРАЗЕН ( FOR 'нова лиценца')
                AltKnigSifra = lstAltKniz.SelektiranaSifra().Trim
                AltKnigSifra = Konv.ObjVoStr(AltKnigSifra).Trim
            End If
        End If

        ' The parallel flag is True when the checkbox is hidden, when it is checked, or when no
        ' document code is entered.
        If chIParalDok.Visible Then
            If chIParalDok.Checked Then
                sigIParal = True
            End If
        Else
            sigIParal = True
        End If

        If txtSifDok.Text = "" Then
            sigIParal = True
        End If

        ' A single number becomes a one-document range: "from" 125 with an empty "to" becomes 125
        ' to 125.
        If Konv.TxtVoInt(txtBrDokOd.Text) > 0 And Konv.TxtVoInt(txtBrDokDo.Text) = 0 Then
            txtBrDokDo.Text = txtBrDokOd.Text
        End If

        If Not txtGrOrgEd.Text = "" Then

            Dim GrOrg As New BazaGrOrg
            ' If Podigni fails, iMaxIndex stays -1 and the loop below runs zero times, so nothing
            ' is processed for the group.
            iMaxIndex = -1

            If GrOrg.Podigni(txtGrOrgEd.Text _
                                , PodigniOpcii.Postoecki _
                                , greski) Then

                ' The ReDim allocation is replaced at once by the assignment, so AEArr ends up
                ' referring to the group's own OrgEdinici array.
                iMaxIndex = UBound(GrOrg.OrgEdinici)
                ReDim AEArr(iMaxIndex)
                AEArr = GrOrg.OrgEdinici

            End If

            For i = 0 To iMaxIndex

                '----------------------------------------------
                AzurDokumenti(AEArr(i), txtSifDok.Text _
                                   , txtBrDokOd.Text, txtBrDokDo.Text _
                                   , txtDatOd.Value, txtDatDo.Value _
                                   , txtBrNal.Text, TekstPoraki, acKonsVlezDok _
                                   , imeovojobj, sigIParal, ZatvaranjeNaLogot _
                                   , 0, txtKup.Text.Trim, AltKnigSifra)

            Next i

        Else

            '----------------------------------------------

            AzurDokumenti(txtOrgEd.Text, txtSifDok.Text _
                               , txtBrDokOd.Text, txtBrDokDo.Text _
                               , txtDatOd.Value, txtDatDo.Value _
                               , txtBrNal.Text, TekstPoraki, acKonsVlezDok _
                               , imeovojobj, sigIParal, ZatvaranjeNaLogot _
                               , 0, txtKup.Text.Trim, AltKnigSifra)
        End If

    End Sub

    ''' <summary>
    ''' Returns False only when Proverki or OdrSifNal rejects the input. Otherwise it returns True
    ''' whatever AzurDok does. OdrPodZaOE runs first so that the OrgEd data and DDV rates are loaded
    ''' before any order is processed.
    ''' </summary>
    Public Shared Function AzurDokumenti(ByVal SifOrgEd As String, _
                                         ByVal SifDok As String, _
                                         ByVal BrDokOd As String, _
                                         ByVal BrDokDo As String, _
                                         ByVal DatumOd As Date, _
                                         ByVal DatumDo As Date, _
                                         ByVal BrNalog As String, _
                                         ByVal txtZaPoraki As OpstTextBox, _
                                         ByVal wacKonsVlezDok() As String, _
                                         ByVal SifOEPrima As String, _
                                         ByVal bAzurIParal As Boolean, _
                                         ByVal bZatvNal As Boolean, _
                                         ByVal PostAnID As Integer, _
                                         ByVal Kup As String, _
                                         ByVal wGrDokAlt As String) As Boolean

        wGrDokAlt = Konv.ObjVoStr(wGrDokAlt).Trim
        Dim imeovaastanica As String = ""

        ' Any failure to read the station name is swallowed, leaving it empty.
        Try : imeovaastanica = Zemi.ZemiKonfig("ImeOvaaStanica").Trim
        Catch Ex As System.Exception
        End Try


        If Not Proverki(BrNalog) Then
            Return False
        End If

        'Дали сите потребни постапки се започнати
        Dim SAvtKont() As AvtKontOE
        Dim MatDok() As MatDokumenti
        Dim Nalozi() As Knizi
        Dim SCenK() As ZaOrgEd

        OdrPodZaOE(SCenK)
        If Not OdrSifNal(Nalozi, SifDok, BrNalog, txtZaPoraki, SAvtKont, SifOrgEd, wGrDokAlt) Then
            Return False
        End If

        ' AzurDok is called directly, with no configuration check, only when both the object name
        ' and the station name are empty. Otherwise PustajSoKontrola applies the per-OrgEd
        ' configuration.
        If TekParam.ImeOvojObj.Trim = "" AndAlso imeovaastanica = "" Then
            AzurDok(Nalozi, MatDok, txtZaPoraki, SifOrgEd, BrDokOd, BrDokDo, DatumOd, DatumDo, SCenK, SAvtKont, _
                    wacKonsVlezDok, SifOEPrima, bAzurIParal, bZatvNal, imeovaastanica, PostAnID, Kup, wGrDokAlt)
        Else
            PustajSoKontrola(Nalozi, MatDok, txtZaPoraki, SifOrgEd, BrDokOd, BrDokDo, _
                     DatumOd, DatumDo, SCenK, SAvtKont, wacKonsVlezDok, SifOEPrima, bAzurIParal, bZatvNal, imeovaastanica, PostAnID, _
                     Kup, wGrDokAlt)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Expands an empty SifOrgEd into every OrgEd row with OrgDaliFin = 'D'. For each OrgEd code
    ''' and each order in Nalozi, it calls AzurDok with a one-element order array, but only when
    ''' SrvKonfObj finds a "DOKR" entry that permits it.
    ''' </summary>
    Private Overloads Shared Sub PustajSoKontrola(ByVal Nalozi() As Knizi, _
                                 ByVal MatDok() As MatDokumenti, _
                                 ByRef txtZaPor As OpstTextBox, _
                                 ByVal SifOrgEd As String, _
                                 ByRef BrDokOd As String, _
                                 ByRef BrDokDo As String, _
                                 ByRef DatOd As Date, _
                                 ByRef DatDo As Date, _
                                 ByRef PodZaOE() As ZaOrgEd, _
                                 ByRef SAvtKont() As AvtKontOE, _
                                 ByVal wacKonsVlezDok() As String, _
                                 ByVal SifOEPrima As String, _
                                 ByVal bAzurIParal As Boolean, _
                                 ByVal bZatvNal As Boolean, _
                                 ByVal ImeOvaaStanica As String, _
                                 ByVal PostAnID As Integer, _
                                 ByVal Kup As String, _
                                 ByVal wGrDokAlt As String)


        Dim cmd As New SqlCommand
        Dim reader As SqlDataReader
        Dim ichk As Integer
        Dim ImeOvojObj As String = TekParam.ImeOvojObj

        ' A non-empty station name replaces the object name when it is compared with the
        ' configured source.
        If ImeOvaaStanica <> "" Then ImeOvojObj = ImeOvaaStanica

        Dim NKD As SrvKonfObj.NasKonfDokObj
        Dim bNasI As Boolean

        Dim imaxi, ii As Integer
        Dim AOrgEd() As String
        Dim Ni() As Knizi

        ' Почнува процесот за азур на документи за новопоставените ОЕ, 

        If SifOrgEd <> "" Then
            imaxi = 0
            ReDim AOrgEd(imaxi)
            AOrgEd(0) = SifOrgEd
        Else
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT Sifra_OE FROM OrgEd WHERE OrgDaliFin = 'D'"
                reader = .ExecuteReader()
            End With

            ii = -1
            ' The array starts with 21 slots (0 to 20) and grows by 10 when full. The 22nd row (ii
            ' = 21) grows it to 31 slots. It is then trimmed to ii. With no rows, ii stays -1, the
            ' array becomes empty, and the outer loop does not run.
            imaxi = 20
            ReDim Preserve AOrgEd(imaxi)
            Do While reader.Read()
                ii = ii + 1
                If ii > imaxi Then
                    imaxi = imaxi + 10
                    ReDim Preserve AOrgEd(imaxi)
                End If
                AOrgEd(ii) = Convert.ToString(reader("Sifra_OE"))
            Loop

            reader.Close()
            imaxi = ii
            ReDim Preserve AOrgEd(imaxi)
        End If

        For ii = 0 To imaxi

            For ichk = 0 To UBound(Nalozi)
                bNasI = SrvKonfObj.NajdiOdKonfObj("DOKR", Konv.TxtVoInt(AOrgEd(ii)), Nalozi(ichk).iTipDok, Konv.TxtVoInt(SifOEPrima), NKD)
                If bNasI Then
                    ' An order is passed on when this object is the configured source and
                    ' Azur_Izvor is "D", or when another object is the source and Azur_Drug is
                    ' "D". A missing configuration entry skips the pair.
                    If (NKD.Izvor = ImeOvojObj AndAlso NKD.Azur_Izvor = "D") OrElse _
                       (NKD.Izvor <> ImeOvojObj AndAlso NKD.Azur_Drug = "D") Then
                        ReDim Ni(0)
                        Ni(0) = Nalozi(ichk)
                        AzurDok(Ni, MatDok, txtZaPor, AOrgEd(ii), BrDokOd, BrDokDo, DatOd, DatDo, PodZaOE, SAvtKont, wacKonsVlezDok, SifOEPrima, bAzurIParal, bZatvNal, ImeOvaaStanica, PostAnID, _
                              Kup, wGrDokAlt)
                    End If
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Fills PodZaOE with Sifra_OE, NabFIFO and Nabavni for each OrgEd row with OrgDaliFin = 'D',
    ''' using the shared connection cn. It then reads the DDV rates valid on the server's current
    ''' date.
    ''' </summary>
    Private Shared Sub OdrPodZaOE(ByRef PodZaOE() As ZaOrgEd)

        Dim cmd As New SqlCommand
        Dim reader As SqlDataReader

        Dim imaxOE As Integer = -1
        Dim icapOE As Integer = 50

        ' The array starts with 51 slots and grows by 20. It is trimmed to the row count after
        ' reading, and becomes empty when no row matches.
        ReDim PodZaOE(icapOE)

        With cmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT Sifra_OE, NabFIFO, Nabavni FROM OrgEd WHERE OrgDaliFin = 'D'"
            reader = .ExecuteReader()
        End With

        Do While reader.Read()
            imaxOE = imaxOE + 1
            If imaxOE > icapOE Then
                icapOE = icapOE + 20
                ReDim Preserve PodZaOE(icapOE)
            End If
            PodZaOE(imaxOE).Sifra_oe = Konv.ObjVoStr(reader("Sifra_OE"))
            PodZaOE(imaxOE).NabFIFO = Konv.ObjVoStr(reader("NabFIFO"))
            PodZaOE(imaxOE).Nabavni = Konv.ObjVoStr(reader("Nabavni"))
        Loop

        reader.Close()

        ReDim Preserve PodZaOE(imaxOE)

        With cmd
            .CommandText = "SELECT Stapka1, Stapka2 FROM DDVStapki WHERE getdate() >= datum_od and getdate() <= datum_do"
            reader = .ExecuteReader()
        End With

        ' Only the first matching rate row is used. If no row covers the current date, ProcDDV1
        ' and ProcDDV2 keep their previous values, which start at 18 and 5.
        If reader.Read() Then
            ProcDDV1 = Konv.ObjVoDec(reader("Stapka1"))
            ProcDDV2 = Konv.ObjVoDec(reader("Stapka2"))
        End If
        reader.Close()

    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the OrgEd field so the next run can be entered.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd

    End Sub

End Class
