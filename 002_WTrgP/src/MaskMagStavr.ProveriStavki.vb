' Turns the rows of an editable grid into stock-document item records, checks them against
' warehouse settings and stores them on the current document (MojDokr). It also prints labels and
' identification cards from the single-item entry fields, reads scale weights into the quantity
' field, and copies header fields into MojDokr as each one is validated. ProveriStavki is the main
' path: it reads each grid row through Pole with a 1-based row index, builds MagStavrStav entries,
' enforces required fields in the newer warehouse mode, lets InteliPopolniSifra_Oe_WHM process the
' array, then classifies SSCC codes before assigning the array to the document. The printing
' methods share one preparation step: quantity and packages are read from text, a package count of
' 0 becomes 1, and a special designation is derived with OdLotVoSpecOzn.
Imports System.Data.SqlClient

Partial Public Class MaskMagStavr
    Inherits MaskOpst

#Region "Vo klasata se instanciraat objekti od definiranite kontroli od Dizajnerot"

#End Region

#Region "Member variables"

#End Region

#Region "Lista_Stavki"

    ''' <summary>
    ''' Looks up the stored values of one article on the current document with a stored procedure
    ''' and writes them to the ByRef parameters. Returns True only when a row was read. It returns
    ''' False when the document ID is below 1, when no row comes back, or on any exception, and
    ''' callers must then not rely on the ByRef values.
    ''' </summary>
    Private Function ImaOdStavr(ByVal wSifArt As String, ByRef wDokCena As Decimal, ByRef wDanDokCena As String, ByRef wMagCena As Decimal, ByRef wDanMagCena As String, ByRef wTar As String, ByRef wPOsn As Decimal, ByRef wTros As String, ByRef wDobav As String, ByRef wKontrSer As String) As Boolean

        ' A DokrID below 1 is treated as having no stored items, so the database is not queried
        ' and the outputs stay untouched.
        If MojDokr.DokrID < 1 Then
            Return False
        End If

        Dim dtr As SqlDataReader
        Dim cmd As New SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniStavr_DokrIDArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", MojDokr.DokrID))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

                dtr = .ExecuteReader
            End With

            With dtr
                ' Only the first row is read, so further rows for the same article are ignored.
                ' The reader is closed in both branches before the method returns.
                If .Read Then
                    wDokCena = Konv.ObjVoDec(.Item("DokCena"))
                    wDanDokCena = Konv.ObjVoStr(.Item("DanDokCena"))
                    wMagCena = Konv.ObjVoDec(.Item("MagCena"))
                    wDanMagCena = Konv.ObjVoStr(.Item("DanMagCena"))
                    wTar = Konv.ObjVoStr(.Item("PTar"))
                    wPOsn = Konv.ObjVoDec(.Item("POsn"))
                    wTros = Konv.ObjVoStr(.Item("Tros"))
                    wDobav = Konv.ObjVoStr(.Item("Dobav"))
                    wKontrSer = Konv.ObjVoStr(.Item("KontrSer"))

                    .Close()
                Else
                    .Close()
                    Return False
                End If
            End With

        Catch ex As Exception
            ' Connection, procedure and conversion errors all end in False. If a conversion throws
            ' partway through, the outputs assigned before it keep their new values.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Builds the document's item array from the grid and returns False at the first row that fails
    ''' a check, after showing a message. In that case MojDokr's item arrays are left as they were.
    ''' On success it assigns the finished array to both MagStavr and DokrMagStavr.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd) As Boolean

        'Populiraj dokr.Stavki  od Lista

        Dim ListRowCount, Rbr, slobbr As Integer

        ' Pole takes a 1-based row index, which is why every read below uses Rbr + 1.
        ListRowCount = lstOpst.BrojNaRedici

        ' Starts as an empty array (upper bound -1), so the SSCC loop and the final assignment
        ' still work when the grid has no rows.
        Dim wStavkiArr(-1) As BazaMagStavr.MagStavrStav

        Dim Arr() As String
        Dim maxArr As Integer

        Dim WSM As String
        Dim wDecSer As String
        Dim wKol As Decimal

        Dim WS As Boolean

        ' When WS is True, rows get no WMS unit and InteliPopolniSifra_Oe_WHM is skipped.
        WS = WHM_Star_Sistem(MojDokr.Sifra_oe)

        If ListRowCount > 0 Then
            ' The array is sized to upper bound ListRowCount, one slot more than needed, and
            ' trimmed later. Example: 5 grid rows with 3 article codes give slots 0..5, trimmed to
            ' 0..2, with STRbr values 1, 2 and 3.
            ReDim wStavkiArr(ListRowCount)
            slobbr = -1

            For Rbr = 0 To ListRowCount - 1

                ' Rows with a blank article code are skipped, so STRbr numbering stays contiguous
                ' among the kept rows.
                If lstOpst.Pole("sifart", Rbr + 1).Trim() <> "" Then

                    slobbr += 1
                    With wStavkiArr(slobbr)
                        .STRbr = slobbr + 1
                        .Sifra_Art = lstOpst.Pole("sifart", Rbr + 1).Trim()
                        .Kolic = Konv.TxtVoDec(lstOpst.Pole("kolic", Rbr + 1))

                        .Paketi = Konv.TxtVoDec(lstOpst.Pole("pakuv", Rbr + 1))
                        ' A package count of 0 is replaced by 1. The printing methods below apply
                        ' the same rule.
                        If .Paketi = 0 Then
                            .Paketi = 1
                        End If

                        ' When MagSerBr is "D", the lot column goes straight into SpecOzn and
                        ' LotBr is left empty. Otherwise the lot is kept and SpecOzn is derived
                        ' from lot, article, quantity, factor, packages, an extra marking and the
                        ' expiry value.
                        If MagSerBr = "D" Then
                            .SpecOzn = lstOpst.Pole("lot", Rbr + 1)
                            .LotBr = ""
                        Else
                            .LotBr = lstOpst.Pole("lot", Rbr + 1)


                            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus Then
                                WSM = lstOpst.Pole("specozn", Rbr + 1)
                                ' In GS1Plus mode the grid's specozn value is passed on as the
                                ' extra marking, except for a 23-character value starting with
                                ' "M", which is dropped.
                                If WSM <> "" AndAlso WSM.StartsWith("M") AndAlso WSM.Length = 23 Then
                                    WSM = ""
                                End If
                            Else
                                WSM = ""
                            End If

                            .SpecOzn = BazaMagStavr.OdLotVoSpecOzn(lstOpst.Pole("lot", Rbr + 1), .Sifra_Art, .Kolic, Konv.TxtVoDec(lstOpst.Pole("faktor", Rbr + 1)), .Paketi, WSM, lstOpst.Pole("rokred", Rbr + 1), False)
                        End If

                        .RokRed = lstOpst.Pole("rokred", Rbr + 1).Trim()

                        .SifraKatPak = lstOpst.Pole("katpak", Rbr + 1).Trim()
                        .SifraKatStatus = lstOpst.Pole("katstatus", Rbr + 1).Trim()

                        ' Swaps the location columns when all of these hold: newer WMS mode on,
                        ' LotoviEvid not "X", Sifra_Za "3" and a negative Znak. If LotoviImaPrim
                        ' is also not "X", "lokac" goes to LokacPrima and "lokprima" to Lokacija;
                        ' otherwise only Lokacija is set, from "lokac". In every other case the
                        ' columns map straight across.
                        If TekParam.WHMNov10 AndAlso MojDokr.LotoviEvid <> "X" AndAlso MojDokr.Sifra_Za = "3" AndAlso MojDokr.Znak < 0 Then
                            If MojDokr.LotoviImaPrim <> "X" Then
                                .LokacPrima = lstOpst.Pole("lokac", Rbr + 1).Trim().ToUpper()
                                .Lokacija = lstOpst.Pole("lokprima", Rbr + 1).Trim().ToUpper()
                            Else
                                .Lokacija = lstOpst.Pole("lokac", Rbr + 1).Trim().ToUpper()

                            End If
                        Else
                            .Lokacija = lstOpst.Pole("lokac", Rbr + 1).Trim().ToUpper()
                            .LokacPrima = lstOpst.Pole("lokprima", Rbr + 1).Trim().ToUpper()
                        End If

                        .AltSerBr = ""

                        ' AltSerBr is kept only when its text converts to a positive number, so
                        ' "12.5" is stored while "0" leaves it empty.
                        If MojDokr.AltKolicDali = "D" Then
                            wDecSer = lstOpst.Pole("altserbr", Rbr + 1).Trim()
                            wKol = Konv.TxtVoDec(wDecSer)
                            If wKol > 0 Then
                                .AltSerBr = lstOpst.Pole("altserbr", Rbr + 1).Trim()
                            End If
                        End If


                        ' These checks run only when WHMNov10 is on and PocDatWHM10 is later than
                        ' Konv.DefDatum. They test location, status, lot and expiry in that order,
                        ' and each failure names the article and the 1-based row before aborting.
                        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
                            WSM = lstOpst.Pole("katstatus", Rbr + 1).Trim()

                            If lstOpst.Pole("lokac", Rbr + 1).Trim() = "" Then
                                Msg.Por("VnLokacija", "art. " + lstOpst.Pole("sifart", Rbr + 1) + " - " + (Rbr + 1).ToString)
                                Return False
                            End If

                            If WSM = "" Then
                                Msg.Por("mora-status", "art. " + lstOpst.Pole("sifart", Rbr + 1) + " - " + (Rbr + 1).ToString)
                                Return False
                            End If

                            If lstOpst.Pole("lot", Rbr + 1).Trim() = "" Then
                                Msg.Por("mora-lot", "art. " + lstOpst.Pole("sifart", Rbr + 1) + " - " + (Rbr + 1).ToString)
                                Return False
                            End If

                            If lstOpst.Pole("rokred", Rbr + 1).Trim() = "" Then
                                Msg.Por("mora-ggmmdd", "art. " + lstOpst.Pole("sifart", Rbr + 1) + " - " + (Rbr + 1).ToString)
                                Return False
                            End If

                            ' For VlIzl "I", the user is asked whether to continue when the status
                            ' record loads and its MozeProdazba is "N". The default answer Ne
                            ' aborts. If the status record cannot be loaded, no prompt appears.
                            If MojDokr.VlIzl = "I" Then
                                Dim katSt As New BazaKatStatus
                                Dim seg As Greski

                                If katSt.Podigni(WSM, PodigniOpcii.Postoecki, seg) AndAlso katSt.MozeProdazba = "N" Then
                                    If Not Msg.Norrelor("nemoze-isporaka", "art.: " + lstOpst.Pole("sifart", Rbr + 1) + " Da se prodolzi", DaNe.Ne) Then
                                        Return False
                                    End If
                                End If
                            End If

                            ' A receiving location is required only when Sifra_Za is "3",
                            ' MagStPrenPrima_MagSt is not "N" and LotoviImaPrim is not "X".
                            If MojDokr.Sifra_Za = "3" AndAlso TekParam.MagStPrenPrima_MagSt <> "N" AndAlso MojDokr.LotoviImaPrim <> "X" Then
                                If lstOpst.Pole("lokprima", Rbr + 1).Trim() = "" Then
                                    Msg.Por("VnLokacija", "art. " + lstOpst.Pole("sifart", Rbr + 1) + " - " + (Rbr + 1).ToString)
                                    Return False
                                End If
                            End If

                        End If

                        ' WHMSys "D" and the grid's WMS unit are set only outside the old system
                        ' and in the newer WMS mode. In all other cases both are cleared.
                        If WS Then
                            .WHMSys = ""
                            .Sifra_Oe_WHM = 0
                        Else
                            If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
                                .WHMSys = "D"
                                .Sifra_Oe_WHM = Konv.TxtVoInt(lstOpst.Pole("sifra_oe_whm", Rbr + 1).Trim())
                            Else
                                .WHMSys = ""
                                .Sifra_Oe_WHM = 0
                            End If
                        End If

                        .SSCC = lstOpst.Pole("sscc", Rbr + 1).Trim()

                    End With
                End If
            Next

            ' Trims the array to the filled entries. If no row had an article code, slobbr is
            ' still -1 and the array ends up empty.
            ReDim Preserve wStavkiArr(slobbr)
        End If

        ' Runs under the same conditions that set WHMSys to "D". A False result shows a message
        ' and aborts before MojDokr is updated.
        If WS = False AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then

            If InteliPopolniSifra_Oe_WHM(wStavkiArr) = False Then
                MsgBox("Nedefiniran magacin od WMS")
                Return False
            End If

        End If

        ' Arr collects the distinct SSCC codes already marked "VAS" and starts empty.
        maxArr = -1
        ReDim Arr(maxArr)

        ' SSCC classification runs only when DaliSSCC is "D" and the document's VlIzl is "V".
        If TekParam.DaliSSCC = "D" AndAlso MojDokr.VlIzl = "V" Then

            Dim TGO As Boolean


            For Rbr = 0 To UBound(wStavkiArr)
                If wStavkiArr(Rbr).SSCC <> "" Then
                    Dim WhmSystem As String
                    ' Only rows whose SSCC lookup succeeds are marked; the others keep their
                    ' VnesiSSCCMatic unchanged. WhmSystem "2" with a positive Znak gives "I" and
                    ' "S" gives "VA". Any other value, including "2" with Znak 0 or below, gives
                    ' "VAS" for the first occurrence of a code and "VA" for repeats. Example:
                    ' codes A, A, B give VAS, VA, VAS.
                    If BazaTenokSSCC.DajSSCC_IArt(wStavkiArr(Rbr).Sifra_Art.Trim(), wStavkiArr(Rbr).SSCC.Trim(), WhmSystem) Then
                        If WhmSystem = "2" AndAlso MojDokr.Znak > 0 Then
                            wStavkiArr(Rbr).VnesiSSCCMatic = "I"
                        Else
                            If WhmSystem = "S" Then
                                wStavkiArr(Rbr).VnesiSSCCMatic = "VA"
                            Else
                                TGO = True

                                ' slobbr is reused here as the index into Arr; its role as a row
                                ' counter ended with the trim above.
                                For slobbr = 0 To maxArr
                                    If wStavkiArr(Rbr).SSCC = Arr(slobbr) Then
                                        wStavkiArr(Rbr).VnesiSSCCMatic = "VA"
                                        TGO = False
                                    End If
                                Next slobbr

                                If TGO Then
                                    wStavkiArr(Rbr).VnesiSSCCMatic = "VAS"
                                    maxArr += 1
                                    ReDim Preserve Arr(maxArr)
                                    Arr(maxArr) = wStavkiArr(Rbr).SSCC
                                End If
                            End If


                        End If

                    End If


                End If

            Next

        End If

        MojDokr.MagStavr = wStavkiArr
        MojDokr.DokrMagStavr = wStavkiArr

        Return True
    End Function

    ''' <summary>
    ''' Prints an identification card for the item currently in the entry fields. It derives the
    ''' special designation the same way as grid rows (no extra marking, last argument False), loads
    ''' the article for its name, and passes these with the customer label, lot, quantity and
    ''' document date to KontrListPriemOdma.
    ''' </summary>
    Private Sub PecatiIdentifKart()

        Dim cmd As New SqlCommand
        Dim mojArt As BazaArtikl
        Dim seg As Greski

        Dim cFak As Decimal = Konv.TxtVoDec(txtFaktor.Text)
        Dim bNazivArt, bKup, bLot As String
        Dim wKolic, wPaketi As Decimal
        Dim bSifArt As String = txtSifArt.Text.Trim
        Dim bSpecOzn As String
        wKolic = Konv.TxtVoDec(txtKolic.Text)
        wPaketi = Konv.TxtVoDec(txtPakuv.Text)
        If wPaketi = 0 Then
            wPaketi = 1
        End If
        bSpecOzn = BazaMagStavr.OdLotVoSpecOzn(txtLot.Text, bSifArt, wKolic, cFak, wPaketi, "", txtRokRed.Text, False)
        Dim bDatum As DateTime = txtDatDok.Value


        bKup = lblImeKup.Text
        bLot = txtLot.Text
        mojArt = New BazaArtikl
        Dim bTrosOe As String = txtSifOETros.Text

        With mojArt
            .Podigni(bSifArt, PodigniOpcii.Postoecki, seg)
            bNazivArt = .ImeArt
        End With
        IzvMater.KontrListPriemOdma("P", txtSifOETros.Text, txtSifDok.Text, txtBrDok.Text, TipObrazec.Faktura, False, 1, "", DaNe.Da, bSpecOzn, bLot, bNazivArt, bKup, wKolic, bSifArt, bDatum)

    End Sub


    ''' <summary>
    ''' Prints a label for the current entry. In GS1_128 mode the template path is the program
    ''' folder plus "Etiketi\GS1\GS128", the article's label type and ".xml"; label type "A" gives
    ''' ...\Etiketi\GS1\GS128A.xml. With a label type, origin data looked up by lot is passed to the
    ''' extended PecEtikGS1 constructor. Outside GS1_128 mode a plain PecEtik is used with the
    ''' package count as an integer.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa()

        Dim Datum, DatumRagjanje, DatumRasekuv As Date
        Dim WZemjo, WOdgledano, WZaklano, WR_NazivEtik As String

        Dim cFak As Decimal = Konv.TxtVoDec(txtFaktor.Text)
        Dim wKolic, wPaketi As Decimal
        Dim bSifArt As String = txtSifArt.Text.Trim
        Dim bSpecOzn As String
        wKolic = Konv.TxtVoDec(txtKolic.Text)
        wPaketi = Konv.TxtVoDec(txtPakuv.Text)
        If wPaketi = 0 Then
            wPaketi = 1
        End If

        WZemjo = ""
        WOdgledano = ""
        WZaklano = ""
        WR_NazivEtik = ""
        Datum = Nothing
        Dim WRaseceno As String = ""
        DatumRasekuv = Nothing
        Dim Uvoznik As String = ""
        DatumRagjanje = Nothing
        Dim Dopolnitelno As String = ""
        Dim VrakotoVo As String = ""
        Dim Rasa As String = ""
        Dim BrMarkMajka As String = ""
        Dim BrSertificZdr As String = ""


        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then


            Dim btsArt As New BazaArtikl
            Dim greska_art As Greski
            Dim wTipEtikaArt As String
            Dim ImePodig As String

            Dim wImeEtik, wImeArtEtik As String

            wImeEtik = PatekaExe + "Etiketi\GS1\"
            wImeArtEtik = "GS128"
            ImePodig = ""

            ' The fields below stay empty or Nothing when the article or the lot record does not
            ' load.
            If btsArt.Podigni(bSifArt, PodigniOpcii.Postoecki, greska_art) Then
                wTipEtikaArt = btsArt.TipEtiketa
                VrakotoVo = btsArt.DeklArt
                ImePodig = btsArt.ImeArt.Trim()

                If wTipEtikaArt <> "" Then

                    Dim btsPodZStoka As New BazaPodZStoka
                    Dim bts As BazaPodZStoka
                    With btsPodZStoka

                        ' The trimmed lot text is the key for loading the origin record.
                        If .Podigni(txtLot.Text.Trim(), PodigniOpcii.Postoecki, greska_art) Then
                            bts = btsPodZStoka
                            WZemjo = bts.RodenoVo
                            WOdgledano = bts.OdgledanoVo
                            WZaklano = bts.ZaklanoVo
                            Datum = bts.DatumKol
                            WRaseceno = bts.RasecenoVo
                            DatumRasekuv = bts.Dat_Rasekuv
                            Uvoznik = bts.Uvoznik
                            DatumRagjanje = bts.DatumRagj
                            Rasa = bts.Rasa.Trim()
                            BrMarkMajka = bts.BrMarkMajka.Trim()
                            BrSertificZdr = bts.BrSertifZdr.Trim()


                        End If

                        ' The label-type suffix is added even when no origin record was found for
                        ' the lot.
                        wImeArtEtik = wImeArtEtik + wTipEtikaArt
                    End With

                End If


            End If
            ' Only the GS1 path passes True as the last OdLotVoSpecOzn argument. All other callers
            ' in this class pass False.
            bSpecOzn = BazaMagStavr.OdLotVoSpecOzn(txtLot.Text, bSifArt, wKolic, cFak, wPaketi, "", txtRokRed.Text, True)

            ' If the article did not load, wTipEtikaArt is Nothing, which VB compares as equal to
            ' "", so the basic GS128.xml template is used without origin data.
            If wTipEtikaArt <> "" Then
                Dim etikGS1 As New PecEtikGS1(Me, bSifArt, ImePodig, bSpecOzn, txtLot.Text.Trim(), txtRokRed.Text.Trim(), 1, wKolic, wImeEtik + wImeArtEtik + ".xml", WZemjo, WOdgledano, WZaklano, Datum, WR_NazivEtik, WRaseceno, DatumRasekuv, Uvoznik, Dopolnitelno, VrakotoVo, DatumRagjanje, Rasa, BrMarkMajka, BrSertificZdr)

            Else
                Dim etikGS1 As New PecEtikGS1(Me, bSifArt, ImePodig, bSpecOzn, txtLot.Text.Trim(), txtRokRed.Text.Trim(), 1, wKolic, wImeEtik + wImeArtEtik + ".xml")
            End If
        Else
            Dim SpecOzn As String = BazaMagStavr.OdLotVoSpecOzn(txtLot.Text, bSifArt, wKolic, cFak, wPaketi, "", txtRokRed.Text, False)
            Dim etik As New PecEtik(Me, bSifArt, SpecOzn, txtLot.Text.Trim(), Konv.ObjVoInt(wPaketi))
        End If


    End Sub

    ''' <summary>
    ''' Prints a label for the current entry. In GS1_128 mode it uses PecEtik2 with "EAN128" and an
    ''' empty comment. Otherwise the value text is the quantity plus the unit of measure, with the
    ''' lot on a new line when F9_LotKgr is not "N". The comment is built from declaration rows
    ''' whose Opis is not blank.
    ''' </summary>
    Private Sub PecatiOdmaEtiketaF9()

        Dim i, br As Integer
        Dim stmpVred, DekOpis, DekTekst, Deklar, Komentar As String
        Dim bSifArt As String = txtSifArt.Text.Trim
        Dim wKolic, wPaketi As Decimal

        wKolic = Konv.TxtVoDec(txtKolic.Text)
        wPaketi = Konv.TxtVoDec(txtPakuv.Text)
        If wPaketi = 0 Then
            wPaketi = 1
        End If
        Dim cFak As Decimal = Konv.TxtVoDec(txtFaktor.Text)

        Dim SpecOzn As String = BazaMagStavr.OdLotVoSpecOzn(txtLot.Text, bSifArt, wKolic, cFak, wPaketi, "", txtRokRed.Text, False)

        ' br is the last 0-based row index, so it is -1 for an empty list and the loop below is
        ' skipped.
        br = lstDekl.BrojNaRedici - 1

        DekOpis = ""
        Deklar = ""
        Komentar = ""

        stmpVred = txtKolic.Text.Trim
        Dim etik2 As PecEtik2
        Dim Art As BazaArtikl
        Dim greska As Greski
        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
            etik2 = New PecEtik2(Me, Me.txtSifArt.Text.Trim(), SpecOzn, Komentar.Trim(), Konv.ObjVoInt(wPaketi), DaNe.Nisto, stmpVred.Trim(), "EAN128")
        Else

            Art = New BazaArtikl
            Dim etik As PecEtik
            If Art.Podigni(bSifArt, PodigniOpcii.Postoecki, greska) Then
                If F9_LotKgr = "N" Then
                    stmpVred = stmpVred + " " + Art.EdM
                Else
                    stmpVred = stmpVred + " " + Art.EdM + vbCrLf + txtLot.Text.Trim()
                End If

            End If

            If br >= 0 Then
                For i = 0 To br
                    If lstDekl.Pole("Opis", i + 1).Trim() <> "" Then
                        DekOpis = lstDekl.Pole("Opis", i + 1).Trim()
                        DekTekst = ": " + lstDekl.Pole("Tekst", i + 1).Trim()

                        If DekOpis <> "" Then
                            ' Each row adds a new line "Opis: Tekst", and the final Trim removes
                            ' the leading line break. Rows (A, B) and (blank, C) give just "A: B".
                            Komentar &= vbCrLf & DekOpis & DekTekst
                        End If

                    End If
                Next
            End If

            etik = New PecEtik(Me, txtSifArt.Text.Trim, SpecOzn, Komentar.Trim, Konv.ObjVoInt(wPaketi), DaNe.Nisto, stmpVred.Trim)

        End If

    End Sub

    ''' <summary>
    ''' Works like PecatiOdmaEtiketaF9 but takes article, packages and lot from frmOdVagaZV,
    ''' quantity from wTotal and the factor from bTekFaktor, with no expiry value. Any exception is
    ''' shown in a message box.
    ''' </summary>
    Private Sub PecatiOdmaEtiketaF9Total(ByVal wTotal As Decimal)

        Try
            Dim i, br As Integer
            Dim stmpVred, DekOpis, DekTekst, Deklar, Komentar As String
            Dim bSifArt As String = frmOdVagaZV.SifraArt
            Dim wKolic, wPaketi As Decimal
            Dim sLot As String

            wKolic = wTotal
            wPaketi = Konv.TxtVoDec(frmOdVagaZV.Pak)

            If wPaketi = 0 Then
                wPaketi = 1
            End If


            Dim cFak As Decimal = bTekFaktor

            sLot = frmOdVagaZV.Lot

            Dim SpecOzn As String = BazaMagStavr.OdLotVoSpecOzn(sLot, bSifArt, wKolic, cFak, wPaketi, "", "", False)

            br = lstDekl.BrojNaRedici - 1

            DekOpis = ""
            Deklar = ""
            Komentar = ""

            ' The printed value text starts from the total itself rather than from the quantity
            ' field.
            stmpVred = Konv.ObjVoStr(wTotal)
            Dim etik2 As PecEtik2
            Dim Art As BazaArtikl
            Dim greska As Greski
            Dim etik As PecEtik
            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                etik2 = New PecEtik2(Me, bSifArt, SpecOzn, Komentar.Trim(), Konv.ObjVoInt(wPaketi), DaNe.Nisto, stmpVred.Trim(), "EAN128")
            Else
                Art = New BazaArtikl
                If Art.Podigni(bSifArt, PodigniOpcii.Postoecki, greska) Then
                    If F9_LotKgr = "N" Then
                        stmpVred = stmpVred + " " + Art.EdM
                    Else
                        stmpVred = stmpVred + " " + Art.EdM + vbCrLf + frmOdVagaZV.Lot
                    End If

                End If

                If br >= 0 Then
                    For i = 0 To br
                        If lstDekl.Pole("Opis", i + 1).Trim() <> "" Then
                            DekOpis = lstDekl.Pole("Opis", i + 1).Trim()
                            DekTekst = ": " + lstDekl.Pole("Tekst", i + 1).Trim()

                            If DekOpis <> "" Then
                                Komentar &= vbCrLf & DekOpis & DekTekst
                            End If

                        End If
                    Next
                End If
                etik = New PecEtik(Me, bSifArt, SpecOzn, Komentar.Trim(), Konv.ObjVoInt(wPaketi), DaNe.Nisto, stmpVred.Trim)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


#End Region

#Region "Odma_Vaga"

    ''' <summary>
    ''' Reads a weight from scale port 1. Only a positive weight overwrites the quantity, formatted
    ''' with up to three decimals and no trailing zeros: 12.5 gives "12.5" and 3.14159 gives
    ''' "3.142". Zero or a negative value leaves the field unchanged.
    ''' </summary>
    Private Sub ProbajCitajOdVaga1()
        Dim tez As Decimal

        tez = MojaVaga.ZemiTezinaOdVagaPort1

        If tez > 0 Then
            txtKolic.Text = tez.ToString("0.###")
        End If


    End Sub

    ''' <summary>
    ''' Same as the port 1 reader, for scale port 2.
    ''' </summary>
    Private Sub ProbajCitajOdVaga2()
        Dim tez As Decimal

        tez = MojaVaga.ZemiTezinaOdVagaPort2

        If tez > 0 Then
            txtKolic.Text = tez.ToString("0.###")
        End If


    End Sub

#End Region

#Region "txt_Validirano"


    ''' <summary>
    ''' This and the other Validated handlers copy each header control into MojDokr as the user
    ''' leaves it, keeping the document object in step with the form.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojDokr.Datum_dok = txtDatDok.Value
    End Sub

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        MojDokr.Sifra_Kup = txtSifra_kup.Text
    End Sub

    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        MojDokr.Sifra_Pat = txtSifra_Pat.Text
    End Sub

    Private Sub txtIdentif_Br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated
        MojDokr.Identif_Br = txtIdentif_br.Text
    End Sub

    ''' <summary>
    ''' On each key press it refreshes the declaration list: filled for the article when article and
    ''' lot are both entered and EtikMagPoDekl is "D", cleared otherwise. Escape returns the grid to
    ''' its "sifra_art" cell and moves focus to the date field.
    ''' </summary>
    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If txtSifArt.Text.Trim <> "" AndAlso txtLot.Text.Trim <> "" AndAlso EtikMagPoDekl = "D" Then
            PolniDekl(txtSifArt.Text.Trim)
        Else
            BrisiDeklLista()
        End If


        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifra_art")
            Me.ActiveControl = Me.txtDatDok
        End If

    End Sub

    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated
        With MojDokr
            .Sifra_oe = txtSifOETros.Text
        End With
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDokr.Broj_dok = txtBrDok.Text.Trim
    End Sub

#End Region

#Region "Enter_Leave, inic_Sostojba"
    ''' <summary>
    ''' Sets the partner label text from VlIzl and calls KomintIliPrima with "P" when Sifra_Za is
    ''' "3", else "K". The work-order number is shown only when TDRabNalLotIma is set and the
    ''' document code is listed in acTDRabNalLot. Hiding the field also clears it, so no stale
    ''' number remains.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated

        MojDokr.Sifra_dok = txtSifDok.Text.Trim

        If MojDokr.VlIzl = "V" Then
            lblSifra_kup.Text = " " + resTek.GetStrRob("mp-Sifra_dob")
        Else
            lblSifra_kup.Text = " " + resTek.GetStrRob("mp-Sifra_kup")
        End If


        If MojDokr.Sifra_Za = "3" Then
            KomintIliPrima("P")
        Else
            KomintIliPrima("K")
        End If
        If TDRabNalLotIma AndAlso Array.IndexOf(acTDRabNalLot, MojDokr.Sifra_dok) >= 0 Then

            txtBrRabNal.Visible = True
            lblBrRabNal.Visible = True
        Else

            txtBrRabNal.Visible = False
            lblBrRabNal.Visible = False
            txtBrRabNal.Text = ""
        End If
    End Sub

    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        ' Fills in the next document number from SledenBroj on entry, but only when the number
        ' field converts to less than 1 and both the unit and document code fields are filled.
        If Konv.TxtVoInt(txtBrDok.Text) < 1 AndAlso txtSifOETros.Text <> "" AndAlso txtSifDok.Text <> "" Then
            txtBrDok.Text = MojDokr.SledenBroj()
        End If
    End Sub

#End Region

End Class
