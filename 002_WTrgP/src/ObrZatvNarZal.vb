' Lets the user pick one org unit or a group of org units, a group code, a cutoff date and
' optional location, article and status filters, then turns the matching stock-procedure rows into
' one new saved BazaNaracki document per org unit. IzvrsiObrabotka first calls ProveriParam, which
' checks the inputs and the loaded BazaGrNar and BazaTipNar records and returns the org-unit list
' and code through ByRef arguments. It then calls CistoKnizi once for each org unit in that list.
' NacrtajEkran and CistoKnizi both read the two TekParam strings held in fields, so the fields
' shown on the form match the stored-procedure parameters that get sent.
#Region "Imports"
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient

#End Region

Public Class ObrZatvNarZal
    Inherits ObrOpst

#Region "Deklaracii"

    ''' <summary>
    ''' Passed into the txtOrgEd, txtGrNar and txtSifArt constructors, so those three fields share
    ''' this one ErrorProvider.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblGrNar As New Label
    Private lblImeGrNar As New Label
    Private WithEvents txtGrNar As New TugaSifra("GrNar", 3, lblImeGrNar, GreskaProv)
    Private lblDatDo As New Label
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblLokac As New Label
    Private WithEvents txtLokac As New OpstTextBox
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)
    Private lblKatSts As New Label
    Private lblImeStatus As New Label
    Private WithEvents txtKatSts As New TugaSifra("KatStatus", 3, lblImeStatus, Nothing, True)
    Private lblTekZal As New Label
    Private WithEvents chTekZal As New OpstCheckBox
    Private DaliZatvNarSoStatus As String = TekParam.ZemiStr("DaliZatvNarSoStatus")
    ''' <summary>
    ''' Trimmed before the "D" check; when it is not "D", chTekZal is never placed on the form and
    ''' this form's code never checks it.
    ''' </summary>
    Private ZatvNaracTekZal As String = TekParam.ZemiStr("ZatvNaracTekZal").Trim

#End Region

#Region "Konstruktor"

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Only AktMoznost is forwarded; the first base argument is always an empty string.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#End Region

#Region "Override"
    ''' <exclude />
    Protected Overrides Function ImeObrabotka() As String
        Return "ZATVORAWE NARA^KI"
    End Function
    ''' <exclude />
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    ''' <exclude />
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function
    ''' <exclude />
    Protected Overrides Sub NacrtajEkran()

        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfSirinaLevPanel += 200
        'bez ovaa parametrizacija ima problem so site obr.nar.koi vo dos. se na linkot
        'OpstiPodatociForma sepak ne vrakja nisto zatoa sum go stavil ova vo ObrNar
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.8)

        DodPoleOpisMe("p-OE", _
                      3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' In this branch txtGrOrgEd is never placed, so its text stays empty and ProveriParam can
        ' only take org units from txtOrgEd.
        If TekParam.ItiDali = "D" Then
            txtGrNar.Text = "1"
        Else
            DodPoleOpisMe("p-gr_orged", _
                          6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        End If

        DodPoleOpisMe("m-grnar", _
                      3, lblGrNar, txtGrNar, lblImeGrNar, 20)
        DodPoleMe("datum", 8, lblDatDo, txtDatDo)
        ' The checkbox picks which stored procedure CistoKnizi calls, and it starts checked when
        ' ItiDali is "D".
        If ZatvNaracTekZal = "D" Then
            DodPoleMeDesno("tekzal", 5, lblTekZal, chTekZal)
            If TekParam.ItiDali = "D" Then
                chTekZal.Checked = True
            End If
        End If
        DodPoleMe("Lokacija", 10, lblLokac, txtLokac)

        DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, _
                      lblImeArt, 30)
        ' Uses the same flag as the parameter block in CistoKnizi, so the status filter is only
        ' sent when this field exists.
        If DaliZatvNarSoStatus = "D" Then
            DodPoleOpisMe("m-status_art", 3, lblKatSts, txtKatSts, _
                      lblImeStatus, 30)
        End If
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    ''' <exclude />
    Protected Overrides Sub DrugoLoad()


        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        lblDatDo.Text &= " " & resTek.GetStrRob("do")
        ' Sets the default cutoff to two days before today; the next If overrides it to today when
        ' ItiDali is "D".
        txtDatDo.Value = Date.Today.AddDays(-2)
        If TekParam.ItiDali = "D" Then
            txtDatDo.Value = Date.Today
        End If

        Me.ActiveControl = txtOrgEd

    End Sub
    ''' <exclude />
    Protected Overrides Function TocnaVisina() As Integer
        Return 510
    End Function
    ''' <exclude />
    Protected Overrides Sub IzvrsiObrabotka()

        Dim PromOrgEdin, SifNarZatv As String

        ' Both ByRef outputs are filled only on success, so the per-org-unit loop runs only after
        ' every check in ProveriParam has passed and a code has been returned.
        If ProveriParam(PromOrgEdin, SifNarZatv) AndAlso SifNarZatv <> "" Then

            Dim Org() As String

            ' KoiOE is either one code typed by the user or the list from DajNizaOrgEd, and each
            ' comma-separated element gets its own CistoKnizi pass; for example "A,B" saves up to
            ' two documents.
            Org = PromOrgEdin.Split(",")
            If Not Org Is Nothing Then
                For I As Integer = 0 To UBound(Org)
                    CistoKnizi(Org(I), SifNarZatv)
                Next
            End If
        End If
        ' Focus moves to cmdKraj whatever the outcome, including a failed check.
        Me.ActiveControl = cmdKraj
    End Sub

#End Region

#Region " Private functions "

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, leaving an on-screen text or a
    ''' message box.
    ''' </summary>
    Private Function ProveriParam(ByRef KoiOE As String, ByRef SifNarZatv As String) As Boolean
        Dim BazaNar As BazaGrNar
        Dim BazaTipenNar As BazaTipNar
        Dim Gre As Greski
        Dim BazaOrged As BazaGrOrg
        Dim gre1 As Greski

        If txtGrNar.Text.Trim = "" Then
            TekstPoraki.Text = "VNESETE TIP NA NAR."
            Return False
        End If

        ' At least one of the two fields is required; the group field is used only when the
        ' single-unit field is empty.
        If txtOrgEd.Text.Trim = "" AndAlso txtGrOrgEd.Text.Trim = "" Then
            TekstPoraki.Text = "VNESETE ORG.ED"
            Return False
        End If

        TekstPoraki.Text = ""
        If txtOrgEd.Text <> "" Then
            KoiOE = txtOrgEd.Text
        ElseIf txtGrOrgEd.Text <> "" And txtOrgEd.Text = "" Then
            BazaOrged = New BazaGrOrg
            With BazaOrged
                ' The group must already exist (PodigniOpcii.Postoecki); its DajNizaOrgEd string
                ' becomes the list that IzvrsiObrabotka splits on commas.
                If .Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, gre1) Then
                    KoiOE = .DajNizaOrgEd
                Else
                    MsgBox("Greska pri podiganje GRORG")
                    Return False
                End If
            End With
        Else
            KoiOE = ""
        End If
        BazaNar = New BazaGrNar
        If Not BazaNar.Podigni(txtGrNar.Text.Trim, PodigniOpcii.Postoecki, Gre) Then

            MsgBox("Greska pri podiganje GRNAR")
            Return False
        End If
        ' The group record must name a closing code and have VlIzlNar equal to exactly "I" or "V".
        If BazaNar.SifNarZatv = "" _
               OrElse (BazaNar.VlIzlNar <> "I" AndAlso BazaNar.VlIzlNar <> "V") Then

            MsgBox("Nepotpoln GRNAR -- odi vo maticnata maska")
            Return False
        End If
        BazaTipenNar = New BazaTipNar

        If Not BazaTipenNar.Podigni(BazaNar.SifNarZatv, PodigniOpcii.Postoecki, Gre) Then
            MsgBox("Ne postoi SIFRA NA NARACKA " & BazaNar.SifNarZatv)
            Return False
        End If

        ' The closing code's VlIzl must differ from the group's VlIzlNar; for example, a group
        ' with "I" rejects a code whose VlIzl is also "I".
        If BazaTipenNar.VlIzl = BazaNar.VlIzlNar Then

            MsgBox("Nesoodveten VL/IZL na SIFRA NA NARACKA " & BazaNar.SifNarZatv)
            Return False
        End If
        SifNarZatv = Konv.ObjVoStr(BazaNar.SifNarZatv)
        Return True

    End Function

    ''' <summary>
    ''' Queries one org unit, keeps rows with a nonzero net quantity, and saves them as the items of
    ''' one new document that uses SifNarZatv as its code.
    ''' </summary>
    Private Sub CistoKnizi(ByVal OrgEd As String, ByVal SifNarZatv As String)
        Dim Naracki() As StaNaracki
        Dim BrojNar As String
        Dim readerMaska As SqlDataReader
        Dim Cmd As New SqlClient.SqlCommand
        Dim ArtVl As String
        Dim BrStav As Integer
        Dim Kol As Decimal
        Dim IzlezNar As BazaNaracki
        Dim Gre As Greski
        Dim TekKatalSts As String

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            'moze da se elaborira so vo proc

            If chTekZal.Checked Then
                .CommandText = "sp_SostNarac_Tek_Zatv"
            Else
                .CommandText = "sp_SostNarac_Datum"

            End If

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter _
                ("@Sifra_OE", IIf(OrgEd = "", System.DBNull.Value, OrgEd)))

            .Parameters.Add(New SqlParameter _
                ("@Sifra_GrNar", Convert.ToInt16(txtGrNar.Text.Trim)))
            .Parameters.Add(New SqlParameter("@Datum", txtDatDo.Value))
            .Parameters.Add(New SqlParameter("@Tip_podr", "S"))
            ' Optional filters are added only when filled, so the procedure receives only the
            ' parameters that have values.
            If txtLokac.Text.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", txtLokac.Text))
            End If

            If txtSifArt.Text.Trim <> "" Then
                ' The same code is passed as both bounds, which limits the range to that single
                ' article.
                .Parameters.Add(New SqlParameter("@Sifra_Od", txtSifArt.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Do", txtSifArt.Text))
            End If

            If DaliZatvNarSoStatus = "D" Then
                .Parameters.Add(New SqlParameter("@MoraKatSts", "D"))
                .Parameters.Add(New SqlParameter("@Sifra_KatStatus", IIf(txtKatSts.Text = "", System.DBNull.Value, txtKatSts.Text)))
            End If

            readerMaska = .ExecuteReader()
        End With

        ' BrStav holds the last filled index of Naracki; -1 means no row has been kept.
        BrStav = -1

        ReDim Naracki(-1)
        Try
        With readerMaska
            While .Read
                ArtVl = readerMaska("Sifra_art").ToString
                BrojNar = readerMaska("Sifra_GrNar").ToString
                ' Net quantity is vlez minus izlez; for example, 10 in and 4 out gives 6, while 5
                ' in and 5 out gives 0 and the row is skipped.
                Kol = Konv.ObjVoDec(readerMaska("vlez")) - Konv.ObjVoDec(readerMaska("izlez"))
                TekKatalSts = Konv.ObjVoStr(readerMaska("Sifra_KatStatus"))

                'ova ne stoeshe tuka prethodno,pa mislam deka nema smisal da go vrakjam
                If Kol <> 0 _
                        AndAlso ArtVl.Trim <> "" Then
                    BrStav += 1
                    ' The array grows by one slot per kept row and keeps the earlier items.
                    ReDim Preserve Naracki(BrStav)
                    With Naracki(BrStav)
                        .STSifra_Art = ArtVl

                        .STKolic = Kol
                        ' An empty status leaves the item's STSifra_KatStatus at whatever it was
                        ' before.
                        If TekKatalSts <> "" Then .STSifra_KatStatus = TekKatalSts
                    End With
                End If
            End While
            .Close()
        End With
        Finally
            ' The Finally block closes the reader even if reading a row throws.
            readerMaska.Close()
        End Try
        ' When no row is kept, nothing is saved for this org unit and only a message is shown.
        If BrStav < 0 Then
            TekstPoraki.Text = "Nema takvi stavki"
            Exit Sub
        End If

        MaskNarStavki.DrugiPodatMatStavki(Naracki, OrgEd, "D", "D")
        IzlezNar = New BazaNaracki
        With IzlezNar
            ' Sifra_oe and Sifra_Nar are both set before SledenBroj is called, and its result
            ' becomes Broj_Nar.
            .ForsNov = True

            .Sifra_oe = OrgEd.Trim

            .Sifra_Nar = SifNarZatv
            BrojNar = .SledenBroj()
            .Broj_Nar = BrojNar

            ' The document date is the same cutoff date that was sent as @Datum.
            .Datum_dok = txtDatDo.Value
            .Identif_Br = ""

            .Sifra_Kup = ""
            .Sifra_Obj = ""
            .Uces = 0
            .Rok = 0
            .Sifra_Pat = ""
            .DanDokCena = "D"
            .DanMagCena = "D"
            .CenaIznos = ""
            ' The items are attached before NajdiSmestiZbirovi runs, and it receives the
            ' DanDokCena and DanMagCena values just set.
            .Stavki = Naracki
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            'ova zavisi od ocenka dali frla isklucok

            If .Zacuvaj(Gre) Then
                ' On success the message shows the saved document's org unit, code and number.
                TekstPoraki.Text = "Prevzemeno vo dokument " & UnvFormat.OeDokBroj(.Sifra_oe, _
                                                                                    .Sifra_Nar, .Broj_Nar)
            Else
                TekstPoraki.Text = "Ne e zacuvano"
            End If
        End With

    End Sub

#End Region

#Region " Eventi "

    ''' <summary>
    ''' Filling one org-unit field clears the other, so ProveriParam normally sees only one of them
    ''' filled.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGrOrgEd.Text = ""

        End If

    End Sub

    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        If txtGrOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub

#End Region

#Region "DelegatMeni"
#End Region
    ''' <summary>
    ''' Returns Nothing, so this form supplies no items of its own for the left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        'ova ne me geneshe, ama sum proveril deka moze i bez nastan
        Return Nothing
    End Function

End Class
