''' <summary>
''' Builds packaging inventory documents from the stored procedure sp_Sost_Ambalaza_Oe_KupDob. The
''' user enters an org unit or a group, a customer code, an optional object from lstObj, a K or D
''' selector and a date. IzvrsiObrabotka wraps PopisAmb, which validates the inputs and loads into
''' MojTipDok1 the document type configured for the selector. It then calls PopolniBazaPopisAmb once
''' for each org unit. Each call reads quantities, builds negated line items, fills the header
''' through SmestiVoBazaDokr and saves, appending its result to TekstPoraki. bBeseKom keeps lstObj
''' tied to the customer last validated.
''' </summary>
Public Class ObrPopisAmbalaza  'VLEZNI
    Inherits ObrOpst

    ''' <summary>
    ''' The document type codes are read once when the form is built. If a code is empty, PopisAmb
    ''' stops with the "nema-takov-dok" message for that selector.
    ''' </summary>
    Dim bSifDokDob As String = TekParam.ZemiStr("PopisAmb_SifDokDobav")
    Dim bSifDokKup As String = TekParam.ZemiStr("PopisAmb_SifDokKupuv")

    ''' <summary>
    ''' Holds the customer code whose objects currently fill lstObj, so validating an unchanged code
    ''' does not reload the list.
    ''' </summary>
    Dim bBeseKom As String
    ''' <summary>
    ''' PopisAmb loads this document type, and SmestiVoBazaDokr reads it again for every document
    ''' saved in the same run.
    ''' </summary>
    Dim MojTipDok1 As New BazaTipDok
    Dim Greska As New Greski

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "POPIS NA AMBALA@A"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrg, 30)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        DodPoleOpisMe("m-komint", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        DodPoleMe("m-obj", 30, lblSifObj, Me.lstObj)
        DodPoleMe("p-kup_dob", 2, lblKupDob, Me.txtKupDob)
        DodPoleMe("m-datpopis", 8, lblDatum, Me.txtDatum)
        DodPoleMe("m-zapocni", 2, lblAkcija, Me.txtAkcija)

        NovContainer(Me.pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad() 'Overrides sub DrugoLoad of Class
        TekstPoraki.Top += 40
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        lstObj.Height = 400
        lstObj.Visible = True
        Me.Width += 70
        TekstPoraki.Height -= 50
        TekstPoraki.Top += 50
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' The button stays disabled while the batch runs, so it cannot be started a second time.
        cmdObrabotka.Enabled = False

        PopisAmb()

        cmdObrabotka.Enabled = True
        Me.ActiveControl = cmdKraj

    End Sub

    Private Sub PopisAmb()

        Dim Greska As New Greski
        Dim BrOrgEd As Integer
        Dim sOrged() As String
        Dim j As Integer
        Dim bool1 As Boolean
        Dim MojGrOrgEd As BazaGrOrg

        ' Either the org unit or the group is enough to proceed. Later, the group takes precedence
        ' when both are filled.
        If txtOrgEd.Text.Trim = "" And txtGrOrgEd.Text.Trim = "" Then
            TekstPoraki.Text = modPrv.resTek.GetStrRob("nevneseno") + " " + modPrv.resTek.GetStrRob("p-OE")
            Return
        End If

        If txtSifKup.Text.Trim = "" Then
            TekstPoraki.Text = modPrv.resTek.GetStrRob("nevneseno") + " " + modPrv.resTek.GetStrRob("m-komint")
            Return
        End If

        If txtKupDob.Text.Trim = "" Then
            TekstPoraki.Text = modPrv.resTek.GetStrRob("nevneseno") + " " + modPrv.resTek.GetStrRob("p-kup_dob")
            Return
        End If

        ' With "K" the loaded document type must have Vl_Izl equal to "I". With "D" it must have
        ' "V". Each branch first requires that its configured code is non-empty and that the type
        ' exists.
        If txtKupDob.Text = "K" Then
            If bSifDokKup.Trim = "" Then
                TekstPoraki.Text = modPrv.resTek.GetStrRob("nema-takov-dok")
                Return
            Else
                bool1 = MojTipDok1.Podigni(bSifDokKup, PodigniOpcii.Postoecki, Greska)
            End If
            If Not bool1 Then
                TekstPoraki.Text = modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-TipDok") & " " & bSifDokKup
                Return
            End If
            If Not MojTipDok1.Vl_Izl = "I" Then
                TekstPoraki.Text = "dokomentot treba da e vlezen"
                Return
            End If
        ElseIf txtKupDob.Text = "D" Then
            If bSifDokDob.Trim = "" Then
                TekstPoraki.Text = modPrv.resTek.GetStrRob("nema-takov-dok")
                Return
            Else
                bool1 = MojTipDok1.Podigni(bSifDokDob, PodigniOpcii.Postoecki, Greska)
            End If
            If Not bool1 Then
                TekstPoraki.Text = modPrv.resTek.GetStrRob("nepostoi") & " " & modPrv.resTek.GetStrRob("m-TipDok") & " " & bSifDokDob
                Return
            End If
            If Not MojTipDok1.Vl_Izl = "V" Then
                TekstPoraki.Text = "dokomentot treba da e vlezen"
                Return
            End If
        End If

        ' When a group is given, its list of org units is used and txtOrgEd is ignored. For
        ' example, a group with three units gives a UBound of 2, so j runs 0 to 2 and makes three
        ' calls. If the group fails to load, BrOrgEd stays -1, the loop body never runs and no
        ' document is written.
        If txtGrOrgEd.Text <> "" Then
            MojGrOrgEd = New BazaGrOrg
            BrOrgEd = -1
            If MojGrOrgEd.Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
                BrOrgEd = UBound(MojGrOrgEd.OrgEdinici)

                ReDim sOrged(BrOrgEd)
                sOrged = MojGrOrgEd.OrgEdinici
            End If
            For j = 0 To BrOrgEd
                PopolniBazaPopisAmb(sOrged(j))
            Next
        ElseIf txtOrgEd.Text <> "" Then
            PopolniBazaPopisAmb(txtOrgEd.Text)
        End If

    End Sub

    ''' <summary>
    ''' Saves at most one document per org unit. It always returns True, so the outcome is reported
    ''' only through the text appended to TekstPoraki.
    ''' </summary>
    Private Function PopolniBazaPopisAmb(ByVal Sifra_Oe As String) As Boolean
        Dim KatProizvStavkiP() As BazaDokr.KatAmbStav
        Dim ind, MaxBrStav As Integer
        Dim Dokr As New BazaDokr
        Dim Sif_obj As String

        ' The array starts with 401 slots (0 to 400). When the 402nd qualifying row arrives, the
        ' array grows by 100 and keeps the earlier items.
        MaxBrStav = 400

        ReDim KatProizvStavkiP(MaxBrStav)

        Sif_obj = ""
        ' An empty selection or "0" means no object filter, so DBNull.Value is sent and the
        ' procedure receives NULL for @Sifra_Obj.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            Sif_obj = lstObj.SelektiranaSifra
        End If

        Dim cmdKartProiz As New SqlClient.SqlCommand
        With cmdKartProiz
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutPogolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Sost_Ambalaza_Oe_KupDob"

            .Parameters.Clear()
            .Parameters.Add("@KupDob", txtKupDob.Text)
            .Parameters.Add("@Sifra_Oe", Sifra_Oe)
            .Parameters.Add("@Sifra_Kup", txtSifKup.Text)

            If Sif_obj = "" Then
                .Parameters.Add("@Sifra_Obj", DBNull.Value)
            Else
                .Parameters.Add("@Sifra_Obj", Sif_obj)
            End If

            .Parameters.Add("@Datum", txtDatum.Value)
        End With

        Dim rdKartProiz As SqlClient.SqlDataReader
        rdKartProiz = cmdKartProiz.ExecuteReader()

        ind = -1
        With rdKartProiz
            Do While .Read = True
                ' Rows whose SostAmb is zero are skipped. Other rows are stored with the sign
                ' flipped, so a SostAmb of 12 becomes an STKolic of -12.
                If Konv.ObjVoDec(.Item("SostAmb")) <> 0 Then
                    ind += 1
                    'Proveri za promena na MaxBrStav 
                    If ind > MaxBrStav Then
                        MaxBrStav += 100
                        ReDim Preserve KatProizvStavkiP(MaxBrStav)
                    End If

                    KatProizvStavkiP(ind).STSifra_Amb = Konv.ObjVoStr(.Item("Sifra_Amb"))
                    KatProizvStavkiP(ind).STKolic = Konv.ObjVoDec(.Item("SostAmb")) * -1
                    KatProizvStavkiP(ind).STSoGamb = "D"
                    KatProizvStavkiP(ind).STImeArt = Konv.ObjVoStr(.Item("ImeAmb"))
                End If

            Loop
            .Close()
        End With

        ' Trims the array to the rows actually kept. With no rows, ind is -1, the array becomes
        ' empty and no document is saved.
        ReDim Preserve KatProizvStavkiP(ind)

        If ind >= 0 Then
            ' The header is filled first and the items are attached next. NajdiSmestiZbirovi runs
            ' on the complete document before Zacuvaj.
            SmestiVoBazaDokr(Dokr, MojTipDok1, Sifra_Oe, txtSifKup.Text, txtDatum.Value, 0, "D", "D")
            Dokr.KatAmbStavki = KatProizvStavkiP

            Dokr.NajdiSmestiZbirovi("D", "D", "")
            If Not Dokr.Zacuvaj(Greska) Then
                TekstPoraki.Text += "Ne e vneseno. "
            Else
                TekstPoraki.Text += "Vnesen dok. " + UnvFormat.OeDokBroj(Dokr.Sifra_oe, Dokr.Sifra_dok, Dokr.Broj_dok)
            End If
        Else
            TekstPoraki.Text += "Ne e vnesen dokument "
        End If

        Return True

    End Function

    Private Sub SmestiVoBazaDokr(ByVal KojDokr As BazaDokr, ByVal KojTipDok As BazaTipDok, ByVal SifOE As String, ByVal SifKup As String, _
                                  ByVal DatPopis As Date, ByVal Iznos As Decimal, ByVal wDanMagCena As String, ByVal wDanDokCena As String)
        Dim KoeKtoZbor() As String

        ' The text is trimmed before the whitespace split, so leading spaces cannot leave an empty
        ' first token. Only the first token is stored as Kto.
        KoeKtoZbor = KojTipDok.KoeKto.Trim.Split

        With KojDokr

            .ForsNov = True
            .Sifra_oe = SifOE
            .Sifra_dok = KojTipDok.Sifra_Dok.ToString
            .Broj_dok = .SledenBroj()
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0

            .Identif_Br = "Popis Ambalaza"
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = SifKup
            ' Uses the same object rule as PopolniBazaPopisAmb, so the saved header matches the
            ' filter used for the query.
            If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
                .Sifra_Obj = lstObj.SelektiranaSifra
            Else
                .Sifra_Obj = ""
            End If

            .Datum_dok = DatPopis

            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0

            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = KoeKtoZbor(0)
            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""

        End With

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Clears the action field after confirmation.
        txtAkcija.Text = ""
    End Sub

    Protected Function PodigniKonfig() As String
    End Function

    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        Dim tSifKom As String

        tSifKom = txtSifKup.Text
        ' Acts only when the code differs from the cached one. It clears the list and the cache,
        ' then reloads objects for a non-empty code. Erasing the code therefore leaves lstObj
        ' empty.
        If bBeseKom <> tSifKom Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If tSifKom <> "" Then
                UnvKomObj.KomObjZemi(tSifKom, lstObj)
                bBeseKom = txtSifKup.Text
            End If
        End If
    End Sub

End Class
