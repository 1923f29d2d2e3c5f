' Brings lines into the stock document being edited from three sources: an existing document, a
' weighing scale, and an order. Importing a document reads its lines through a stored procedure
' into a growable array, filters and adjusts them, then redraws lstStavki from that array. The
' scale button picks one of four scale forms from a config file, moves the list to the row after
' the last filled one, fills the form from that row and shows it modally. While it is open, that
' form's Stabilizirano event copies each positive weight into the entry fields, can print a label,
' and moves on to a new row. Every entry point refuses to run until MojDokr has been started; the
' order import also needs an empty grid when the document was loaded from the database.
Imports System.Math
Imports System.Data.SqlClient
Imports Pecati
Partial Public Class MaskMagStavr : Inherits MaskOpst

#Region " Windows Form Designer generated code "


#End Region
#Region "AvtoPecatenje odma posleFormirUnos"

#End Region

#Region "Listi"
#End Region

#Region "Stavki - kontroli"
#End Region

    ''' <summary>
    ''' Copies the positive-quantity lines of a document the user picks into lstStavki, either
    ''' replacing the current lines or adding to them, and then updates the totals.
    ''' </summary>
    Private Sub cmdPrevzDok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzDok.Click

        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Return
        End If
        Dim Rez2 As SqlDataReader
        Dim cmd2 As SqlCommand

        Dim sStavki() As String
        Dim i As Integer
        Dim sif_OE, sif_dok, broj_dok, cden_dok As String 'identifikuvacki podatoci na prenesuvac
        Dim sGreska As Greski
        Dim dok As BazaDokr
        Dim pPodatoci() As BazaMagStavr.MagStavrStav
        Dim LimitPod As Integer
        Dim ImaPodNaDok As Integer
        Dim cdrID As Integer
        Dim Rok As String
        Dim decVel As Decimal

        sif_OE = ""
        sif_dok = ""
        broj_dok = ""
        ' Izbor.Opcii fills sif_OE, sif_dok and broj_dok by reference; False means nothing was
        ' chosen, so nothing is loaded.
        If Izbor.Opcii("prevz-dok", "OrgEd", sif_OE, "OrgEd", 3, "tipdok", sif_dok, "TipDok", 3, "prevz-dok-broj", broj_dok, 8) = False Then
            MsgBox("Ne izbra nisto")
            Return
        End If

        dok = New BazaDokr
        ' PodigniOpcii.Postoecki loads the source only if it already exists; its DokrID is what
        ' the stored procedure below uses to select the lines.
        If dok.Podigni(sif_OE, sif_dok, broj_dok, "", "", PodigniOpcii.Postoecki, sGreska) = False Then
            MsgBox("Dokumentot " & UnvFormat.OeDokBroj(sif_OE, sif_dok, broj_dok) & " ne postoi")
            Return
        End If

        ' The source document's key is kept in form-level fields, so other code in the form can
        ' tell where the lines came from.
        bSifOeDok = sif_OE
        bSifDok = sif_dok
        bBrDok = broj_dok

        cdrID = dok.DokrID

        Dim Identif_brDod As String

        ' When MaskMagVnesPatn is "D", the partner is taken from the source, and the source's
        ' identifier is appended to Identif_Br after a comma.
        If MaskMagVnesPatn = "D" Then
            txtSifra_Pat.Text = dok.Sifra_Pat
            lblImePat.Text = BazaPatnici.ImeDaj(dok.Sifra_Pat)
            MojDokr.Sifra_Pat = dok.Sifra_Pat
            Identif_brDod = UnvFormat.OeDokBroj(dok.Sifra_oe, dok.Sifra_dok, dok.Broj_dok)
            If MojDokr.Identif_Br <> "" Then
                MojDokr.Identif_Br = MojDokr.Identif_Br & "," & Identif_brDod
            Else
                MojDokr.Identif_Br = Identif_brDod
            End If
            ' Identif_Br is capped at 25 characters, so after several imports the earliest
            ' identifiers stay and later ones are cut; e.g. 20 existing characters plus "," plus a
            ' 10-character identifier gives 31, and only the first 25 are kept.
            If MojDokr.Identif_Br.Length > 25 Then
                MojDokr.Identif_Br = MojDokr.Identif_Br.Substring(0, 25)
            End If
            txtIdentif_br.Text = MojDokr.Identif_Br
        End If

        cmd2 = New SqlCommand
        cden_dok = ""
        ' pPodatoci starts with slots 0..50; ImaPodNaDok is the index of the last slot filled, and
        ' -1 means none so far.
        LimitPod = 50
        ReDim pPodatoci(LimitPod)
        ImaPodNaDok = -1

        Try
            With cmd2
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniMagStavr_DokrID"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", cdrID))
                Rez2 = .ExecuteReader
            End With

            Do While Rez2.Read
                decVel = Konv.ObjVoDec(Rez2("Kolic"))
                ' With MaskMagPrevzDokAbs set to "D", negative quantities become positive and so
                ' pass the > 0 test below; otherwise lines with zero or negative quantity are
                ' skipped.
                If Me.MaskMagPrevzDokAbs = "D" Then
                    decVel = Math.Abs(decVel)
                End If
                If decVel > 0 Then
                    ImaPodNaDok = ImaPodNaDok + 1
                    ' The array grows by 20 slots only when the next index passes its end; e.g.
                    ' the 52nd kept line (index 51) enlarges it to 0..70.
                    If ImaPodNaDok > LimitPod Then
                        LimitPod = LimitPod + 20
                        ReDim Preserve pPodatoci(LimitPod)
                    End If
                    pPodatoci(ImaPodNaDok).Sifra_Art = Konv.ObjVoStr(Rez2("Sifra_Art"))
                    pPodatoci(ImaPodNaDok).ImeArt = Konv.ObjVoStr(Rez2("ImeArt"))
                    pPodatoci(ImaPodNaDok).EdMera = Konv.ObjVoStr(Rez2("EdMera"))
                    pPodatoci(ImaPodNaDok).Kolic = decVel
                    pPodatoci(ImaPodNaDok).Paketi = Konv.ObjVoDec(Rez2("Paketi"))
                    pPodatoci(ImaPodNaDok).LotBr = Konv.ObjVoStr(Rez2("LotBr"))
                    pPodatoci(ImaPodNaDok).ImaKomerc = Konv.ObjVoDec(Rez2("ImaKomerc"))
                    pPodatoci(ImaPodNaDok).AltSerBr = Konv.ObjVoStr(Rez2("AltSerBr"))
                    pPodatoci(ImaPodNaDok).SpecOzn = Konv.ObjVoStr(Rez2("SpecOzn"))
                    pPodatoci(ImaPodNaDok).Lokacija = Konv.ObjVoStr(Rez2("Lokacija"))
                    pPodatoci(ImaPodNaDok).SifraKatPak = Konv.ObjVoStr(Rez2("Sifra_KatPak"))
                    pPodatoci(ImaPodNaDok).SifraKatStatus = Konv.ObjVoStr(Rez2("Sifra_KatStatus"))
                    pPodatoci(ImaPodNaDok).RokRed = Konv.ObjVoStr(Rez2("RokRed"))
                    pPodatoci(ImaPodNaDok).LokacPrima = Konv.ObjVoStr(Rez2("LokacPrima"))
                    pPodatoci(ImaPodNaDok).Sifra_Oe_WHM = Konv.ObjVoInt(Rez2("Sifra_Oe_Whm"))
                    pPodatoci(ImaPodNaDok).Sifra_Oper = TekParam.ZemiIntOdReader("Sifra_Oper", Rez2)
                    pPodatoci(ImaPodNaDok).NarID = TekParam.ZemiIntOdReader("NarID", Rez2)
                    pPodatoci(ImaPodNaDok).SSCC = Konv.ObjVoStr(Rez2("SSCC_Oznaka"))
                End If
            Loop
            Rez2.Close()

            ' Trims the array to exactly the kept lines; when none were kept, the bound is -1,
            ' which gives an empty array whose UBound is -1.
            LimitPod = ImaPodNaDok
            ReDim Preserve pPodatoci(LimitPod)

            ' When the stored procedure returned no positive line,
            ' BazaMagStavr.KopirajStavkiOdDokr fills pPodatoci from dok instead, and LimitPod
            ' follows the new upper bound.
            If UBound(pPodatoci) < 0 Then
                BazaMagStavr.KopirajStavkiOdDokr(dok, pPodatoci)
                LimitPod = UBound(pPodatoci)
            End If


            lstStavki.PocniCrtanje()
            ' With MaskMagDodajPrevzDok set to "D", only rows with an empty sifart are removed and
            ' the imported lines follow the existing ones; otherwise the whole list is replaced.
            If MaskMagDodajPrevzDok = "D" Then
                lstStavki.BrisiPrazniRediciOdLista("sifart")
            Else
                lstStavki.BrisiLista()
            End If

            ' If the array is still empty, LimitPod is -1 and this loop does not run, leaving just
            ' the blank row added after it.
            For i = 0 To LimitPod
                Rok = pPodatoci(i).AltSerBr
                ' An AltSerBr of "0" is shown as an empty cell.
                If Rok = "0" Then
                    Rok = ""
                End If

                ' SpecOzn is kept only in GS1Plus mode; there, the one shape cleared is a
                ' 23-character value starting with "M", and every other value is kept as read.
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus Then
                    If pPodatoci(i).SpecOzn <> "" Then
                        If pPodatoci(i).SpecOzn.StartsWith("M") Then
                            'iff ima SSC, NE ZEMI SVA SPECNA OZNACNA
                            If pPodatoci(i).SpecOzn.Length = 23 Then
                                pPodatoci(i).SpecOzn = ""
                            End If
                        End If
                    End If
                Else
                    pPodatoci(i).SpecOzn = ""
                End If

                Dim MozenLok As String
                MozenLok = pPodatoci(i).Lokacija
                ' A non-empty MaskMagPrevzForsLok replaces the location of every imported line
                ' with its trimmed value.
                If MaskMagPrevzForsLok <> "" Then
                    MozenLok = MaskMagPrevzForsLok.Trim
                End If

                ' The values must stay in lstStavki's column order; the empty string fills the
                ' column between Sifra_Oe_WHM and Sifra_Oper.
                sStavki = New String() {pPodatoci(i).Sifra_Art, _
                         pPodatoci(i).ImeArt, _
                         pPodatoci(i).EdMera, _
                         pPodatoci(i).Paketi.ToString, _
                         pPodatoci(i).Kolic.ToString, _
                         pPodatoci(i).LotBr, _
                         pPodatoci(i).ImaKomerc.ToString, _
                         pPodatoci(i).RokRed, _
                         MozenLok, _
                         pPodatoci(i).SifraKatStatus, _
                         pPodatoci(i).SifraKatPak, _
                         pPodatoci(i).LokacPrima, _
                         Rok, _
                         pPodatoci(i).SpecOzn, _
                         pPodatoci(i).SSCC, _
                         pPodatoci(i).Sifra_Oe_WHM.ToString, _
                         "", _
                         pPodatoci(i).Sifra_Oper.ToString, _
                         pPodatoci(i).NarID.ToString}
                lstStavki.DodajRedica(sStavki)
            Next
            ' One blank row is added after the imported lines so the user can keep typing items.
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanje()
            lstStavki.Pocni()
        Catch Exc As Exception
            ' Rez2 may be unset or already closed when the error occurs, so closing it has its own
            ' handler, and the original message is still shown.
            Try
                Rez2.Close()
            Catch Excp As Exception
            End Try
            MessageBox.Show(Exc.Message)
        End Try

        ' Totals are recalculated and focus goes back to the article code, even after a failed
        ' import.
        PrikSumi()

        Me.ActiveControl = Me.txtSifArt
    End Sub

    ''' <summary>
    ''' Chooses the scale form from the KojaFirmaVaga value in VagaKonfig.xml under PatekaKonfig; if
    ''' the file is missing or the value matches none of the three names, VagaLanravanCalnorel is
    ''' used.
    ''' </summary>
    Private Sub cmdOdVaga_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdVaga.Click
        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Ne e zapocnat Dokument")
            Return
        End If

        Dim KojaFirmaVaga As String

        KojaFirmaVaga = ""
        If IO.File.Exists(PatekaKonfig & "VagaKonfig.xml") Then
            KojaFirmaVaga = Zemi.ZemiDrugXML(PatekaKonfig, "VagaKonfig.xml", "KojaFirmaVaga").Trim
        End If

        If KojaFirmaVaga = "ZV" Then
            VagaZV()
        ElseIf KojaFirmaVaga = "LANRAVAN" Then
            VagaLANRAVAN()
        ElseIf KojaFirmaVaga = "CALNOREL" Then
            VagaCALNOREL()
        Else
            VagaLanravanCalnorel()
        End If

    End Sub

    ''' <summary>
    ''' Fills frmOdVaga from the row after the last filled one and shows it modally;
    ''' KolkuNaednasPrazni is set to 1 while the dialog is open and to 10 after it closes.
    ''' </summary>
    Private Sub VagaLanravanCalnorel()
        OdiNaPrvaPraznaStavka()
        lstStavki.KolkuNaednasPrazni(1)

        Try
            ' Under WHMNov10 the form also receives direction, organisational unit and lot
            ' tracking, and the row's lot is passed only when VlIzl is not "V"; without WHMNov10
            ' the lot is always passed.
            If TekParam.WHMNov10 Then
                frmOdVaga.VlIzl = MojDokr.VlIzl
                frmOdVaga.MojaOrgEd = MojDokr.Sifra_oe
                frmOdVaga.LotoviEvid = MojDokr.LotoviEvid
                If MojDokr.VlIzl <> "V" Then
                    frmOdVaga.Lot = lstStavki.Pole("lot", lstStavki.TekRed)
                End If
            Else
                frmOdVaga.Lot = lstStavki.Pole("lot", lstStavki.TekRed)
            End If
            frmOdVaga.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            frmOdVaga.ImeArt = lstStavki.Pole("imeart", lstStavki.TekRed)
        Catch ex As Exception
            ' If reading the row fails, a new lot is generated from the document date, unless the
            ' document type is listed in acTipDokNePredlLot.
            Dim bDefLot As Boolean
            bDefLot = True
            If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
                bDefLot = False
            End If
            If bDefLot Then
                frmOdVaga.Lot = BazaMagStavr.GenerirajLot(Me.txtDatDok.Value, "")
            End If
        End Try
        frmOdVaga.Pak = "1"
        ' ShowDialog blocks until the form closes, and weighings arrive through its Stabilizirano
        ' event in the meantime; clearing Tezina afterwards leaves no old weight for the next
        ' opening.
        frmOdVaga.ShowDialog()
        frmOdVaga.Tezina = ""
        lstStavki.KolkuNaednasPrazni(10)
    End Sub

    Private Sub VagaLANRAVAN()
        OdiNaPrvaPraznaStavka()
        lstStavki.KolkuNaednasPrazni(1)
        Try
            frmOdVagaLANRAVAN.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            frmOdVagaLANRAVAN.ImeArt = lstStavki.Pole("imeart", lstStavki.TekRed)
            frmOdVagaLANRAVAN.Lot = lstStavki.Pole("lot", lstStavki.TekRed)
        Catch ex As Exception
            Dim bDefLot As Boolean
            bDefLot = True
            If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
                bDefLot = False
            End If
            If bDefLot Then
                frmOdVagaLANRAVAN.Lot = BazaMagStavr.GenerirajLot(Me.txtDatDok.Value, "")
            End If
        End Try
        frmOdVagaLANRAVAN.Pak = "1"
        frmOdVagaLANRAVAN.ShowDialog()
        frmOdVagaLANRAVAN.Tezina = ""
        lstStavki.KolkuNaednasPrazni(10)
    End Sub

    ''' <summary>
    ''' Works like VagaLanravanCalnorel for frmOdVagaZV, but also passes the document date and sign,
    ''' reads row fields only when TekRed is above 0, and reads expiry only under WHMNov10.
    ''' </summary>
    Private Sub VagaZV()
        Dim DefLot As Boolean
        DefLot = True
        OdiNaPrvaPraznaStavka()
        lstStavki.KolkuNaednasPrazni(1)

        Try
            ' DefLot is True at this point, so bPrevzemisoKopce simply follows
            ' chCitajVagaF5.Checked.
            If Me.chCitajVagaF5.Checked = DefLot Then
                frmOdVagaZV.bPrevzemisoKopce = True
            Else
                frmOdVagaZV.bPrevzemisoKopce = False
            End If
            frmOdVagaZV.Sifra_Oe = MojDokr.Sifra_oe
            frmOdVagaZV.LotoviEvid = MojDokr.LotoviEvid
            frmOdVagaZV.VlIzl = MojDokr.VlIzl
            frmOdVagaZV.Znak = MojDokr.Znak
            If lstStavki.TekRed > 0 Then
                frmOdVagaZV.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
                frmOdVagaZV.ImeArt = lstStavki.Pole("imeart", lstStavki.TekRed)
                frmOdVagaZV.Lot = lstStavki.Pole("lot", lstStavki.TekRed)
                If TekParam.WHMNov10 Then
                    frmOdVagaZV.Rok = lstStavki.Pole("rokred", lstStavki.TekRed)
                End If
            End If
        Catch ex As Exception
            Dim bDefLot As Boolean
            bDefLot = True
            If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
                bDefLot = False
            End If
            ' Under WHMNov10 no lot is generated here, even for document types that would
            ' otherwise get one.
            If TekParam.WHMNov10 Then
                bDefLot = False
            End If
            If bDefLot Then
                frmOdVagaZV.Lot = BazaMagStavr.GenerirajLot(Me.txtDatDok.Value, "")
            End If
        End Try
        frmOdVagaZV.DatumDok = Me.txtDatDok.Value
        frmOdVagaZV.Pak = "1"
        frmOdVagaZV.ShowDialog()
        frmOdVagaZV.Tezina = ""
        lstStavki.KolkuNaednasPrazni(10)
    End Sub

    Private Sub VagaCALNOREL()
        OdiNaPrvaPraznaStavka()
        lstStavki.KolkuNaednasPrazni(1)
        Try
            frmOdVagaCALNOREL.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            frmOdVagaCALNOREL.ImeArt = lstStavki.Pole("imeart", lstStavki.TekRed)
            frmOdVagaCALNOREL.Lot = lstStavki.Pole("lot", lstStavki.TekRed)
            If TekParam.WHMNov10 Then
                frmOdVagaCALNOREL.Rok = lstStavki.Pole("rokred", lstStavki.TekRed)
            End If
        Catch ex As Exception
            Dim bDefLot As Boolean
            bDefLot = True
            If Array.IndexOf(acTipDokNePredlLot, MojDokr.Sifra_dok) >= 0 Then
                bDefLot = False
            End If
            If bDefLot Then
                frmOdVagaCALNOREL.Lot = BazaMagStavr.GenerirajLot(Me.txtDatDok.Value, "")
            End If
        End Try
        frmOdVagaCALNOREL.Pak = "1"
        frmOdVagaCALNOREL.ShowDialog()
        frmOdVagaCALNOREL.Tezina = ""
        lstStavki.KolkuNaednasPrazni(10)
    End Sub

    ''' <summary>
    ''' Moves to the row after the last row whose sifart is filled, adding a row first if the last
    ''' filled row is also the final row; rows are counted from 1.
    ''' </summary>
    Private Sub OdiNaPrvaPraznaStavka()
        Dim i, ImaPrazni, VkBroj As Integer
        VkBroj = lstStavki.BrojNaRedici
        ImaPrazni = -1
        ' Empty rows between filled ones are skipped over; e.g. with 5 rows where only rows 1 and
        ' 3 are filled, the result is row 4, and with 3 rows all filled, row 4 is added and
        ' selected.
        For i = 1 To VkBroj
            If lstStavki.Pole("sifart", i).Trim <> "" Then
                ImaPrazni = i
            End If
        Next
        ' With no filled row, ImaPrazni stays -1 and the current position is left unchanged.
        If ImaPrazni > 0 Then
            If ImaPrazni = lstStavki.BrojNaRedici Then
                lstStavki.DodajRedica()
            End If
            lstStavki.OdiNaRedicaKolona(ImaPrazni + 1, "sifart")
        End If
    End Sub

    ''' <summary>
    ''' Runs each time frmOdVaga reports a stable weight; only a positive weight is used. It fills
    ''' the entry fields, can print, advances to a new row, and then resets Pak and Tezina for the
    ''' next weighing.
    ''' </summary>
    Private Sub frmOdVaga_Stabilizirano() Handles frmOdVaga.Stabilizirano
        Dim TezVaga As Decimal

        TezVaga = Konv.TxtVoDec(frmOdVaga.Tezina)

        If TezVaga > 0 Then
            txtSifArt.Text = frmOdVaga.SifraArt
            txtImeArt.Text = frmOdVaga.ImeArt
            txtKolic.Text = frmOdVaga.Tezina
            txtPakuv.Text = frmOdVaga.Pak
            txtLot.Text = frmOdVaga.Lot
            txtRokRed.Text = frmOdVaga.Rok

            ' The trimmed lot is written back, so the next weighing in the same session reuses it.
            frmOdVaga.Lot = txtLot.Text.Trim

            If EtikMagPoDekl = "D" Then
                PolniDekl(frmOdVaga.SifraArt)
            End If

            ' Only the first checked print option runs: the immediate label, then the F9 label,
            ' then the identification card.
            If chAvtPecEtik.Checked = True Then
                PecatiOdmaEtiketa()
            ElseIf chAvtPecEtikF9.Checked = True Then
                PecatiOdmaEtiketaF9()
            ElseIf Me.chIdentifKart.Checked Then
                PecatiIdentifKart()
            End If

            ' The next row's sifart is sent back to the form; on a newly added row the read can
            ' fail, which is ignored.
            lstStavki.OdiVoNarednaRedica()
            lstStavki.DodajRedica()
            Try
                frmOdVaga.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            Catch ex As Exception

            End Try
        End If
        frmOdVaga.Pak = "1"
        frmOdVaga.Tezina = ""
    End Sub

    ''' <summary>
    ''' Same steps as the frmOdVaga handler, except that expiry is copied only under WHMNov10.
    ''' </summary>
    Private Sub frmOdVagaZv_Stabilizirano() Handles frmOdVagaZV.Stabilizirano
        Dim TezVaga As Decimal

        TezVaga = Konv.TxtVoDec(frmOdVagaZV.Tezina)

        If TezVaga > 0 Then
            txtSifArt.Text = frmOdVagaZV.SifraArt
            txtImeArt.Text = frmOdVagaZV.ImeArt
            txtKolic.Text = frmOdVagaZV.Tezina
            txtPakuv.Text = frmOdVagaZV.Pak
            txtLot.Text = frmOdVagaZV.Lot
            If TekParam.WHMNov10 Then
                txtRokRed.Text = frmOdVagaZV.Rok
            End If

            frmOdVagaZV.Lot = txtLot.Text.Trim

            If EtikMagPoDekl = "D" Then
                PolniDekl(frmOdVagaZV.SifraArt)
            End If

            If chAvtPecEtik.Checked = True Then
                PecatiOdmaEtiketa()
            ElseIf chAvtPecEtikF9.Checked = True Then
                PecatiOdmaEtiketaF9()
            ElseIf Me.chIdentifKart.Checked Then
                PecatiIdentifKart()
            End If

            lstStavki.OdiVoNarednaRedica()
            lstStavki.DodajRedica()
            Try
                frmOdVagaZV.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            Catch ex As Exception

            End Try
        End If
        frmOdVagaZV.Pak = "1"
        frmOdVagaZV.Tezina = ""
    End Sub

    ''' <summary>
    ''' Same steps as the frmOdVaga handler without expiry; only Pak is reset here, and Tezina is
    ''' cleared by VagaLANRAVAN after the dialog closes.
    ''' </summary>
    Private Sub frmOdVagaLANRAVAN_Stabilizirano() Handles frmOdVagaLANRAVAN.Stabilizirano
        Dim TezVaga As Decimal

        TezVaga = Konv.TxtVoDec(frmOdVagaLANRAVAN.Tezina)

        If TezVaga > 0 Then
            txtSifArt.Text = frmOdVagaLANRAVAN.SifraArt
            txtImeArt.Text = frmOdVagaLANRAVAN.ImeArt
            txtKolic.Text = frmOdVagaLANRAVAN.Tezina
            txtPakuv.Text = frmOdVagaLANRAVAN.Pak
            txtLot.Text = frmOdVagaLANRAVAN.Lot

            frmOdVagaLANRAVAN.Lot = txtLot.Text.Trim

            If EtikMagPoDekl = "D" Then
                PolniDekl(frmOdVagaLANRAVAN.SifraArt)
            End If

            If chAvtPecEtik.Checked = True Then
                PecatiOdmaEtiketa()
            ElseIf chAvtPecEtikF9.Checked = True Then
                PecatiOdmaEtiketaF9()
            ElseIf Me.chIdentifKart.Checked Then
                PecatiIdentifKart()
            End If

            lstStavki.OdiVoNarednaRedica()
            lstStavki.DodajRedica()
            Try
                frmOdVagaLANRAVAN.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            Catch ex As Exception

            End Try
        End If
        frmOdVagaLANRAVAN.Pak = "1"
    End Sub

    ''' <summary>
    ''' Same steps as the frmOdVaga handler, with expiry copied only under WHMNov10; Tezina is
    ''' cleared by VagaCALNOREL after the dialog closes.
    ''' </summary>
    Private Sub frmOdVagaCALNOREL_Stabilizirano() Handles frmOdVagaCALNOREL.Stabilizirano
        Dim TezVaga As Decimal

        TezVaga = Konv.TxtVoDec(frmOdVagaCALNOREL.Tezina)

        If TezVaga > 0 Then
            txtSifArt.Text = frmOdVagaCALNOREL.SifraArt
            txtImeArt.Text = frmOdVagaCALNOREL.ImeArt
            txtKolic.Text = frmOdVagaCALNOREL.Tezina
            txtPakuv.Text = frmOdVagaCALNOREL.Pak
            txtLot.Text = frmOdVagaCALNOREL.Lot

            If TekParam.WHMNov10 Then
                txtRokRed.Text = frmOdVagaCALNOREL.Rok
            End If

            frmOdVagaCALNOREL.Lot = txtLot.Text.Trim

            If EtikMagPoDekl = "D" Then
                PolniDekl(frmOdVagaCALNOREL.SifraArt)
            End If

            If chAvtPecEtik.Checked = True Then
                PecatiOdmaEtiketa()
            ElseIf chAvtPecEtikF9.Checked = True Then
                PecatiOdmaEtiketaF9()
            ElseIf Me.chIdentifKart.Checked Then
                PecatiIdentifKart()
            End If

            lstStavki.OdiVoNarednaRedica()
            lstStavki.DodajRedica()
            Try
                frmOdVagaCALNOREL.SifraArt = lstStavki.Pole("sifart", lstStavki.TekRed)
            Catch ex As Exception

            End Try
        End If
        frmOdVagaCALNOREL.Pak = "1"
    End Sub
    ''' <summary>
    ''' Starts importing an order into the current document once the user has picked it and its
    ''' organisational unit, type and number have been checked; CistoPrevzOdNar then does the import
    ''' itself.
    ''' </summary>
    Private Sub cmdPrevzNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzNar.Click
        Dim lSoPraznaSost As Boolean
        Dim sBrNar As String
        Dim sOeNar As String
        Dim sTipDok As String

        ' A document loaded from the database is accepted only while no row has an article code; a
        ' document that has not been started is refused.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Dim r As Int32
            Dim ImaPodatoci As Boolean
            ImaPodatoci = False

            For r = 1 To lstStavki.BrojNaRedici
                If lstStavki.Pole("sifart", r).Trim <> "" Then
                    ImaPodatoci = True
                    Exit For
                End If
            Next
            If ImaPodatoci Then
                MsgBox("Moze da se prevzema samo vo NOV dokument")
                Return
            End If
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Return
        End If

        ' The remembered order key is cleared before the new choice, so a cancelled or rejected
        ' pick leaves it empty.
        bSifOeNar = ""
        bSifNar = ""
        bBrNar = ""

        ' The profile values prof_prevz_oe and prof_prevz_dok only preset the picker, and the user
        ' can change them there.
        sOeNar = TekParam.ZemiStr("prof_prevz_oe")
        sTipDok = TekParam.ZemiStr("prof_prevz_dok")

        If TekParam.KojaFirma.Trim = "CALNOREL" Then
            ' For CALNOREL, document type 71 starts from order type 11.
            If Me.txtSifDok.Text.Trim = "71" Then
                sTipDok = "11"
            End If
        End If

        lSoPraznaSost = False

        If Izbor.Opcii("prevz-dok", "OrgEd", sOeNar, "OrgEd", 3, "tipdok", sTipDok, "TipNarac", 3, "prevz-dok-broj", sBrNar, 8) = False Then
            MsgBox("Ne izbra nisto")
            Return
        End If

        ' All three values must parse to integers above 0; e.g. an empty number or "0" is rejected
        ' before the type checks.
        If Konv.TxtVoInt(sBrNar) <= 0 OrElse _
            Konv.TxtVoInt(sOeNar) <= 0 OrElse _
            Konv.TxtVoInt(sTipDok) <= 0 Then
            MsgBox("Neispraven broj na dokument")
            Return
        End If

        ' For CALNOREL, document type 1 accepts order types 10 and 86, and type 71 accepts 10, 11
        ' and 88. Other document types are not checked.
        If TekParam.KojaFirma.Trim = "CALNOREL" Then
            If Me.txtSifDok.Text.Trim = "1" Then
                If sTipDok <> "10" AndAlso sTipDok <> "86" Then
                    MsgBox("Tipot na dokument ne odgovara na narackata (1 so 10,86) (71 so 11,88)")
                    Return
                End If
            ElseIf Me.txtSifDok.Text.Trim = "71" Then
                If sTipDok <> "10" AndAlso sTipDok <> "11" AndAlso sTipDok <> "88" Then
                    MsgBox("Tipot na dokument ne odgovara na narackata (1 so 10,86) (71 so 11,88)")
                    Return
                End If
            End If
        End If

        CistoPrevzOdNar(sOeNar, sTipDok, sBrNar)

    End Sub


End Class
