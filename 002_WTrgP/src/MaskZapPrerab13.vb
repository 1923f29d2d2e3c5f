' Loads, checks and navigates the two item grids of a document form. A dialog-driven
' stored-procedure query fills the first grid. Helper routines check lot dates, warehouse fields
' and negative stock. The navigation and deletion overrides use bPosledenOeDokBroj as the last
' known unit, document and number, and the state of MojRabNal to decide what is allowed.
' MapArtNapolni has to fill MapArtDok before ProvNegZal can subtract already counted quantities;
' without the map, ProvNegZal compares the entered quantity with the shown stock alone. Scale
' input goes out through cmdOdVaga_Click and comes back through the Stabilizirano event, and both
' pick their grid by bGridAktiven2.
Partial Public Class MaskZapPrerab
    Inherits MaskOpst

    ''' <summary>
    ''' Needs a started document. The dialog's values are read back before its Izbra flag is
    ''' checked, so a cancelled dialog leaves the grids untouched.
    ''' </summary>
    Private Sub cmdPredlPoNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPredlPoNar.Click
        If MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        Dim FrmDefPodatNar As New NorrelorPoDatNar("a-qwe", True)

        ' The dialog opens with the first document type from the parameters, empty extra types and
        ' unit, today's date for both ends and S as the ordering value.
        FrmDefPodatNar.txtTipDok.Text = TekParam.ZemiStr("def_podat_tipd1")
        FrmDefPodatNar.txtTipDok2.Text = ""
        FrmDefPodatNar.txtTipDok3.Text = ""
        FrmDefPodatNar.txtTipDok4.Text = ""
        FrmDefPodatNar.txtOrgEd.Text = ""
        FrmDefPodatNar.txtDatumOd.Value = Date.Today
        FrmDefPodatNar.txtDatumDo.Value = Date.Today
        FrmDefPodatNar.txtPodred.Text = "S"

        FrmDefPodatNar.ShowDialog()

        Dim wTipD1 As String = FrmDefPodatNar.txtTipDok.Text
        Dim wTipD2 As String = FrmDefPodatNar.txtTipDok2.Text
        Dim wTipD3 As String = FrmDefPodatNar.txtTipDok3.Text
        Dim wTipD4 As String = FrmDefPodatNar.txtTipDok4.Text
        Dim wOrgEd As String = FrmDefPodatNar.txtOrgEd.Text
        Dim wDatumOd As Date = FrmDefPodatNar.txtDatumOd.Value
        Dim wDatumDo As Date = FrmDefPodatNar.txtDatumDo.Value
        Dim wPodred As String = FrmDefPodatNar.txtPodred.Text
        Dim wVremeOd As Date = FrmDefPodatNar.txtVremeOd.Value
        Dim wVremeDo As Date = FrmDefPodatNar.txtVremeDo.Value

        Dim ima_vreme As Boolean
        ima_vreme = False
        ' The time parts are compared as text with midnight. If either picker holds a nonzero
        ' time, both times are added onto their dates. For example, today plus 08:30:00 becomes
        ' today at 08:30, and the query is then filtered by entry time.
        If wVremeOd.TimeOfDay.ToString <> "00:00:00" Or _
            wVremeDo.TimeOfDay.ToString <> "00:00:00" Then
            ima_vreme = True
            wDatumOd = wDatumOd.AddHours(wVremeOd.Hour)
            wDatumOd = wDatumOd.AddMinutes(wVremeOd.Minute)
            wDatumOd = wDatumOd.AddSeconds(wVremeOd.Second)
            wDatumDo = wDatumDo.AddHours(wVremeDo.Hour)
            wDatumDo = wDatumDo.AddMinutes(wVremeDo.Minute)
            wDatumDo = wDatumDo.AddSeconds(wVremeDo.Second)

        End If

        If FrmDefPodatNar.Izbra = False Then
            Msg.Por("neizbra")
            Exit Sub
        End If

        ' Without a first document type no query runs, and the grids and totals stay as they were.
        If wTipD1 <> "" Then
            Dim cmd1 As System.Data.SqlClient.SqlCommand
            Dim myreader1 As SqlClient.SqlDataReader
            cmd1 = New SqlClient.SqlCommand

            Dim wSiteDok As String
            wSiteDok = ""

            Dim wDokLista As String = ""

            ' Builds a comma-separated list of the non-blank types. For example, types 10, blank,
            ' 12 and blank give "10,12".
            DodTipDok(wDokLista, wTipD1)
            DodTipDok(wDokLista, wTipD2)
            DodTipDok(wDokLista, wTipD3)
            DodTipDok(wDokLista, wTipD4)

            Try

                With cmd1
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZbirniDokumenti"

                    .Parameters.Clear()

                    .Parameters.Add(New SqlClient.SqlParameter("@OdKade", "N"))
                    ' An empty unit code is sent as DBNull rather than as an empty string.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", _
                                        IIf(wOrgEd = "", DBNull.Value, wOrgEd)))
                    .Parameters.Add(New SqlClient.SqlParameter _
                        ("@Sifra_dok_lista", wDokLista))
                    .Parameters.Add(New SqlClient.SqlParameter("@datum_od", wDatumOd))
                    .Parameters.Add(New SqlClient.SqlParameter("@datum_do", wDatumDo))
                    .Parameters.Add(New SqlClient.SqlParameter("@podr", wPodred))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", DBNull.Value))
                    ' The production unit text is passed as typed, even when it is blank.
                    .Parameters.Add(New SqlClient.SqlParameter("@DajCenaOdOE", txtSifOEProiz.Text))


                    ' @PoDatVnes is added only when a time was entered; otherwise the parameter is
                    ' left out entirely.
                    If ima_vreme = True Then
                        .Parameters.Add(New SqlClient.SqlParameter("@PoDatVnes", "D"))
                    End If

                    myreader1 = .ExecuteReader
                End With

                Dim NSt As Int32
                Dim Stav As Int32
                ' Lines are buffered in an array that starts with 51 slots (0 to 50) and grows by
                ' 20 each time it fills. NSt stays -1 until the first row is accepted.
                Dim MaxSt As Int32 = 50

                Dim acStavki(0 To MaxSt) As Stavr

                NSt = -1

                Dim wStavkiAs As String()

                Dim wCenaBezDDV As Decimal

                Dim wKolMat As Decimal
                Dim wTokenKontr As String

                While myreader1.Read = True
                    wKolMat = Konv.ObjVoDec(myreader1("Kolicina"))

                    ' Rows with zero or negative quantity are dropped and take no slot.
                    If wKolMat <= 0 Then
                        'treba da ima nesto
                    Else
                        NSt = NSt + 1
                        If NSt > MaxSt Then
                            MaxSt = MaxSt + 20
                            ReDim Preserve acStavki(0 To MaxSt)
                        End If

                        acStavki(NSt).STSifra_Art = Konv.ObjVoStr(myreader1("Sifra_Art"))
                        acStavki(NSt).STImeArt = Konv.ObjVoStr(myreader1("ImeArt"))
                        acStavki(NSt).STEdMera = Konv.ObjVoStr(myreader1("EdMera"))
                        acStavki(NSt).STPTar = Konv.ObjVoStr(myreader1("Sifra_Tar"))
                        acStavki(NSt).STPOsn = Konv.ObjVoDec(myreader1("ProcOsn"))

                        acStavki(NSt).STKolic = wKolMat
                        acStavki(NSt).STAlt_Kolic = 0
                        acStavki(NSt).STKontrSer = ""

                        ' The price is marked D, meaning it is treated as including tax.
                        acStavki(NSt).STDokCena = Konv.ObjVoDec(myreader1("DokCena"))
                        acStavki(NSt).STDanDokCena = "D"

                        ' When the production grid is set to show prices without tax, the price is
                        ' divided by 1 plus the rate. For example, 118 at 18 percent becomes 100.
                        ' The mark is set to N so the warehouse conversion below does not divide
                        ' it a second time.
                        If chkSoDanokProiz.Checked = False Then
                            acStavki(NSt).STDokCena = acStavki(NSt).STDokCena / (1 + acStavki(NSt).STPOsn / 100)
                            acStavki(NSt).STDanDokCena = "N"
                        End If

                    End If
                End While
                myreader1.Close()

                ' Trims the array to the rows actually accepted. With no rows NSt is -1, the array
                ' becomes empty and the fill loop does not run.
                MaxSt = NSt
                ReDim Preserve acStavki(0 To MaxSt)

                ' Drawing is suspended while the grid is cleared and refilled; its previous lines
                ' are discarded.
                lstStavki.PocniCrtanje()
                lstStavki.BrisiLista()

                For Stav = 0 To MaxSt
                    wCenaBezDDV = acStavki(Stav).STDokCena

                    ' The warehouse price is the price without tax only when the warehouse flag is
                    ' off and the stored price still includes tax; otherwise it equals the
                    ' document price.
                    If chkMagSoDanokProiz.Checked = False AndAlso acStavki(Stav).STDanDokCena = "D" Then
                        wCenaBezDDV = acStavki(Stav).STDokCena / (1 + acStavki(Stav).STPOsn / 100)
                    End If

                    ' Each loaded row gets a fresh control token.
                    wTokenKontr = TokenKontr.DajNov

                    ' The column order must match the grid layout: article, name, unit, alternate
                    ' quantity, an empty fifth column, quantity, document price, warehouse price,
                    ' tariff and rate, followed by blanks, the control serial, the token and more
                    ' blanks.
                    wStavkiAs = New String() _
                              {acStavki(Stav).STSifra_Art, acStavki(Stav).STImeArt, acStavki(Stav).STEdMera, _
                             acStavki(Stav).STAlt_Kolic.ToString, wSiteDok, _
                             Convert.ToString(acStavki(Stav).STKolic), _
                             acStavki(Stav).STDokCena.ToString, Convert.ToString(wCenaBezDDV), _
                             acStavki(Stav).STPTar, Convert.ToString(acStavki(Stav).STPOsn), _
                             "", "", acStavki(Stav).STKontrSer, wTokenKontr, "", "", "", "", ""}

                    lstStavki.DodajRedica(wStavkiAs)

                Next Stav

                ' A trailing blank row is appended after the loaded lines.
                lstStavki.DodajRedica()

                lstStavki.ZavrsiCrtanje()
                lstStavki.Pocni()

            Catch ex As Exception
                ' The reader is closed in its own Try. A failed close, including when the reader
                ' was never opened, is swallowed so the original error message is still shown.
                Try
                    myreader1.Close()
                Catch exCl As Exception

                End Try

                MessageBox.Show(ex.Message)
            End Try

            ' The totals of both grids and their difference are recomputed, even after a load
            ' error.
            PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
            PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked, False)

            PrikRazl()
        End If

        ' Focus returns to the article code box in every path that gets past the dialog.
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' Appends a type to the ByRef list with a comma separator only if it is not blank after
    ''' trimming. The type itself is appended untrimmed.
    ''' </summary>
    Private Sub DodTipDok(ByRef wSiteDok As String, ByVal wTipDok As String)
        If wTipDok.Trim = "" Then Exit Sub

        If wSiteDok <> "" Then
            wSiteDok = wSiteDok + ","
        End If
        wSiteDok = wSiteDok + wTipDok

    End Sub

    ''' <summary>
    ''' Saves the current unit, document code and number as the navigation anchor, but only for a
    ''' defined document, whether new or loaded from the database.
    ''' </summary>
    Private Sub SetPoslOeDokBroj()
        If MojRabNal.SostObj <> SostDataObj.DefiniranNov _
            And MojRabNal.SostObj <> SostDataObj.DefiniranOdBaza Then
            Exit Sub
        End If

        bPosledenOeDokBroj.Sifra_OE = Konv.TxtVoInt(MojRabNal.Sifra_OeTros)
        bPosledenOeDokBroj.Sifra_Dok = Konv.TxtVoInt(MojRabNal.DefSifraDokTros)
        bPosledenOeDokBroj.Broj_dok = Konv.TxtVoInt(MojRabNal.BrojRabN)

    End Sub


    Protected Overrides Sub HandleNavig(ByVal KonKade As String)

        ' If any part of the anchor is zero, it is rebuilt from the current document. A blank unit
        ' falls back to DefProizOrgTrosok, and a blank number becomes 0.
        If bPosledenOeDokBroj.Sifra_OE = 0 _
            Or bPosledenOeDokBroj.Sifra_Dok = 0 _
            Or bPosledenOeDokBroj.Broj_dok = 0 Then

            If MojRabNal.Sifra_OeTros <> "" Then
                bPosledenOeDokBroj.Sifra_OE = Konv.ObjVoInt(MojRabNal.Sifra_OeTros)
            Else
                bPosledenOeDokBroj.Sifra_OE = DefProizOrgTrosok
            End If
            bPosledenOeDokBroj.Sifra_Dok = Konv.TxtVoInt(MojRabNal.DefSifraDokTros)
            If MojRabNal.BrojRabN <> "" Then
                bPosledenOeDokBroj.Broj_dok = Konv.ObjVoInt(MojRabNal.BrojRabN)
            Else
                bPosledenOeDokBroj.Broj_dok = 0
            End If

        End If
        Dim GoNasliDok As OeDokBroj
        Dim Nasol As Boolean
        ' DajNavigDok looks for the next document in direction KonKade from the anchor. On success
        ' the form switches to listing mode, and the document is reset and given the found unit
        ' and number.
        Nasol = UnvListajDok.DajNavigDok(KonKade, bPosledenOeDokBroj, GoNasliDok)

        If Nasol Then
            Me.VoModZaListanje = True
            With MojRabNal
                .Odnovo()
                .Sifra_OeTros = GoNasliDok.Sifra_OE.ToString
                .BrojRabN = GoNasliDok.Broj_dok.ToString
            End With
        End If

    End Sub


    ''' <summary>
    ''' Deletion is refused when strict negative-stock control is on, the cost document warns with D
    ''' or Z, and the stock check fails. With D the user may override through a yes/no prompt that
    ''' defaults to No; with Z there is no override. Otherwise the posted-document check decides.
    ''' </summary>
    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean
        Dim bOk As Boolean = True
        If TekParam.ZabrMinusFors = "D" Then
            If MojRabNal.MojDokrTrosObj.PreduprNeg = "D" _
                Or MojRabNal.MojDokrTrosObj.PreduprNeg = "Z" Then
                bOk = ProvMinusJako.ProvMinusDokr(MojRabNal.MojDokrTrosObj, False, _
                                                  True, True)
                If bOk = False Then
                    If MojRabNal.MojDokrTrosObj.PreduprNeg = "D" Then
                        If Msg.Norrelor("prodolzi", DaNe.Ne, True) = True Then
                            bOk = True
                        End If
                    End If
                End If
                If bOk = False Then Return False
            End If
        End If

        '/proveri minus na dok. tros.

        If ProveriMozeLiPotvrdaZaradiProknizenDok() = False Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Applies only to documents loaded from the database while ProvAzDokr is not N. If either the
    ''' production or the cost document is posted, the user is told and the action is refused.
    ''' </summary>
    Private Function ProveriMozeLiPotvrdaZaradiProknizenDok() As Boolean
        'nema da se potvrdi/zarad2 dok ako e povrzan so proknizen dok

        If ProvAzDokr <> "N" _
           AndAlso MojRabNal.SostObj = SostDataObj.DefiniranOdBaza Then
            If UnvMater.KnizenLiEDok(MojRabNal.DokrID_Proiz) _
                OrElse UnvMater.KnizenLiEDok(MojRabNal.DokrID_Tros) Then
                Msg.Kazi("prokn-dok")
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens a selection list driven by sp_PreglRabNalozi_Gen. An empty choice closes the whole
    ''' form when no order is fixed yet; when one is fixed, it is kept unchanged.
    ''' </summary>
    Private Sub PrasajGenRabotenNalog()
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglRabNalozi_Gen"
                .Parameters.Clear()
            End With
            Dim frmSelek As New frmSelektRabNalGen(cmd, "", "")
            Dim OdbrOe As String
            Dim OdbrBrojNal As String
            Dim OdbrRabNalId As String
            frmSelek.ShowDialog()
            OdbrOe = frmSelek.OdbranOE.Trim
            OdbrBrojNal = frmSelek.OdbranBroj.Trim
            OdbrRabNalId = frmSelek.OdbranRabNalId.Trim
            frmSelek.Close()

            If OdbrOe = "" Then
                If bFixOeNal = "" Then
                    Me.Close()
                    Exit Sub
                Else
                    'Ne smeni nisto
                End If
            Else
                ' The chosen order becomes the fixed order. It is shown in the label, and the
                ' document is flagged through RabNalGenZapTek.
                bFixOeNal = OdbrOe
                bFixBrojNal = OdbrBrojNal
                bFixRabNalId = OdbrRabNalId
                PrikaziFixRabNal()
                MojRabNal.RabNalGenZapTek = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub PrikaziFixRabNal()
        lbltxtBrojRabNal.Text = UnvFormat.OrgEdBrojRabNal(bFixOeNal, bFixBrojNal)
    End Sub


#Region "MapArt ..."
    ''' <summary>
    ''' Builds MapArtDok, the signed quantity per article of the given lines, for later use by
    ''' ProvNegZal. The map is cleared instead when filling is not requested, when strict control
    ''' does not apply, or when there are no lines.
    ''' </summary>
    Public Sub MapArtNapolni(ByVal Napolni As Boolean, ByVal acStavki() As Stavr, _
                             ByVal mZnak As Int32, ByVal wSifOe As String, _
                             ByVal wSifZa As String)

        If Napolni = False Then
            MapArtPrazni()
            Exit Sub
        End If

        If TrebaJakaKontrolaMinus(wSifOe, wSifZa) = False Then
            MapArtPrazni()
            Exit Sub
        End If


        Dim BrArt As Int32
        Dim MaxArt As Int32

        If acStavki Is Nothing Then
            MaxArt = 0
        Else
            MaxArt = acStavki.Length
        End If

        If MaxArt <= 0 Then
            MapArtPrazni()
            Exit Sub
        End If

        MapArtDok = New Hashtable
        MapArtIma = True

        ' Only the sign of mZnak matters. For example, an mZnak of -5 makes a quantity of 3 go
        ' into the map as -3.
        If mZnak < 0 Then
            mZnak = -1
        Else
            mZnak = 1
        End If


        For BrArt = 0 To MaxArt - 1
            ' Each line's signed quantity is added to its article's entry in the previous-quantity
            ' slot, so repeated articles accumulate.
            ProvMinusJako.DodajKolic(MapArtDok, acStavki(BrArt).STSifra_Art, _
                              mZnak * acStavki(BrArt).STKolic, ProvMinusJako.VoKojaKolic.VoKolicPreth)
        Next BrArt

    End Sub

    Private Sub MapArtPrazni()
        MapArtIma = False
        MapArtDok = Nothing
    End Sub

    ''' <summary>
    ''' Returns 0 when no map is active, so callers can subtract the result unconditionally.
    ''' </summary>
    Private Function MapArtNetoIzlez(ByVal wArt As String) As Decimal
        If MapArtIma = False Then Return 0

        Return ProvMinusJako.MapArtNetoIzlez(wArt, MapArtDok)
    End Function

    ''' <summary>
    ''' Strict control applies only when wSifZa is not 2, the negative-stock parameter is D, and the
    ''' cost document warns with D or Z. wSifOe is not consulted.
    ''' </summary>
    Private Function TrebaJakaKontrolaMinus(ByVal wSifOe As String, ByVal wSifZa As String) As Boolean

        Dim bMozenProvMinJako As Boolean = False

        'proveri preducr. negativ stanje

        If wSifZa <> "2" AndAlso TekParam.ZabrMinusFors = "D" Then
            If MojRabNal.MojDokrTrosObj.PreduprNeg = "D" _
                Or MojRabNal.MojDokrTrosObj.PreduprNeg = "Z" Then

                bMozenProvMinJako = True

            End If
        End If
        Return bMozenProvMinJako

    End Function


    ''' <summary>
    ''' Inbound documents (V, or a negative sign) always pass, as do documents without a D or Z
    ''' warning. Otherwise the quantity in txtKolic2, minus the article's net outflow already in the
    ''' map, is compared with the stock shown in lblTekSost2.
    ''' </summary>
    Private Function ProvNegZal(ByVal wArt As String, ByVal OdIzlezOdRed As Boolean) As Boolean
        'proverka pri izleguvanje od Surovini

        If MojRabNal.MojDokrTrosObj.VlIzl = "V" Or MojRabNal.MojDokrTrosObj.Znak < 0 Then Return True

        If MojRabNal.MojDokrTrosObj.PreduprNeg <> "D" _
          AndAlso MojRabNal.MojDokrTrosObj.PreduprNeg <> "Z" Then Return True

        Dim wKolic As Decimal

        wKolic = Konv.TxtVoDec(txtKolic2.Text)


        If wKolic = 0 OrElse wArt = "" Then
            Return True
            'kontrola na negativni zalihi
        End If

        Dim wZnak As Int32 = 1
        If MojRabNal.MojDokrTrosObj.Znak < 0 Then wZnak = -1

        Dim wNaso As Decimal
        ' For example, a quantity of 10 with a map net outflow of 4 gives 6. Against a shown stock
        ' of 5, that exceeds 5 plus the small tolerance, so it is refused.
        wNaso = wZnak * wKolic - MapArtNetoIzlez(wArt)


        Dim wVistZal As Decimal = Konv.TxtVoDec(lblTekSost2.Text)

        ' A result of zero or less always passes, whatever the shown stock.
        If wNaso > 0 AndAlso wNaso > wVistZal + 0.000001 Then
            Beep()
            Msg.Kazi("nedovolna-zaliha")
            Return False
        End If

        Return True

    End Function

#End Region ' MapArt
    ''' <summary>
    ''' An empty date passes. Otherwise the text must be exactly six characters long and must be
    ''' accepted by ProveriDatum; each failure shows its own message.
    ''' </summary>
    Private Function txtRok_Izlez() As Boolean
        If txtPloviRokRed.Text.Trim = "" Then Return True
        If txtPloviRokRed.Text.Length <> 6 Then Msg.Por("mora-ggmmdd") : Return False
        If BazaMagStavr.ProveriDatum(txtPloviRokRed.Text.Substring(0, 6)) = False Then Msg.Por("dat-ok") : Return False
        Return True
    End Function

    ''' <summary>
    ''' Same rule as txtRok_Izlez, applied to the second grid's expiry box.
    ''' </summary>
    Private Function txtRok2_Izlez() As Boolean
        If txtPloviRokRed2.Text.Trim = "" Then Return True
        If txtPloviRokRed2.Text.Length <> 6 Then Msg.Por("mora-ggmmdd") : Return False
        If BazaMagStavr.ProveriDatum(txtPloviRokRed2.Text.Substring(0, 6)) = False Then Msg.Por("dat-ok") : Return False
        Return True
    End Function

    ''' <summary>
    ''' When an empty expiry box is entered with an article chosen, a lot carrying its expiry is
    ''' filled in if lot format D, GS1-128 masks and the R setting all apply. If the box is still
    ''' empty and a WHM expiry kind is set, a value is generated from the document's opening date.
    ''' </summary>
    Private Sub txtPloviRokRed2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPloviRokRed2.Enter
        If txtPloviRokRed2.Text.Trim = "" AndAlso txtSifArt2.Text <> "" Then
            If ProizLotFormatRL = "D" Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                    If TekParam.FormaBarGS1.Lot_RokDatProiz = "R" Then
                        txtPloviRokRed2.Text = MaskMagStavr.DajLotSoRok(txtSifArt2.Text, _
                                                                txtDatDok.Value)
                    End If
                End If
            End If
        End If

        If txtPloviRokRed2.Text.Trim = "" AndAlso txtSifArt2.Text <> "" _
            AndAlso TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso _
            WHMKakovRokProiz <> "" Then
            txtPloviRokRed2.Text = BazaMagStavr.GenerirajWHMRokProiz(txtSifArt2.Text, _
                                                    WHMKakovRokProiz, _
                                                    MojRabNal.Datum_Otv)
        End If
    End Sub


    ''' <summary>
    ''' Walks rows 1 to BrojNaRedici and skips blank article codes. Every article needs a status,
    ''' and with KoiStavki P it also needs an expiry and a location. The first missing value stops
    ''' the walk with a message naming the article.
    ''' </summary>
    Private Function ProvImaSeZaWHM(ByVal lstOpst As NasLstEd, ByVal KoiStavki As String) As Boolean
        With lstOpst
            Dim TekRedica As Int32
            Dim SifraArt As String
            For TekRedica = 1 To .BrojNaRedici
                SifraArt = .Pole("sifart", TekRedica).Trim
                If SifraArt <> "" Then
                    If .Pole("sts", TekRedica) = "" Then
                        Msg.Por("mora-status", "art. " & SifraArt)
                        Return False
                    End If
                    If KoiStavki = "P" Then
                        If .Pole("rokred", TekRedica) = "" Then
                            Msg.Por("mora-ggmmdd", "art. " & SifraArt)
                            Return False
                        End If
                        If .Pole("whmlokac", TekRedica).Trim = "" Then
                            Msg.Por("VnLokacija", "art. " & SifraArt)
                            Return False
                        End If
                    End If
                    ' An empty control serial is copied from the expiry field, also for rows
                    ' checked without P.
                    If .Pole("kontrser", TekRedica) = "" Then .Stavi("kontrser", TekRedica, .Pole("rokred", TekRedica))
                End If

            Next TekRedica

        End With
        Return True
    End Function


#Region "frmOdVaga..."

    ''' <summary>
    ''' Uses bGridAktiven2 to choose the grid, the warehouse unit, the lot and the direction. The
    ''' second grid is outbound (I). The first grid is inbound (V) and may force the document's lot.
    ''' A positive warehouse unit on the document wins; otherwise the unit box is used, which
    ''' WHM_Def_Org replaces unless it is empty or S.
    ''' </summary>
    Private Sub cmdOdVaga_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdVaga.Click
        Dim frClo As NasLstEd

        Dim bPripToLot As Boolean
        Dim wPripLot As String
        bPripToLot = False
        wPripLot = ""
        Dim wOdeTip As String

        Dim GridPo2 As Boolean = bGridAktiven2
        Dim StRed As Int32 = 0
        Dim NaStav As Boolean = False


        If MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Ne e zapocnat Dokument")
            Exit Sub
        End If

        Dim WhmStav As String
        Dim SifraArt As String
        Dim ImeArt As String
        Dim RokRed As String
        Dim wLotoviEvid As String

        Dim PripToWhmIzl As Boolean = False

        If GridPo2 = True Then
            frClo = lstStavki2
            ' StRed is TekRed plus one, matching the one-based row numbering that Pole uses in
            ' this class.
            StRed = frClo.TekRed + 1
            bPripToLot = False
            wPripLot = ""
            wOdeTip = "I"

            If MojRabNal.Sifra_Oe_Whm_Tros > 0 Then
                WhmStav = Konv.ObjVoStr(MojRabNal.Sifra_Oe_Whm_Tros)
                PripToWhmIzl = True
            Else
                WhmStav = txtSifOETros.Text.Trim
                PripToWhmIzl = False
            End If
            If TekParam.WHM_Def_Org <> "" _
                AndAlso TekParam.WHM_Def_Org <> "S" _
                AndAlso Not PripToWhmIzl Then
                WhmStav = TekParam.WHM_Def_Org
            End If

            NaStav = False
            wLotoviEvid = MojRabNal.LotoviEvidTros
        Else
            frClo = lstStavki
            StRed = frClo.TekRed + 1
            If Not MojRabNal.Lot Is Nothing AndAlso MojRabNal.Lot.Trim <> "" _
            AndAlso TrebaLotZabrana() Then
                bPripToLot = True
                wPripLot = MojRabNal.Lot
            End If
            wOdeTip = "V"
            If MojRabNal.Sifra_Oe_Whm_Proiz > 0 Then
                WhmStav = Konv.ObjVoStr(MojRabNal.Sifra_Oe_Whm_Proiz)
                PripToWhmIzl = True
            Else
                WhmStav = txtSifOEProiz.Text.Trim
                PripToWhmIzl = False
            End If
            If TekParam.WHM_Def_Org <> "" _
                AndAlso TekParam.WHM_Def_Org <> "S" _
                AndAlso Not PripToWhmIzl Then
                WhmStav = TekParam.WHM_Def_Org
            End If

            NaStav = True
            wLotoviEvid = MojRabNal.LotoviEvidProiz
        End If

        ' With no current row the article fields are sent empty. With a row, the lot comes from
        ' its control serial unless the document lot was forced.
        If StRed > 0 Then
            If bPripToLot = False Then wPripLot = frClo.Pole("kontrser", StRed)
            SifraArt = frClo.Pole("sifart", StRed)
            ImeArt = frClo.Pole("imeart", StRed)
            RokRed = frClo.Pole("rokred", StRed)
        Else
            SifraArt = "" : ImeArt = "" : RokRed = ""
        End If

        UnvVaga.VagaZV(frClo, "sifart", SifraArt, ImeArt, wPripLot, RokRed, txtDatDok.Value, _
                       frmOdVagaZV, WhmStav, wLotoviEvid, wOdeTip, 1, bPripToLot, NaStav)

    End Sub

    ''' <summary>
    ''' Handles a stable scale reading by passing the active grid's entry controls to
    ''' frmOdVagaZVStabilizirano. The status is taken from row 1 of that grid, not from the current
    ''' row.
    ''' </summary>
    Private Sub frmOdVagaZv_Stabilizirano() Handles frmOdVagaZV.Stabilizirano
        Dim ClOdv As NasLstEd
        Dim wSts As String
        Dim wSifArt As TugaSifra
        Dim wImeArt As OpstTextBox
        Dim wKolic As NumTextBox
        Dim wPakuv As NumTextBox
        Dim wKontrSer As OpstTextBox
        Dim wRokRed As OpstTextBox
        Dim wLokac As OpstTextBox
        Dim wKatSts As TugaSifra
        If bGridAktiven2 = True Then
            ClOdv = lstStavki2
            wSifArt = txtSifArt2
            wImeArt = txtImeArt2
            wKolic = txtKolic2
            wPakuv = txtPakuv2
            wKontrSer = txtPloviKontrSer2
            wRokRed = txtPloviRokRed2
            wLokac = txtLokac2
            wKatSts = txtPloviKatSts2
            wSts = ClOdv.Pole("sts", 1)
        Else
            ClOdv = lstStavki
            wSifArt = txtSifArt
            wImeArt = txtImeArt
            wKolic = txtKolic
            wPakuv = txtPakuv
            wKontrSer = txtPloviKontrSer
            wRokRed = txtPloviRokRed
            wLokac = txtLokac
            wKatSts = txtPloviKatSts
            wSts = ClOdv.Pole("sts", 1)
        End If

        UnvVaga.frmOdVagaZVStabilizirano(frmOdVagaZV, wSifArt, wImeArt, wKolic, _
            wPakuv, wKontrSer, wRokRed, wKatSts, _
            wSts, wLokac, chAvtPecEtik.Checked, ClOdv, "sifart")
    End Sub

#End Region ' frmOdVaga...

    ''' <summary>
    ''' Upper-cases the location and always accepts it.
    ''' </summary>
    Private Function txtLokac_Izlez() As Boolean
        txtLokac.Text = txtLokac.Text.ToUpper
        Return True
    End Function


    ''' <summary>
    ''' F12 opens the WHM location list for the production warehouse unit, chosen the same way as in
    ''' cmdOdVaga_Click. A blank unit or an empty choice does nothing.
    ''' </summary>
    Private Sub txtPloviLokac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLokac.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim wOeLok As String = ""
            Dim wOdbran As String
            Dim PripToWhmIzl As Boolean = False

            If MojRabNal.Sifra_Oe_Whm_Proiz > 0 Then
                wOeLok = Konv.ObjVoStr(MojRabNal.Sifra_Oe_Whm_Proiz)
                PripToWhmIzl = True
            Else
                wOeLok = txtSifOEProiz.Text.Trim
                PripToWhmIzl = False
            End If
            If TekParam.WHM_Def_Org <> "S" _
                AndAlso TekParam.WHM_Def_Org <> "" _
                AndAlso Not PripToWhmIzl Then
                wOeLok = TekParam.WHM_Def_Org
            End If

            If wOeLok.Trim = "" Then Exit Sub
            Dim frmLokaciji As New frmMatic("WHMLOKACIJA", wOeLok, "S")
            frmLokaciji.ShowDialog()
            wOdbran = frmLokaciji.Odbrano
            If wOdbran = "" Then Exit Sub
            ' Text from the first space on is dropped. Enter is then sent so the form moves on as
            ' if the code had been typed.
            Dim Pos As Int32 = wOdbran.IndexOf(" ")
            If Pos > 0 Then
                wOdbran = wOdbran.Split(" "c)(0)
            End If
            txtLokac.Text = wOdbran.Trim
            SendKeys.Send(vbCr)
        End If
    End Sub

End Class
