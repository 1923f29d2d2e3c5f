' Lets the user pick an existing order by org unit, order type and number, shows its items in an
' editable grid, and saves a new cancellation order built from the marked items. Each key field's
' Validated handler calls Dodeli. Once all three keys are filled, Dodeli loads the order into the
' shared MojNaracki, fills the header labels and the grid through DodeliStavki, and for order
' types listed in the TipNarBO parameter lowers quantities by what has already been realized.
' Kolic_Izlez keeps each edited quantity within the hidden remaining-quantity column and marks the
' row. IzvrsiObrabotka resolves the cancellation order type, copies header data from MojNaracki,
' gathers the items with DajStavNar and saves the result.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrOtkaziNar
    Inherits ObrOpst

    ''' <summary>
    ''' Shared by both TugaSifra lookups; NacrtajEkran attaches it to this form before the fields
    ''' are laid out.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' True after focus enters a grid editing control (ok mark or quantity) and False after it
    ''' enters a header key field; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifNar As New Label
    Private lblImeNar As New Label
    Private WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv)
    Private lblBrNar As New Label
    Private WithEvents txtBrNar As New NumTextBox(True)
    Private lblKomint As New Label
    Private lblSifkom As New Label
    Private lblImeKom As New Label
    Private lblDatDok As New Label
    Private lblDDatDok As New Label
    Private WithEvents lstStavki As NasLstEd
    Private WithEvents CtrlOk As New OpstTextBox
    Private txtSifArt As New OpstTextBox
    Private txtImeArt As New OpstTextBox

    Private WithEvents txtKolic As New NumTextBox
    Private txtCena As New NumTextBox
    Private txtRabat As New NumTextBox

    Private txtOstKolic As New NumTextBox


    ''' <summary>
    ''' Read once when the form is constructed, as a comma-separated list of order type codes;
    ''' DrugoLoad splits it into acTipNarBO.
    ''' </summary>
    Private TipNarBO As String = TekParam.ZemiStr("TipNarBO")
    ''' <summary>
    ''' Stays Nothing when the parameter is blank, so any use must first check TipNarBO, because
    ''' Array.IndexOf throws on a null array.
    ''' </summary>
    Private acTipNarBO() As String = Nothing

    ''' <summary>
    ''' The order currently named by the three key fields. Dodeli overwrites its keys, while
    ''' ProveriDok, IzvrsiObrabotka and DajStavNar read its type, customer and price flags, so they
    ''' depend on Dodeli having run for the current entries.
    ''' </summary>
    Private MojNaracki As New BazaNaracki

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fontBold As New Font(TekProm.fontTekNum, 10)
        Dim fontNormal As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroup(grboxOsn)

        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("m-SifNar", 4, lblSifNar, txtSifNar, lblImeNar, 20)
        DodPole("p-br_naracka", 8, lblBrNar, txtBrNar)

        ZavrsiGroup(624)

        DodPoleOpisMe("m-komint", 6, lblKomint, lblSifkom, lblImeKom, 20)
        DodPoleMe("p-dat_naracka", 10, lblDatDok, lblDDatDok)
        ' The grid is placed 30 pixels below the date label, so its position follows the header
        ' layout built just above.
        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, lblDatDok.Top + 30, 640, 160, Nothing, True, fontBold, fontNormal)

        With lstStavki
            .PocniCrtanje()


            ' The ok column holds "+" for rows to include in the cancellation. Only ok and kolic
            ' are passed False as the fifth argument, and their editors are the two controls that
            ' set bGridAktiven.
            .DodajKolona("ok", "", CtrlOk, 20, False, Nothing)
            .DodajKolona("art", resTek.GetStrRob("Sifra"), txtSifArt, 65, True, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 180, True, Nothing)

            ' Kolic_Izlez runs when the quantity cell is left; a False return rejects the value.
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, False, AddressOf Kolic_Izlez)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 110, True, Nothing)
            .DodajKolona("rabat", resTek.GetStrRob("mp-Uces"), txtRabat, 80, True, Nothing)

            ' Zero width hides this column. It keeps the largest quantity that may be cancelled
            ' for the row, which Kolic_Izlez compares against.
            .DodajKolona("ostkol", "", txtOstKolic, 0, True, Nothing)

            ' With no values this adds one empty row, so the grid has an editable line before any
            ' order is loaded.
            .DodajRedica()

            .ZavrsiCrtanje()
            .Pocni()
        End With

        ' One character is enough for the "+" mark that DajStavNar checks.
        CtrlOk.MaxLength = 1
        Controls.AddRange(New Control() {lstStavki, CtrlOk, txtSifArt, txtImeArt, txtKolic, txtCena, txtRabat, txtOstKolic})


        DodajHandleri()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = grboxOsn.Width + 80
        With TekstPoraki
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
            .Height -= 100
            .Top += 20
        End With
        TekstPoraki.Name = "tekstporaki"

        ' A blank parameter leaves acTipNarBO as Nothing, which Dodeli guards against.
        If TipNarBO.Trim <> "" Then
            acTipNarBO = TipNarBO.Split(","c)
        End If

        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 540
    End Function

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True

    End Sub

    ''' <summary>
    ''' Returns False while the grid editing controls were the last focused, and True after a header
    ''' field was entered.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtSifNar.Enter, AddressOf Pole_Enter
        AddHandler txtBrNar.Enter, AddressOf Pole_Enter
        AddHandler CtrlOk.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Dim SifNarOtk As String = ""
        Dim Greski As Greski

        ' Any empty key field stops processing and shows only a prompt.
        If txtOrgEd.Text = "" Or txtSifNar.Text = "" Or txtBrNar.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesinar")
        Else
            ' ProveriDok reports its own error, so nothing more is shown here when it fails.
            If Not ProveriDok(SifNarOtk) Then
                Exit Sub
            End If

            Dim MoNarZatv As New BazaNaracki()
            Dim MoiStavkiNar() As StaNaracki

            With MoNarZatv
                .Odnovo()
                .ForsNov = True

                .Sifra_oe = MojNaracki.Sifra_oe
                .Sifra_Nar = SifNarOtk
                ' Called after the org unit and cancellation type are assigned, so both are set
                ' when the next number is requested.
                .Broj_Nar = .SledenBroj()
                .Sifra_Kup = MojNaracki.Sifra_Kup
                .Sifra_Obj = MojNaracki.Sifra_Obj
                .Sifra_Pat = MojNaracki.Sifra_Pat
                ' Discount, cash and term are zeroed and the date is today, whatever the original
                ' order had.
                .Uces = 0
                .Kasa = 0
                .Rok = 0
                .Datum_dok = Date.Today
                ' Records the original order's formatted number as a readable reference on the new
                ' document.
                .Identif_Br = "po nar. " + UnvFormat.OeDokBroj(MojNaracki.Sifra_oe, MojNaracki.Sifra_Nar, MojNaracki.Broj_Nar)
                .DanDokCena = MojNaracki.DanDokCena
                .DanMagCena = MojNaracki.DanMagCena

                ' Ties the cancellation to the original order's ID and type code.
                .NarIDOtkaz = MojNaracki.NarID.ToString
                .NarOtkazSifNar = MojNaracki.Sifra_Nar

            End With

            ' On failure DajStavNar has already appended the reason to TekstPoraki, and focus is
            ' not moved back to the org unit field.
            If Not DajStavNar(MoiStavkiNar) Then
                Exit Sub
            End If
            With MoNarZatv

                .Stavki = MoiStavkiNar
                ' Totals are computed with the original order's price flags before saving.
                .NajdiSmestiZbirovi(MojNaracki.DanDokCena, MojNaracki.DanMagCena, "")

                ' On success OdPocetok clears every field and the grid, so the next order starts
                ' from an empty form.
                If .Zacuvaj(Greski) Then
                    TekstPoraki.Text = "VNESENO E OTKAZUVANJE ZA NARACKATA SO broj " + UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar)
                    OdPocetok()
                Else
                    TekstPoraki.Text = "NARACKATA ZA OTKAZUVANJE NE SE ZACUVA"
                End If
            End With
        End If


        Me.ActiveControl = txtOrgEd
    End Sub

    Private Sub SegaVnesiVoBaza(ByVal MojNarOtk As BazaNaracki)
        Dim TekSqlCmd As New SqlClient.SqlCommand
        Dim TekTrans As SqlClient.SqlTransaction
        Try
            TekTrans = cn.BeginTransaction()

            TekTrans.Commit()

            TekstPoraki.Text = "Vnesena e otkazanata naracka "
        Catch x As Exception
            Try
                TekTrans.Rollback()
            Catch x2 As Exception
            End Try
            MessageBox.Show(x.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Collects the grid rows marked "+" with a quantity above zero into a packed, zero-based
    ''' array. Each article and its tariff must exist. The first one that is missing appends a
    ''' message, stops the loop and makes the result False.
    ''' </summary>
    Private Function DajStavNar(ByRef MoiStavki() As StaNaracki) As Boolean
        Dim nCena As Decimal
        Dim Greski As Greski
        Dim MyArt As New BazaArtikl
        Dim MyTar As New BazaTarifi
        Dim i As Integer
        Dim BrZap As Integer

        DajStavNar = True

        BrZap = -1
        Dim nMaxStavRN As Integer = 50  ' max za dodavanje

        ' Starts with 51 slots (0 to 50) and is trimmed to the real count at the end.
        ReDim MoiStavki(nMaxStavRN)

        For i = 1 To lstStavki.BrojNaRedici
            Dim Zn As String

            Zn = lstStavki.Pole("ok", i)

            If Zn = "+" Then
                Dim nKolic As Decimal
                Dim nUces As Decimal
                Dim SifArt As String
                Dim SifTar As String
                Dim PProcTar As Decimal

                nKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))

                If nKolic > 0 Then


                    BrZap += 1
                    ' Grows in steps of 50. The 52nd kept row gives BrZap 51, which exceeds 50, so
                    ' capacity rises to 100.
                    If BrZap > nMaxStavRN Then
                        nMaxStavRN = nMaxStavRN + 50
                        ReDim Preserve MoiStavki(nMaxStavRN)
                    End If

                    SifArt = lstStavki.Pole("art", i)
                    ' The article's tariff code and its base percentage come from these two
                    ' lookups, not from the grid.
                    If Not MyArt.Podigni(SifArt, PodigniOpcii.Postoecki, Greski) Then
                        TekstPoraki.Text += " Ne postoi art. " & SifArt & vbNewLine
                        DajStavNar = False
                        Exit For
                    End If

                    SifTar = MyArt.Sifra_Tar
                    If Not MyTar.Podigni(SifTar, PodigniOpcii.Postoecki, Greski) Then
                        TekstPoraki.Text += " Ne postoi tarifa " & SifTar & " za art. " & SifArt & vbNewLine
                        DajStavNar = False
                        Exit For
                    End If
                    PProcTar = MyTar.ProcOsn



                    nCena = Konv.TxtVoDec(lstStavki.Pole("cena", i))
                    nUces = Konv.TxtVoDec(lstStavki.Pole("rabat", i))


                    Dim UcesOsnovnata As Integer = 0
                    Dim UcesKol As Integer = 0
                    Dim UcesDod As Integer = 0
                    With MoiStavki(BrZap)
                        ' Row numbers are 1-based and count only kept rows. If grid rows 1 and 3
                        ' are kept, they become 1 and 2.
                        .STRBr = BrZap + 1
                        .STSifra_Art = SifArt
                        .STKolic = nKolic
                        .STUces = nUces
                        .STPTar = SifTar
                        .STPOsn = PProcTar
                        ' Both document and warehouse price take the grid's price, which
                        ' DodeliStavki filled from the original item's document price.
                        .STDokCena = nCena
                        .STMagCena = nCena
                        .STUces = nUces

                        .STDanDokCena = MojNaracki.DanDokCena
                        .STDanMagCena = MojNaracki.DanMagCena
                        .STCenaIznos = "N"
                        .STPaketi = 0
                        .STKontrSer = ""
                        .STUcesOsn = UcesOsnovnata
                        .STUcesKol = UcesKol
                        .STUcesDod = UcesDod
                        .STImeMat = ""
                        .STEdMera = ""
                        .STLokacija = ""
                        .STNarIdOdNar = 0
                        .STCarProc = 0
                        .STDrugiTros = 0
                        .STSrednaNabC = 0
                        .STTekProdC = 0
                        .STPrifPredlog = ""
                        .STTekNabC = 0
                        .STDokNabC = 0
                        .STAlt_Kolic = 0
                        .STKolic_BO = 0
                        .STKolicOdZal = 0
                    End With
                End If

            End If
        Next
        ' If no row qualified, BrZap is -1 and the array ends up with no elements.
        ReDim Preserve MoiStavki(BrZap)

        Return DajStavNar
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Looks up the original order's type and returns its configured cancellation type through
    ''' SifNarOtk. It shows a message and returns False if the type cannot be loaded or has no
    ''' cancellation type. It also clears TekstPoraki first, so DajStavNar's later messages start
    ''' fresh.
    ''' </summary>
    Private Function ProveriDok(ByRef SifNarOtk As String) As Boolean
        TekstPoraki.Text = ""
        Dim Greski As Greski
        Dim MyTipNar As New BazaTipNar

        If MyTipNar.Podigni(MojNaracki.Sifra_Nar, PodigniOpcii.Postoecki, Greski) Then
            If MyTipNar.SifNar_Otkaz = "" Then
                MessageBox.Show("Ne e definiran tipot na naracka za otkazuvanje")
                Return False
            Else
                SifNarOtk = MyTipNar.SifNar_Otkaz
            End If
        Else
            MessageBox.Show("Ne moze da se podigne tipot na nar. " + MojNaracki.Sifra_Nar)
            Return False
        End If

        Return True
    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
        Dodeli()
    End Sub


    ''' <summary>
    ''' Does nothing until all three key fields are filled. After that it reloads the header labels
    ''' and grid on every key change, or clears them when the order is not defined in the database.
    ''' </summary>
    Private Sub Dodeli()
        Dim Greski As Greski



        If txtOrgEd.Text <> "" And txtSifNar.Text <> "" And txtBrNar.Text <> "" Then

            With MojNaracki
                .Sifra_oe = txtOrgEd.Text
                .Sifra_Nar = txtSifNar.Text
                .Broj_Nar = txtBrNar.Text


                ' Assigning the keys above is what makes MojNaracki load itself; SostObj tells
                ' whether an existing order was found.
                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    lblSifkom.Text = .Sifra_Kup
                    lblImeKom.Text = ""

                    If .Sifra_Kup <> "" Then
                        Dim MyKup As New BazaKomint
                        If MyKup.Podigni(lblSifkom.Text, PodigniOpcii.Postoecki, Greski) Then
                            lblImeKom.Text = MyKup.ImeKup
                            'seg ds daj go imeto na kupuvacot
                        End If
                    End If

                    lblDDatDok.Text = Format(.Datum_dok, "dd/MM/yyyy")

                    DodeliStavki(MojNaracki)

                    If TipNarBO.Trim <> "" Then
                        ' The match is exact, so a code in the parameter must equal the typed code
                        ' character for character, including any spaces left by the split.
                        If Array.IndexOf(acTipNarBO, txtSifNar.Text) >= 0 Then
                            If Not MojNaracki.Stavki Is Nothing Then
                                NamaliZaRealizKolic(MojNaracki)
                            End If
                        End If
                    End If

                Else
                    lblSifkom.Text = ""
                    lblImeKom.Text = ""
                    lblDDatDok.Text = ""
                    lstStavki.BrisiLista()
                End If

            End With
        End If
    End Sub

    Private Sub OdPocetok()
        txtOrgEd.Text = ""
        txtSifNar.Text = ""
        txtBrNar.Text = ""
        lblSifkom.Text = ""
        lblDDatDok.Text = ""
        lstStavki.BrisiLista()
        CtrlOk.Text = ""
        txtSifArt.Text = ""
        txtImeArt.Text = ""
        txtCena.Text = ""
        txtKolic.Text = ""
        txtRabat.Text = ""
        txtOstKolic.Text = ""

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the order's items, with every row pre-marked "+" and both the
    ''' quantity and the hidden remaining quantity set to the full ordered amount. By default the
    ''' whole order is selected for cancellation.
    ''' </summary>
    Private Sub DodeliStavki(ByVal MojNaracki As BazaNaracki)
        Dim Zn As String = ""
        Dim v() As String
        Dim r As Integer
        Dim doStavki As Integer
        Dim MoiStavki() As StaNaracki

        With MojNaracki
            If .Stavki Is Nothing Then
                MoiStavki = Nothing
                doStavki = -1
            Else
                doStavki = UBound(.Stavki)
                ReDim MoiStavki(doStavki)
                Array.Copy(.Stavki, MoiStavki, doStavki + 1)

            End If


        End With

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()


        For r = 0 To doStavki
            Zn = "+"
            With MoiStavki(r)
                ' The value order must match the column order defined in NacrtajEkran: ok, art,
                ' imeart, kolic, cena, rabat, ostkol.
                v = New String() {Zn, .STSifra_Art, .STImeArt, Konv.ObjVoStr(.STKolic), Konv.ObjVoStr(.STDokCena), .STUces.ToString, Konv.ObjVoStr(.STKolic)}

            End With

            lstStavki.DodajRedica(v)
        Next
        ' Adds a trailing empty row after the items, just as the initial layout does.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Asks sp_Realizirano_PoNar for the quantities already realized per article and lowers each
    ''' grid row's quantity and remaining quantity by them, never below zero. On any error it
    ''' empties the grid and shows the message.
    ''' </summary>
    Private Sub NamaliZaRealizKolic(ByVal wMojNar As BazaNaracki)
        ' vo slucaj da e tipot na naracka od backorder treba da se namali od listata.

        Dim TekSqlCmd As New SqlClient.SqlCommand
        Dim TekSqlRead As SqlClient.SqlDataReader
        Dim MoiArtKol(-1) As ArtKolic
        Dim BrZap As Integer = -1
        Dim i As Integer

        Try

            With TekSqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Realizirano_PoNar"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", wMojNar.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", wMojNar.Sifra_Nar))
                .Parameters.Add(New SqlParameter("@Broj_Nar", wMojNar.Broj_Nar))

                TekSqlRead = .ExecuteReader
                With TekSqlRead

                    ' Each result row gives one article code and its realized quantity.
                    Do While .Read()
                        BrZap += 1
                        ReDim Preserve MoiArtKol(BrZap)
                        MoiArtKol(BrZap).Sifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
                        MoiArtKol(BrZap).Kolic = Konv.ObjVoDec(.Item("KolicReal"))

                    Loop
                End With
                TekSqlRead.Close()
            End With

            If BrZap > -1 Then
                Dim ArtTek As String
                Dim Kol As Decimal

                ' For example, an ordered 10 with 7 realized becomes 3 in both columns. An ordered
                ' 10 with 12 realized becomes 0, and DajStavNar then skips that row.
                For i = 1 To lstStavki.BrojNaRedici
                    ArtTek = lstStavki.Pole("art", i)

                    If ArtTek <> "" Then
                        For j As Integer = 0 To BrZap
                            If ArtTek = MoiArtKol(j).Sifra_Art Then
                                Kol = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                                Kol = Kol - MoiArtKol(j).Kolic
                                If Kol < 0 Then
                                    Kol = 0
                                End If
                                lstStavki.Stavi("kolic", i, Kol.ToString)
                                lstStavki.Stavi("ostkol", i, Kol.ToString)
                                ' Only the first realized entry with a matching article is
                                ' subtracted from a row.
                                Exit For
                            End If
                        Next
                    End If
                Next

                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()
            End If

        Catch ex As Exception
            ' Clearing the list avoids leaving quantities that were only partly reduced.
            lstStavki.BrisiLista()
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub txtSifNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNar.Validated
        txtSifNar.Text = txtSifNar.Text.Trim
        Dodeli()
    End Sub

    Private Sub txtBrNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNar.Validated
        txtBrNar.Text = txtBrNar.Text.Trim
        Dodeli()
    End Sub


    ''' <summary>
    ''' Accepts a quantity from zero up to the row's hidden remaining quantity. For example, with 3
    ''' remaining, 5 is refused with a message and 2 is accepted and marks the row "+".
    ''' </summary>
    Private Function Kolic_Izlez() As Boolean
        Dim dKol As Decimal
        Dim MaxOtkaz As Decimal

        dKol = Konv.TxtVoDec(txtKolic.Text)
        MaxOtkaz = Konv.TxtVoDec(txtOstKolic.Text)

        If dKol > MaxOtkaz Then
            MessageBox.Show("Moze najmnogu da se otkaze do " & MaxOtkaz.ToString)

            Return False
        End If

        If dKol < 0 Then
            MessageBox.Show("Ne moze da se vnese negativna kolicina")
            Return False
        End If

        ' Zero is accepted without touching the mark, and DajStavNar later drops rows whose
        ' quantity is not above zero.
        If dKol > 0 Then
            CtrlOk.Text = "+"
        End If

        Return True
    End Function

End Class
