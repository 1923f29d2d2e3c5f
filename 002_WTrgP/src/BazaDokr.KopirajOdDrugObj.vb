' Loads one document header row from a SqlDataReader into the backing fields, and copies header
' values, item lines and warehouse lines from another BazaDokr into this one. Smesti maps each
' column to a field, usually turning DBNull into an empty string or zero, and reads the key
' columns only when asked. KopirajOdDrugObj copies groups of header fields chosen by its Boolean
' flags, then hands the line arrays to KopirajStavki and KopirajMagStavr. The TekParam settings
' PrevzPovekeDok and DaliPelveLin change behaviour: the first makes item lines and identifiers
' append instead of replace, and the second filters or enriches what is copied.
Imports System.Data.SqlClient
Partial Public Class BazaDokr
    Inherits BazaOpstObj

    ''' <summary>
    ''' Fills the fields from the current reader row, so the caller must already have called Read.
    ''' When DaliSifra is False the three key fields keep their current values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' Key values are trimmed, while Imadodatna below is stored without trimming.
                bSifra_oe = Convert.ToString(sqlRead.Item("Sifra_oe")).Trim
                bSifra_dok = Convert.ToString(sqlRead.Item("Sifra_dok")).Trim
                bBroj_dok = Convert.ToString(sqlRead.Item("Broj_dok")).Trim
            End If
            If sqlRead.Item("Imadodatna") Is DBNull.Value Then
                bImaDodatna = ""
            Else
                bImaDodatna = Convert.ToString(sqlRead.Item("Imadodatna"))
            End If
            If sqlRead.Item("sifra_prim") IsNot DBNull.Value Then
                bSifra_prim = Convert.ToString(sqlRead.Item("Sifra_prim")).Trim
            Else
                bSifra_prim = ""
            End If
            ' Records the customer code as it was loaded, separately from bSifra_prim, which later
            ' code may change.
            bOrigSifra_prim = bSifra_prim

            ' dokrid and Datum_dok are converted without a DBNull check. A null there throws, and
            ' the Catch stops loading, so every field after it keeps its previous value.
            bDokrId = Convert.ToInt32(sqlRead.Item("dokrid"))
            bVlIzl = Konv.ObjVoStr(sqlRead.Item("vlizl"))
            bSifra_Za = Konv.ObjVoStr(sqlRead.Item("Sifra_Za"))
            bSifra_Nal = Konv.ObjVoStr(sqlRead.Item("Sifra_nal"))
            ' A null order number becomes 0 rather than an empty value, so 0 cannot be told apart
            ' from a missing number.
            If sqlRead.Item("Broj_nal") IsNot DBNull.Value Then
                bBroj_Nal = Convert.ToInt32(sqlRead.Item("Broj_nal"))
            Else
                bBroj_Nal = 0
            End If
            bIdentif_Br = Konv.ObjVoStr(sqlRead.Item("identif_br"))
            bIspratnica = Konv.ObjVoStr(sqlRead.Item("Ispratnica"))
            bOpis = Konv.ObjVoStr(sqlRead.Item("Opis"))
            If sqlRead.Item("sifra_kup") IsNot DBNull.Value Then
                bSifra_Kup = Convert.ToString(sqlRead.Item("Sifra_Kup"))
            Else
                bSifra_Kup = ""
            End If
            If sqlRead.Item("sifra_obj") IsNot DBNull.Value Then
                bSifra_Obj = Convert.ToString(sqlRead.Item("Sifra_Obj"))
            Else
                bSifra_Obj = ""
            End If
            If sqlRead.Item("sifra_mest") IsNot DBNull.Value Then
                bSifra_Mest = Convert.ToString(sqlRead.Item("Sifra_mest"))
            Else
                bSifra_Mest = ""
            End If
            bDatum_Dok = Convert.ToDateTime(sqlRead.Item("Datum_dok"))
            bUces = Konv.ObjVoDec(sqlRead.Item("Uces"))
            bKasa = Konv.ObjVoDec(sqlRead.Item("kasa"))
            bKasaPoDDV = Konv.ObjVoDec(sqlRead.Item("KasaPoDDV"))
            bRok = Konv.ObjVoInt(sqlRead.Item("rok"))
            If Not (sqlRead.Item("sifra_pat") Is DBNull.Value) Then
                bSifra_pat = Convert.ToString(sqlRead.Item("sifra_pat"))
            Else
                bSifra_pat = ""
            End If
            bSerBr = Konv.ObjVoStr(sqlRead.Item("SerBr"))
            bKojaSmetka = Konv.ObjVoStr(sqlRead.Item("KojaSmetka"))
            bKto = Konv.ObjVoStr(sqlRead.Item("kto"))
            bKurs = Konv.ObjVoDec(sqlRead.Item("Kurs"))
            If sqlRead.Item("KojaVal") IsNot DBNull.Value Then
                bKojaVal = Convert.ToString(sqlRead.Item("KojaVal"))
            Else
                bKojaVal = ""
            End If
            bToc200 = Konv.ObjVoDec(sqlRead.Item("Toc200"))
            ' bBeseToc200 starts equal to the loaded total, keeping the value as read next to
            ' bToc200.
            bBeseToc200 = bToc200
            bMarza = Konv.ObjVoDec(sqlRead.Item("Marza"))
            bDanok1 = Konv.ObjVoDec(sqlRead.Item("Danok1"))
            bDanok2 = Konv.ObjVoDec(sqlRead.Item("Danok2"))
            bPdanok1 = Konv.ObjVoDec(sqlRead.Item("Pdanok1"))
            bPdanok2 = Konv.ObjVoDec(sqlRead.Item("Pdanok2"))
            bMagvr = Konv.ObjVoDec(sqlRead.Item("Magvr"))
            bMagvrDan = Konv.ObjVoDec(sqlRead.Item("Magvrdan"))
            bPTrosok = Konv.ObjVoDec(sqlRead.Item("PTrosok"))
            bDanDokCena = Konv.ObjVoStr(sqlRead.Item("Dandokcena"))
            bDanMagCena = Konv.ObjVoStr(sqlRead.Item("DanMagCena"))
            bCenaIznos = Konv.ObjVoStr(sqlRead.Item("CenaIznos"))
            bProcMarza = Konv.ObjVoDec(sqlRead.Item("ProcMarza"))
            If Not (sqlRead.Item("tekstposle") Is (DBNull.Value)) Then
                bTekstPosle = Convert.ToString(sqlRead.Item("tekstposle"))
            Else
                bTekstPosle = ""
            End If
            If Not (sqlRead.Item("tekstpred") Is (DBNull.Value)) Then
                bTekstPred = Convert.ToString(sqlRead.Item("tekstpred"))
            Else
                bTekstPred = ""
            End If
            If Not (sqlRead.Item("prenesen") Is DBNull.Value) Then
                bPrenesen = Convert.ToString(sqlRead.Item("prenesen"))
            Else
                bPrenesen = ""
            End If
            If Not (sqlRead.Item("blokiran") Is DBNull.Value) Then
                bBlokiran = Convert.ToString(sqlRead.Item("blokiran"))
            Else
                bBlokiran = ""
            End If
            If Not (sqlRead.Item("kod_danok") Is DBNull.Value) Then
                bKod_Danok = Convert.ToString(sqlRead.Item("kod_danok"))
            Else
                bKod_Danok = ""
            End If
            bNivo = Konv.ObjVoStr(sqlRead.Item("Sifra_Nivo"))
            ' The four order-reference columns (Sifra_OeNar, Sifra_Nar, Broj_Nar, Izrab_Nar) are
            ' stored as strings in the bReal fields, with null giving "".
            If Not (sqlRead.Item("Sifra_OeNar") Is DBNull.Value) Then
                bRealOe = Convert.ToString(sqlRead.Item("Sifra_OeNar"))
            Else
                bRealOe = ""
            End If
            If Not (sqlRead.Item("Sifra_Nar") Is DBNull.Value) Then
                bRealDok = Convert.ToString(sqlRead.Item("Sifra_Nar"))
            Else
                bRealDok = ""
            End If
            If Not (sqlRead.Item("Broj_Nar") Is DBNull.Value) Then
                bRealBroj = Convert.ToString(sqlRead.Item("Broj_Nar"))
            Else
                bRealBroj = ""
            End If
            If Not (sqlRead.Item("Izrab_Nar") Is DBNull.Value) Then
                bRealOper = Convert.ToString(sqlRead.Item("Izrab_Nar"))
            Else
                bRealOper = ""
            End If
            If Not (sqlRead.Item("Spremil") Is DBNull.Value) Then
                bSpremil = Convert.ToString(sqlRead.Item("Spremil")).Trim
            Else
                bSpremil = ""
            End If
            If Not (sqlRead.Item("Usluzna") Is DBNull.Value) Then
                bUsluzna = Convert.ToString(sqlRead.Item("Usluzna"))
            Else
                bUsluzna = ""
            End If
            bDokrStat = Konv.ObjVoStr(sqlRead.Item("Dokr_Stat"))
            bPecFisc = Konv.ObjVoInt(sqlRead.Item("Pec_Fisc"))
            bSpecFormaPec = Konv.ObjVoStr(sqlRead.Item("Spec_Forma_Pec"))
            bSifra_Div = Konv.ObjVoStr(sqlRead.Item("Sifra_Div"))
            bNarIdZatv = Konv.ObjVoInt(sqlRead.Item("NarId_Zatv"))
            bSifra_Prev = Konv.ObjVoStr(sqlRead.Item("Sifra_Prev"))
            bLikvid = Konv.ObjVoStr(sqlRead.Item("Likvid"))
            bPlat_PerDan = Konv.ObjVoDec(sqlRead.Item("Plat_PerDan"))
            bProc_PerDan = Konv.ObjVoDec(sqlRead.Item("Proc_PerDan"))
            bDogBr = Konv.ObjVoStr(sqlRead.Item("DogBr"))
            bSifra_Kor = Konv.ObjVoStr(sqlRead.Item("Sifra_Kor"))
            bSpckStat = Konv.ObjVoStr(sqlRead.Item("Spck_Stat"))
            bDokrZbId = Konv.ObjVoStr(sqlRead.Item("DokrZbId"))
            bBrojProekt = Konv.ObjVoStr(sqlRead.Item("Broj_Proekt"))
            bPrifaten = Konv.ObjVoStr(sqlRead.Item("Prifaten"))
            bDatIspor = Konv.ObjVoDate(sqlRead.Item("Datum_Ispor"))
            bAltBroj = Konv.ObjVoStr(sqlRead.Item("AltBroj"))
            If sqlRead.Item("SSCC_Oznaka") IsNot DBNull.Value Then
                bSSCC_Oznaka = Konv.ObjVoStr(sqlRead.Item("SSCC_Oznaka"))
            Else
                bSSCC_Oznaka = ""
            End If
            bSifra_Mas = Konv.ObjVoStr(sqlRead.Item("Sifra_Mas"))
            ' Only sets the flag. When DaliPelveLin is not "D", bAzMagStavr keeps whatever value it
            ' had.
            If TekParam.DaliPelveLin = "D" Then bAzMagStavr = "D"
            ' This and the remaining columns are still read after the DaliPelveLin check, whatever
            ' its value.
            bSMST = Konv.ObjVoStr(sqlRead.Item("smst"))
            bDatVnes = Konv.ObjVoDate(sqlRead.Item("Datum_Vnes"))
            bVoBrNal_Glk = Konv.ObjVoStr(sqlRead.Item("VoBrNal_Glk"))
            bDokrIDDrFirma = Konv.ObjVoStr(sqlRead.Item("DokrIDDrFirma"))

        Catch ex As Exception
            ' Any failure only shows a message box and returns normally. Fields assigned before
            ' the failing column hold the new row and later ones hold old data, and the caller
            ' gets no error signal.
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies data from DrugObj into this object. DaliIdentif, DaliKomint, DaliZbirni and DaliDan
    ''' each enable one header group, DaliStavki and DaliMagStavr enable the line arrays, and the
    ''' other parameters are passed on to KopirajStavki. Price and text fields are reset whatever
    ''' the flags are.
    ''' </summary>
    Public Sub KopirajOdDrugObj(ByVal DrugObj As BazaDokr, ByVal DaliStavki As Boolean, _
            ByVal DaliIdentif As Boolean, ByVal DaliKomint As Boolean, _
            ByVal DaliZbirni As Boolean, ByVal DaliDan As Boolean, _
            ByVal DaliUslugi As Boolean, ByVal KojaCenaVoDokCena As String, _
            ByVal DaliRabatPoStavki As Boolean, ByVal DaliMagStavr As Boolean)

        If DaliIdentif Then
            ' When several documents are taken over, identifiers build up as a comma list. For
            ' example, "101" followed by a source with "205" gives "101,205"; an empty current
            ' value just takes the source value.
            If TekParam.PrevzPovekeDok = "D" Then
                If bIdentif_Br.Trim = "" Then
                    bIdentif_Br = DrugObj.Identif_Br
                Else
                    bIdentif_Br = bIdentif_Br & "," & DrugObj.Identif_Br
                End If
                If bIspratnica.Trim = "" Then
                    bIspratnica = DrugObj.Ispratnica
                Else
                    bIspratnica = bIspratnica & "," & DrugObj.Ispratnica
                End If
                ' Trims through the properties after concatenation, so any padding on the source
                ' values at the ends of the list is removed.
                Identif_Br = Identif_Br.Trim
                Ispratnica = Ispratnica.Trim
            Else
                bIdentif_Br = DrugObj.Identif_Br
                bIspratnica = DrugObj.Ispratnica
            End If
        End If
        ' Customer, date, payment and currency header fields are copied as a block and overwrite
        ' the existing values.
        If DaliKomint Then
            bOpis = DrugObj.Opis
            bSifra_Kup = DrugObj.Sifra_Kup
            bSifra_Obj = DrugObj.Sifra_Obj
            bSifra_Mest = DrugObj.Sifra_Mest
            bDatum_Dok = DrugObj.Datum_dok
            bUces = DrugObj.Uces
            bKasa = DrugObj.Kasa
            bKasaPoDDV = DrugObj.KasaPoDDV
            bRok = DrugObj.Rok
            bSifra_pat = DrugObj.Sifra_Pat
            bSerBr = DrugObj.SerBr
            bKojaSmetka = DrugObj.KojaSmetka
            bKto = DrugObj.Kto
            bKurs = DrugObj.Kurs
            bKojaVal = DrugObj.KojaVal
            bNivo = DrugObj.Sifra_Nivo
            bDogBr = DrugObj.DogBr
            bSifra_Kor = DrugObj.Sifra_Kor
            bSifra_Prev = DrugObj.Sifra_Prev
            bBrojProekt = DrugObj.Broj_Proekt
            bDatIspor = DrugObj.Datum_Ispor
        End If
        If DaliZbirni Then
            ' bBeseToc200 is reset together with bToc200, so the copied total becomes the new
            ' baseline.
            bToc200 = DrugObj.Toc200
            bBeseToc200 = bToc200
            bMarza = DrugObj.Marza
            bDanok1 = DrugObj.Danok1
            bDanok2 = DrugObj.Danok2
            bPdanok1 = DrugObj.Pdanok1
            bPdanok2 = DrugObj.Pdanok2
            bMagvr = DrugObj.Magvr
            bMagvrDan = DrugObj.MagVrDan
            bPTrosok = DrugObj.PTrosok
        End If
        If DaliDan Then
            bDanDokCena = DrugObj.DanDokCena
            bDanMagCena = DrugObj.DanMagCena
        End If
        ' These four fields are cleared on every call. SerBr is copied even when DaliKomint is
        ' False, so it always follows the source.
        bCenaIznos = ""
        bProcMarza = 0
        bTekstPosle = ""
        bTekstPred = ""
        bSerBr = DrugObj.SerBr
        If TekParam.DaliPelveLin = "D" Then
            bTekstPosle = DrugObj.TekstPosle
            bTekstPred = DrugObj.TekstPred
        End If
        ' Loads the source document's type and stores whether it carries tax in
        ' DrugObj.ImaDanokTipD. This must run before KopirajStavki, which compares that flag with
        ' this object's. If the type is not found, the flag keeps its previous value.
        With New BazaTipDok
            If .Podigni(DrugObj.Sifra_dok, PodigniOpcii.Postoecki, Nothing) Then
                DrugObj.ImaDanokTipD = .ImaDanok
            End If
        End With
        If DaliStavki Then
            ' The Usluzna flag is taken over only when item lines are copied and services are
            ' included.
            KopirajStavki(DrugObj, DaliUslugi, KojaCenaVoDokCena, DaliRabatPoStavki)
            If DaliUslugi Then
                bUsluzna = DrugObj.Usluzna
            End If
        End If
        If DaliMagStavr Then KopirajMagStavr(DrugObj)
    End Sub

    ''' <summary>
    ''' Builds bStavr from DrugObj.Stavki. In append mode (PrevzPovekeDok "D") it keeps the existing
    ''' lines and adds the new ones after them; otherwise it replaces them. Slots are sized for
    ''' every source line, and the array is trimmed at the end to the lines actually written.
    ''' </summary>
    Private Sub KopirajStavki(ByVal DrugObj As BazaDokr, ByVal DaliUslugi As Boolean, ByVal KojaCenaVoDokCena As String, ByVal DaliRabatPoStavki As Boolean)
        Dim I, Baran, J As Integer
        Dim Stavka As Stavr
        Dim NovRed As Boolean
        Dim PomBroj As Integer
        Dim PomStavki() As Stavr
        Dim BrojStavki As Integer
        Dim ArtDat As BazaArtikl
        If DrugObj.Stavki Is Nothing Then
            ' No source lines: in append mode the existing lines stay as they are, otherwise this
            ' document ends up with no lines.
            If (TekParam.PrevzPovekeDok = "D") Then Exit Sub
            bStavr = Nothing
            Exit Sub ' Nema stavki
        End If
        If (TekParam.PrevzPovekeDok = "D") Then
            If bStavr Is Nothing Then
                BrojStavki = 0
            Else
                ' BrojStavki becomes the count of existing lines, and new lines are written after
                ' them.
                BrojStavki = UBound(bStavr) + 1
            End If
            ' Grows the array to hold the existing lines plus all source lines. For example, 3
            ' existing lines and a source with UBound 1 give upper bound 4, which is five slots.
            ReDim Preserve bStavr(BrojStavki + UBound(DrugObj.Stavki))
        Else
            ReDim bStavr(UBound(DrugObj.Stavki))
            BrojStavki = 0
        End If
        If TekParam.DaliPelveLin = "D" Then
            ' For document codes 40 and 41, the source's own Stavki array is rebuilt to hold only
            ' matching articles. This changes DrugObj for the caller as well, not just for this
            ' copy.
            If bSifra_dok = "40" OrElse bSifra_dok = "41" Then
                PomBroj = UBound(DrugObj.Stavki)
                ReDim PomStavki(PomBroj)
                System.Array.Copy(DrugObj.Stavki, PomStavki, PomBroj + 1)
                J = -1
                ' Starts the filtered array empty (upper bound -1). If nothing matches it stays
                ' empty and the copy loop below does not run.
                ReDim DrugObj.Stavki(J)
                For I = 0 To PomBroj
                    ArtDat = New BazaArtikl
                    ' A line whose article cannot be loaded is dropped. Code 40 keeps articles
                    ' with DaliSurov "D", and code 41 keeps those with "N".
                    If ArtDat.Podigni(PomStavki(I).STSifra_Art, PodigniOpcii.Postoecki, Nothing) Then
                        If (bSifra_dok = "40" AndAlso ArtDat.DaliSurov = "D") OrElse _
                                (bSifra_dok = "41" AndAlso ArtDat.DaliSurov = "N") Then
                            J += 1
                            ReDim Preserve DrugObj.Stavki(J)
                            DrugObj.Stavki(J) = PomStavki(I)
                        End If
                    End If
                Next
            End If
        End If
        For I = 0 To UBound(DrugObj.Stavki)
            Stavka = DrugObj.Stavki(I)
            ' Service articles are skipped unless DaliUslugi is set. Skipped lines use no slot,
            ' which is why the array is trimmed after the loop.
            If DaliUslugi OrElse Not DaliUsluga(Stavka.STSifra_Art) Then
                If TekParam.PrevzPovekeDok = "D" Then
                    ' Stavkata moze da se prenese ili cela ili da se prenese
                    ' kolicinata vo postoecka stavka. Treba da se vidi dali ova
                    ' stavka go ima artikalot od vo postoeckite.
                    Baran = -1
                    ' Baran holds the 1-based target row. Because it is set to -1 just above, each
                    ' copied line becomes a new row with NovRed True.
                    If Baran < 0 Then
                        BrojStavki += 1
                        Baran = BrojStavki
                        NovRed = True
                    Else
                        Baran += 1
                        NovRed = False
                    End If
                Else
                    BrojStavki += 1
                    Baran = BrojStavki
                    NovRed = True
                End If
                ' Converts the 1-based row to an array index. STRBr gets the 1-based number, so
                ' numbering carries on after the existing lines: with 3 existing lines the first
                ' copied line gets index 3 and STRBr 4.
                Baran -= 1
                bStavr(Baran).STRBr = Baran + 1
                ' The line direction comes from this document's VlIzl, not from the source line.
                bStavr(Baran).STVlIzl = VlIzl
                bStavr(Baran).STSifra_Art = Stavka.STSifra_Art
                If NovRed Then
                    ' Vo ovoj slucaj prenesuvame cela nova stavka
                    bStavr(Baran).STKolic = Stavka.STKolic
                Else
                    bStavr(Baran).STKolic += Stavka.STKolic
                End If
                ' Without PrevzDanDokCena both price flags are forced to "D" instead of taking the
                ' source's flags.
                If TekParam.PrevzDanDokCena = "D" Then
                    bStavr(Baran).STDanDokCena = Stavka.STDanDokCena
                    bStavr(Baran).STDanMagCena = Stavka.STDanMagCena
                Else
                    ' Vo slucaj da ne mozeme da go koristime ova prashanje bi odgovorile cena so ddv.
                    bStavr(Baran).STDanDokCena = "D"
                    bStavr(Baran).STDanMagCena = "D"
                End If
                ' With KojaCenaVoDokCena "D" the document price is copied; otherwise the source's
                ' warehouse price is used as the document price.
                If KojaCenaVoDokCena = "D" Then
                    bStavr(Baran).STDokCena = Stavka.STDokCena
                Else
                    bStavr(Baran).STDokCena = Stavka.STMagCena
                End If
                bStavr(Baran).STMagCena = Stavka.STMagCena
                bStavr(Baran).STNabCena = Stavka.STNabCena
                bStavr(Baran).STPOsn = Stavka.STPOsn
                bStavr(Baran).STPOsnPren = bStavr(Baran).STPOsn
                bStavr(Baran).STPTar = Stavka.STPTar
                ' The tax base follows the tax flags of the two document types. From a type
                ' without tax ("N") into one with tax, the base and tariff are looked up for this
                ' unit and article, and the copied values are kept if the lookup fails. In the
                ' reverse direction the base is zeroed.
                If DrugObj.ImaDanokTipD = "N" AndAlso Me.ImaDanokTipD <> "N" Then
                    Dim PomDec1 As Decimal, PomDec2 As Decimal, PomOsn As Decimal
                    Dim PomTar As String, PomStr1 As String, PomStr2 As String
                    If UnvMater.NajdiNabcKomercSoa(bSifra_oe, bStavr(Baran).STSifra_Art, False, PomDec1, PomDec2, PomTar, PomOsn, PomStr1, PomStr2) Then
                        bStavr(Baran).STPOsn = PomOsn
                        bStavr(Baran).STPOsnPren = PomOsn
                        bStavr(Baran).STPTar = PomTar
                    End If
                ElseIf DrugObj.ImaDanokTipD <> "N" AndAlso Me.ImaDanokTipD = "N" Then
                    bStavr(Baran).STPOsn = 0
                    bStavr(Baran).STPOsnPren = 0
                End If
                ' Discount fields are copied only on request; otherwise all four are zeroed so no
                ' line discount carries over.
                If DaliRabatPoStavki Then
                    bStavr(Baran).STUces = Stavka.STUces
                    bStavr(Baran).STUcesOsn = Stavka.STUcesOsn
                    bStavr(Baran).STUcesKol = Stavka.STUcesKol
                    bStavr(Baran).STUcesDod = Stavka.STUcesDod
                Else
                    bStavr(Baran).STUces = 0
                    bStavr(Baran).STUcesOsn = 0
                    bStavr(Baran).STUcesKol = 0
                    bStavr(Baran).STUcesDod = 0
                End If
                ' Fixed values are set on every line: amount-price flag "N", tax code "D", and
                ' empty cost, material, unit, supplier and Crr texts. STTros is filled in further
                ' down only when DaliPelveLin is "D".
                bStavr(Baran).STCenaIznos = "N"
                bStavr(Baran).STKod_Danok = "D"
                bStavr(Baran).STKontrSer = ""
                ' The serial control value is kept only when DaliRokKontr is "D"; otherwise it
                ' stays empty.
                If DaliRokKontr = "D" Then bStavr(Baran).STKontrSer = Stavka.STKontrSer
                bStavr(Baran).STTros = ""
                bStavr(Baran).STImeMat = ""
                bStavr(Baran).STEdMera = ""
                bStavr(Baran).STDobav = ""
                bStavr(Baran).STCrr = ""
                bStavr(Baran).STKaloProc = 0
                bStavr(Baran).STAlt_Kolic = Stavka.STAlt_Kolic
                bStavr(Baran).STProc_Rand = Stavka.STProc_Rand
                bStavr(Baran).STTrsCena = Stavka.STTrsCena
                bStavr(Baran).STBrAmbal = Stavka.STBrAmbal
                'novi polinja
                bStavr(Baran).STImeArt = Stavka.STImeArt
                bStavr(Baran).STSEdmera = Stavka.STSEdmera
                bStavr(Baran).STSMatUsl = Stavka.STSMatUsl
                bStavr(Baran).STTezina = Stavka.STTezina
                bStavr(Baran).STSifBoja = Stavka.STSifBoja
                bStavr(Baran).STimeBoja = Stavka.STimeBoja
                bStavr(Baran).STSifVelic = Stavka.STSifVelic
                bStavr(Baran).StImeVelic = Stavka.StImeVelic
                If TekParam.DaliPelveLin = "D" Then
                    bStavr(Baran).STTros = Stavka.STTros
                End If
            End If
        Next
        ' Cuts the array down to the lines actually written, dropping slots left by skipped
        ' services. With zero lines written, the upper bound is -1, which gives an empty array.
        ReDim Preserve bStavr(BrojStavki - 1)
    End Sub

    ''' <summary>
    ''' Replaces the warehouse lines with copies of the source's; unlike item lines, they never
    ''' append. If the source has none, this object's warehouse lines are cleared.
    ''' </summary>
    Private Sub KopirajMagStavr(ByVal DrugObj As BazaDokr)
        If DrugObj.DokrMagStavr Is Nothing Then
            bMagStavr = Nothing
            Exit Sub ' Nema stavki
        End If
        ' Each source row fills one slot, so the array ends up the same length as the source, and
        ' the final ReDim Preserve does not change its length.
        ReDim bMagStavr(UBound(DrugObj.DokrMagStavr))
        Dim Stavka As BazaMagStavr.MagStavrStav
        Dim BrojStavki As Integer = 0
        Dim I As Integer
        For I = 0 To UBound(DrugObj.DokrMagStavr)
            Stavka = DrugObj.DokrMagStavr(I)
            BrojStavki += 1
            Dim Baran As Integer = BrojStavki
            Dim J As Integer = Baran - 1
            ' STRbr numbers the rows from 1 in source order, while J is the 0-based slot. STVlIzl
            ' is taken from this document, the rest from the source row.
            bMagStavr(J).STRbr = Baran
            bMagStavr(J).STVlIzl = VlIzl
            bMagStavr(J).Sifra_Art = Stavka.Sifra_Art
            bMagStavr(J).Kolic = Stavka.Kolic
            bMagStavr(J).EdMera = Stavka.EdMera
            bMagStavr(J).AltSerBr = Stavka.AltSerBr
            bMagStavr(J).LotBr = Stavka.LotBr
            bMagStavr(J).ImaKomerc = Stavka.ImaKomerc
            bMagStavr(J).Lokacija = Stavka.Lokacija
            bMagStavr(J).Paketi = Stavka.Paketi
            bMagStavr(J).RokRed = Stavka.RokRed
            bMagStavr(J).Sifra_Oe_WHM = Stavka.Sifra_Oe_WHM
            bMagStavr(J).SifraKatPak = Stavka.SifraKatPak
            bMagStavr(J).SifraKatStatus = Stavka.SifraKatStatus
            bMagStavr(J).SpecOzn = Stavka.SpecOzn
            bMagStavr(J).WHMSys = Stavka.WHMSys
            bMagStavr(J).LokacPrima = Stavka.LokacPrima
            bMagStavr(J).NarID = Stavka.NarID
            bMagStavr(J).Sifra_Oper = Stavka.Sifra_Oper
            bMagStavr(J).SSCC = Stavka.SSCC
        Next
        ReDim Preserve bMagStavr(BrojStavki - 1)
    End Sub

End Class
