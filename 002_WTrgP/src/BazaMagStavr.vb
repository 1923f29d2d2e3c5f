' Keeps the stock rows of a document (article, quantity, packages, lot, location, SSCC) in the
' array bMagStavr and hooks them into the save, modify, delete and load steps of BazaDokr. A save
' runs on one shared SqlCommand in a fixed order. First come the foreign-currency header and the
' work-order link, then the SSCC records and the document's own rows, and for a transfer a
' mirrored set of rows for the receiving document. Shared helpers build row arrays from orders or
' document items and expand items into lot rows. They also convert between a lot and its special
' mark under the mask chosen in TekParam.PosebniMaski. Loading fills rows from stored-procedure
' readers through one reader mapper.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
''' <summary>
''' Header values used below, such as DokrID, VlIzl, Sifra_oe, Znak, PrimaDokrID and Sifra_prim,
''' come from BazaDokr; the rows themselves live only in bMagStavr.
''' </summary>
Public Class BazaMagStavr
    Inherits BazaDokr
    Public Structure MagStavrStav
        Dim STRbr As Integer
        Dim STVlIzl As String
        Dim Sifra_Art As String
        Dim Kolic As Decimal
        Dim Paketi As Decimal
        Dim SpecOzn As String
        Dim LotBr As String
        Dim Lokacija As String
        Dim SifraKatPak As String
        Dim SifraKatStatus As String
        Dim RokRed As String
        Dim WHMSys As String
        Dim LokacPrima As String
        Dim SSCC As String
        Dim VnesiSSCCMatic As String
        Dim Sifra_Oe_WHM As Integer
        Dim ImeArt As String
        Dim EdMera As String
        Dim ImaKomerc As Decimal
        Dim AltSerBr As String
        Dim Sifra_Oper As Integer
        Dim NarID As Integer
        Dim SMatUsl As String
    End Structure
    ''' <summary>
    ''' Work-order number; when it is "" no work-order link is written by ZacuvajDokRabNal or
    ''' deleted by CistoBrisiDodatno.
    ''' </summary>
    Private bBrRabNal As String
    Private bProiz_Org_Trosok As String
    ''' <summary>
    ''' Lot-evidence setting passed for the receiving document's rows in a transfer, in place of
    ''' LotoviEvid.
    ''' </summary>
    Private bLotoviImaPrim As String

    Public Overrides Function InternoIme() As String
        InternoIme = "MagStavr"
    End Function
    ''' <summary>
    ''' Runs the base reset first, then clears the rows, the work-order number and the receiving lot
    ''' setting so a reused object starts without rows or link.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        MyBase.DrugoReset()
        bMagStavr = Nothing
        bBrRabNal = ""
        bLotoviImaPrim = ""
    End Sub
#Region " ------ ZAPIS ------------- "
    ''' <summary>
    ''' On insert the extra data is written by CistoZacuvajExtraDodatno in its fixed order.
    ''' </summary>
    Protected Overrides Function ZacuvajExtraDodatno(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoZacuvajExtraDodatno(MojCmd)
    End Function
    ''' <summary>
    ''' A modify replaces everything. The work-order link and all rows of both documents are
    ''' deleted, then written again from memory, so a row removed in memory disappears from the
    ''' database. AndAlso skips the write when the delete reports failure.
    ''' </summary>
    Protected Overrides Function IzmeniExtraDodatno(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoBrisiDodatno(MojCmd) AndAlso CistoZacuvajExtraDodatno(MojCmd)
    End Function
    Enum TrebaVoDevizni
        NeTreba = 0
        DevFraVnes = 1
        DevFraIzm = 2
        DevKalkVnes = 3
        DevKalkIzm = 4
    End Enum
    ''' <summary>
    ''' The currency header comes first, and a False stops the save there. The work-order link
    ''' follows, then the SSCC records (only when DaliSSCC is "D" and the link step succeeded), then
    ''' the rows. A failed SSCC step returns False before any row is written.
    ''' </summary>
    Public Function CistoZacuvajExtraDodatno(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If ZacuvajDevizenDok(MojCmd) = False Then Return False
        Dim DaliOk As Boolean
        DaliOk = ZacuvajDokRabNal(MojCmd)
        If DaliOk AndAlso TekParam.DaliSSCC = "D" Then
            DaliOk = ZacuvajSSCC(MojCmd)
        End If
        If DaliOk = False Then Return False
        ' Writes the document's own rows with its org unit, direction, lot setting and sign;
        ' bMagStavr being Nothing writes nothing and counts as success.
        DaliOk = UnvZacuvajMagStavr(MojCmd, DokrID, Sifra_oe, VlIzl, bMagStavr, LotoviEvid, Znak)

        ' Transfer case: when Sifra_Za is "3" and MagStPrenPrima_MagSt is not "N", the same rows
        ' are written again for PrimaDokrID under Sifra_prim with direction "V". Under WHM each
        ' row's Lokacija and LokacPrima are swapped first, so the receiving rows carry the
        ' receiving location in Lokacija. With WHM_Def_Org "S" the WHM org unit is also set to the
        ' receiver's.
        If DaliOk AndAlso Sifra_Za = "3" AndAlso TekParam.MagStPrenPrima_MagSt <> "N" Then
            If TekParam.Whm = "D" Then
                ' The swap changes the elements of bMagStavr itself, so after this save the
                ' in-memory rows hold the swapped locations.
                For i As Integer = 0 To UBound(bMagStavr)
                    If TekParam.WHM_Def_Org = "S" Then bMagStavr(i).Sifra_Oe_WHM = TxtVoInt(Sifra_prim)
                    Dim ZamPomLokac As String
                    ZamPomLokac = bMagStavr(i).Lokacija
                    bMagStavr(i).Lokacija = bMagStavr(i).LokacPrima
                    bMagStavr(i).LokacPrima = ZamPomLokac
                Next
            End If

            ' Uses bLotoviImaPrim as the lot setting and the same Znak as the sending side.
            DaliOk = UnvZacuvajMagStavr(MojCmd, PrimaDokrID, Sifra_prim, "V", bMagStavr, bLotoviImaPrim, Znak)
        End If
        Return DaliOk
    End Function
    ''' <summary>
    ''' Handles each row by VnesiSSCCMatic. "VAS" registers the label via sp_ZacuvajSSCC and then
    ''' its article line, "VA" adds only the article line, and "I" updates the article line. Nothing
    ''' or any other value skips the row. Any exception is shown in a message box and returns False.
    ''' The command type is not set here, so the command must already be set up for stored
    ''' procedures.
    ''' </summary>
    Private Function ZacuvajSSCC(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Try

            For i As Integer = 0 To UBound(bMagStavr)

                If bMagStavr(i).VnesiSSCCMatic IsNot Nothing Then

                    If bMagStavr(i).VnesiSSCCMatic = "VAS" Then
                        With MojCmd
                            .CommandText = "sp_ZacuvajSSCC"
                            .Parameters.Clear()

                            .Parameters.Add(New SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            .Parameters.Add(New SqlParameter("@Upotreben", ""))

                            .ExecuteNonQuery()
                        End With
                    End If

                    If bMagStavr(i).VnesiSSCCMatic = "VAS" Or bMagStavr(i).VnesiSSCCMatic = "VA" Then

                        With MojCmd
                            .CommandText = "sp_ZacuvajSSCC_Artikli"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            ' @Rbr is the array position plus one rather than STRbr; the two agree
                            ' while rows are numbered consecutively from 1.
                            .Parameters.Add(New SqlParameter("@Rbr", i + 1))
                            .Parameters.Add(New SqlParameter("@GTIN", DBNull.Value))
                            .Parameters.Add(New SqlParameter("@LotBr", bMagStavr(i).LotBr))
                            .Parameters.Add(New SqlParameter("@RokRed", bMagStavr(i).RokRed))
                            .Parameters.Add(New SqlParameter("@Kolic", bMagStavr(i).Kolic))
                            .Parameters.Add(New SqlParameter("@Sifra_Art", bMagStavr(i).Sifra_Art))
                            .ExecuteNonQuery()
                        End With

                    End If

                    If bMagStavr(i).VnesiSSCCMatic = "I" Then

                        With MojCmd
                            .CommandText = "sp_IzmeniSSCC_Artikli"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            .Parameters.Add(New SqlParameter("@GTIN", DBNull.Value))
                            .Parameters.Add(New SqlParameter("@LotBr", bMagStavr(i).LotBr))
                            .Parameters.Add(New SqlParameter("@RokRed", bMagStavr(i).RokRed))
                            .Parameters.Add(New SqlParameter("@Kolic", bMagStavr(i).Kolic))
                            .Parameters.Add(New SqlParameter("@Sifra_Art", bMagStavr(i).Sifra_Art))
                            .ExecuteNonQuery()

                        End With

                    End If

                End If

            Next


        Catch err As Exception
            MessageBox.Show(err.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Links the document to work order bBrRabNal, and returns True at once when the number is "".
    ''' Direction "I" sends type "T" and any other direction sends "P". Errors from ExecuteNonQuery
    ''' reach the caller as exceptions.
    ''' </summary>
    Private Function ZacuvajDokRabNal(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        If bBrRabNal = "" Then Return True

        Dim wTipRabStav As String = "P"
        If VlIzl = "I" Then wTipRabStav = "T"

        With MojCmd
            .CommandText = "sp_ZacuvajDokRabNalSoBrNal"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@DokrID", DokrID))
            .Parameters.Add(New SqlParameter("@Broj_RabNal", bBrRabNal))
            .Parameters.Add(New SqlParameter("@Sifra_oe", Sifra_oe))
            .Parameters.Add(New SqlParameter("@Tip_RabStav", wTipRabStav))
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Tros", bProiz_Org_Trosok))
            .Parameters.Add(New SqlParameter("@Datum_dok", Datum_dok))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    ''' <summary>
    ''' Writes a foreign-currency header only when DaliDev is "D" and the object is new
    ''' (SostDataObj.DefiniranNov). Direction "I" calls SP_ZacuvajDevFra and "V" calls
    ''' SP_ZacuvajDevKalk1. Modifying an existing document writes nothing here. It returns True in
    ''' every case, and database errors surface as exceptions.
    ''' </summary>
    Private Function ZacuvajDevizenDok(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim NulaDec As Decimal = 0
        If DaliDev = "D" Then
            If SostObj = SostDataObj.DefiniranNov AndAlso VlIzl = "I" Then

                With MojCmd
                    .CommandText = "SP_ZacuvajDevFra"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_oe", Sifra_oe))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", TxtVoInt16(Sifra_dok)))
                    .Parameters.Add(New SqlParameter("@Broj_DevF", Convert.ToInt32(Broj_dok)))
                    .Parameters.Add(New SqlParameter("@Storno", "N"))
                    .Parameters.Add(New SqlParameter("@Ekst_Br", Identif_Br))
                    .Parameters.Add(New SqlParameter("@Datum_dok", Datum_dok))
                    .Parameters.Add(New SqlParameter("@ECD", ""))
                    .Parameters.Add(New SqlParameter("@Opis", Opis))
                    .Parameters.Add(New SqlParameter("@KojaVal", "001"))
                    .Parameters.Add(New SqlParameter("@Kurs", NulaDec))

                    ' Empty customer, account and order-reference codes are sent as DB NULL
                    ' instead of "".
                    .Parameters.Add(New SqlParameter("@Sifra_kup", IIf(Sifra_Kup = "", System.DBNull.Value, Sifra_Kup)))
                    .Parameters.Add(New SqlParameter("@Kto", IIf(Kto = "", System.DBNull.Value, Kto)))

                    .Parameters.Add(New SqlParameter("@Sifra_nal", TxtVoInt16(Sifra_nal)))
                    .Parameters.Add(New SqlParameter("@Broj_nal", System.DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", TxtVoInt(Broj_dok)))

                    .Parameters.Add(New SqlParameter("@Swift", ""))
                    .Parameters.Add(New SqlParameter("@Ispratnica", ""))

                    .Parameters.Add(New SqlParameter("@Banka", ""))
                    .Parameters.Add(New SqlParameter("@Vozilo", ""))
                    .Parameters.Add(New SqlParameter("@KojaSmetka", DBNull.Value))

                    .Parameters.Add(New SqlParameter("@TekstPosle", ""))
                    .Parameters.Add(New SqlParameter("@Koleti", NulaDec))
                    .Parameters.Add(New SqlParameter("@Bruto", NulaDec))
                    .Parameters.Add(New SqlParameter("@Neto", NulaDec))
                    .Parameters.Add(New SqlParameter("@Rok_Dosp", NulaDec))
                    .Parameters.Add(New SqlParameter("@DevIznos", NulaDec))
                    .Parameters.Add(New SqlParameter("@Paleti", NulaDec))
                    .Parameters.Add(New SqlParameter("@TekstPred", ""))
                    .Parameters.Add(New SqlParameter("@Usluzna", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@DenLogo", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Paritet", DBNull.Value))

                    .Parameters.Add(New SqlParameter("@Sifra_OeNar", IIf(RealOe = "", System.DBNull.Value, RealOe)))
                    .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(RealDok = "", System.DBNull.Value, RealDok)))
                    .Parameters.Add(New SqlParameter("@Broj_Nar", IIf(RealBroj = "", System.DBNull.Value, RealBroj)))

                    ' @DevFraID is an output and @Broj_Devf is in/out, so the procedure can assign
                    ' the id and number; this method does not read either back.
                    .Parameters.Add(New SqlParameter("@DevFraID", SqlDbType.Int))
                    .Parameters("@DevFraID").Direction = ParameterDirection.Output
                    .Parameters("@Broj_Devf").Direction = ParameterDirection.InputOutput

                    .ExecuteNonQuery()

                End With

            ElseIf SostObj = SostDataObj.DefiniranNov AndAlso VlIzl = "V" Then
                With MojCmd

                    ' Most amount fields go in as zero and the number as @Broj_Kalk, which is
                    ' in/out like the number in the other branch.
                    .CommandText = "SP_ZacuvajDevKalk1"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(Sifra_oe)))
                    .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(Broj_dok)))
                    .Parameters.Add(New SqlParameter("@Storno", "N"))
                    .Parameters.Add(New SqlParameter("@Datum_dok", Datum_dok))
                    .Parameters.Add(New SqlParameter("@ECD", ""))
                    .Parameters.Add(New SqlParameter("@Opis", Opis))
                    .Parameters.Add(New SqlParameter("@KojaVal", "001"))
                    .Parameters.Add(New SqlParameter("@Kurs", NulaDec))
                    .Parameters.Add(New SqlParameter("@Sifra_nal", Sifra_nal))
                    .Parameters.Add(New SqlParameter("@Broj_nal", System.DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_dok))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Broj_dok))
                    .Parameters.Add(New SqlParameter("@TrosVoMatFak", NulaDec))
                    .Parameters.Add(New SqlParameter("@NeFaktTros", NulaDec))
                    .Parameters.Add(New SqlParameter("@NeFaktDanok1", NulaDec))
                    .Parameters.Add(New SqlParameter("@NeFaktDanok2", NulaDec))
                    .Parameters.Add(New SqlParameter("@Danok1Opc", NulaDec))
                    .Parameters.Add(New SqlParameter("@Danok2Opc", NulaDec))
                    .Parameters.Add(New SqlParameter("@Prelevman", NulaDec))
                    .Parameters.Add(New SqlParameter("@Prevoz", NulaDec))
                    .Parameters.Add(New SqlParameter("@Osiguruv", NulaDec))
                    .Parameters.Add(New SqlParameter("@Spedicija", NulaDec))
                    .Parameters.Add(New SqlParameter("@BProvizija", NulaDec))
                    .Parameters.Add(New SqlParameter("@Carina", NulaDec))
                    .Parameters.Add(New SqlParameter("@Drugo", NulaDec))
                    .Parameters.Add(New SqlParameter("@PrevozPoTez", NulaDec))
                    .Parameters.Add(New SqlParameter("@Kalo", NulaDec))
                    .Parameters.Add(New SqlParameter("@Kasa", NulaDec))
                    .Parameters.Add(New SqlParameter("@DevKalkID", SqlDbType.Int))
                    .Parameters("@DevKalkID").Direction = ParameterDirection.Output
                    .Parameters("@Broj_Kalk").Direction = ParameterDirection.InputOutput
                    .ExecuteNonQuery()

                End With

            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Before the base deletes the document, its work-order link and the rows of both the document
    ''' and its receiving document are removed.
    ''' </summary>
    Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoBrisiDodatno(MojCmd)
    End Function
    ''' <summary>
    ''' Removes the work-order link only when bBrRabNal is set, then returns the result of deleting
    ''' the rows. A failing sp_BrisiDokRabNal raises an exception rather than returning False.
    ''' </summary>
    Protected Function CistoBrisiDodatno(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean


        If bBrRabNal <> "" Then
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiDokRabNal"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", DokrID))
                .ExecuteNonQuery()
            End With
        End If

        Return CistoCistoBrisiDodatno(MojCmd)

    End Function
    ''' <summary>
    ''' Deletes the own rows first and the receiving document's rows only if that succeeded, so
    ''' False means either call returned a non-zero code or threw.
    ''' </summary>
    Public Function CistoCistoBrisiDodatno(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        Dim DaliOk As Boolean = UnvBrisiMagStavr(MojCmd, DokrID)
        If DaliOk Then DaliOk = UnvBrisiMagStavr(MojCmd, PrimaDokrID)

        Return DaliOk
    End Function
#End Region
#Region " ------ PODIGNI ------------- "
    ''' <summary>
    ''' Replaces bMagStavr with the rows stored under DokrID; a failed load has already shown its
    ''' own message.
    ''' </summary>
    Protected Overrides Sub PodigniVoPodKlasaDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        UnvPodigniMagStavr(cnTek, DokrID, bMagStavr)
    End Sub
#End Region

#Region " ------ KOPIRAJ BAZI ------------- "
    ''' <summary>
    ''' Copies header data, and optionally rows, from order DrugObj, with each flag choosing a
    ''' group. DaliIdentif copies the identifier and clears Ispratnica. DaliCistKomint copies
    ''' customer and object and clears place and Sifra_Kor. DaliKomint copies description, date,
    ''' terms and currency. Kasa is copied only with DaliKasa and is 0 otherwise. Price text, margin
    ''' and the texts are always cleared, and rows come only with DaliStavki.
    ''' </summary>
    Public Sub KopirajMagOdNar(ByVal DrugObj As BazaNaracki, ByVal DaliStavki As Boolean, _
                      ByVal DaliIdentif As Boolean, ByVal DaliKomint As Boolean, _
                      ByVal DaliZbirni As Boolean, ByVal DaliDan As Boolean, _
                      ByVal DaliUslugi As Boolean, ByVal DaliTekCeni As Boolean, ByVal DaliCistKomint As Boolean, _
                      ByVal DaliRabatStav As Boolean, ByVal wNacinZatv As String, ByVal wDaliPakuv As Boolean, ByVal DaliKasa As Boolean, ByVal TipNarBO As String)
        If DaliIdentif Then
            Identif_Br = DrugObj.Identif_Br
            Ispratnica = ""
        End If
        If DaliCistKomint Then
            Sifra_Kup = DrugObj.Sifra_Kup
            Sifra_Obj = DrugObj.Sifra_Obj
            Sifra_Mest = ""
            Sifra_Kor = ""
        End If
        If DaliKomint Then
            Opis = DrugObj.Opis
            Datum_dok = DrugObj.Datum_dok
            Uces = DrugObj.Uces
            KasaPoDDV = 0
            Rok = DrugObj.Rok
            Sifra_Pat = DrugObj.Sifra_Pat
            SerBr = ""
            DogBr = ""
            KojaSmetka = ""
            Kurs = DrugObj.Kurs
            KojaVal = DrugObj.KojaVal
            Sifra_Nivo = DrugObj.Sifra_Nivo
            Broj_Proekt = DrugObj.Broj_Proekt
        End If
        If DaliKasa Then
            Kasa = DrugObj.Kasa
        Else
            Kasa = 0
        End If
        CenaIznos = ""
        ProcMarza = 0
        TekstPosle = ""
        TekstPred = ""
        If DaliStavki Then

            ' Rows are built for this document's own org unit and direction.
            KopirajStavkiOdNar(DrugObj, DaliUslugi, Sifra_oe, DaliTekCeni, DaliRabatStav, wNacinZatv, wDaliPakuv, TipNarBO)
        End If
    End Sub
    ''' <summary>
    ''' Builds rows from the order's items, filtered by wNacinZatv against what is already realized.
    ''' An order without items leaves bMagStavr Nothing. The array is sized to all items and trimmed
    ''' afterwards to the kept count. Kept rows are renumbered 1, 2, … with no gaps left by skipped
    ''' items.
    ''' </summary>
    Private Sub KopirajStavkiOdNar(ByVal DrugObj As BazaNaracki, ByVal DaliUslugi As Boolean, ByVal wSifOe As String, ByVal DaliTekCeni As Boolean, ByVal DaliRabatStav As Boolean, ByVal wNacinZatv As String, ByVal wDaliPakuv As Boolean, ByVal TipNarBO As String)

        If DrugObj.Stavki Is Nothing Then
            bMagStavr = Nothing
            Return
        End If
        ReDim bMagStavr(UBound(DrugObj.Stavki))


        Dim objstava1 As StaNaracki

        Dim ListaTipNarBO() As String = Nothing

        If TipNarBO.Trim <> "" Then
            ListaTipNarBO = TipNarBO.Split(",")
        End If

        Dim uBroj As Integer = 0
        For i As Integer = 0 To UBound(DrugObj.Stavki)
            objstava1 = DrugObj.Stavki(i)
            ' "E" and "C" skip items marked "P" or "D". "D" skips fully realized items and copies
            ' only the rest, and "P" skips items with nothing left but copies the full ordered
            ' quantity. For example, ordered 10 and realized 4 gives 6 under "D" and 10 under "P".
            ' Any other value copies every item at full quantity.
            If (wNacinZatv = "E" OrElse wNacinZatv = "C") AndAlso (objstava1.StRealiziran = "P" OrElse objstava1.StRealiziran = "D") Then Continue For
            If wNacinZatv = "D" AndAlso objstava1.StRealiziran = "D" Then Continue For
            If wNacinZatv = "P" AndAlso objstava1.STKolic - objstava1.StRealKolic <= 0 Then Continue For
            uBroj += 1
            Dim uRbr As Integer = uBroj - 1
            bMagStavr(uRbr).STRbr = uBroj
            bMagStavr(uRbr).STVlIzl = VlIzl
            bMagStavr(uRbr).Sifra_Art = objstava1.STSifra_Art
            bMagStavr(uRbr).ImeArt = objstava1.STImeArt
            bMagStavr(uRbr).EdMera = objstava1.STEdMera
            If wNacinZatv = "D" Then
                bMagStavr(uRbr).Kolic = objstava1.STKolic - objstava1.StRealKolic
            Else
                bMagStavr(uRbr).Kolic = objstava1.STKolic
            End If
            bMagStavr(uRbr).Paketi = objstava1.STPaketi
            bMagStavr(uRbr).LotBr = ""
            ' Each copied row starts with factor 1 and an empty lot, location, categories and
            ' expiry, while SSCC, WHMSys and VnesiSSCCMatic stay Nothing.
            bMagStavr(uRbr).ImaKomerc = 1
            bMagStavr(uRbr).AltSerBr = ""
            bMagStavr(uRbr).SpecOzn = ""
            bMagStavr(uRbr).Lokacija = ""
            bMagStavr(uRbr).LokacPrima = ""
            bMagStavr(uRbr).SifraKatPak = ""
            bMagStavr(uRbr).SifraKatStatus = ""
            bMagStavr(uRbr).RokRed = ""
            bMagStavr(uRbr).Sifra_Oe_WHM = 0
            bMagStavr(uRbr).Sifra_Oper = 0
            bMagStavr(uRbr).NarID = 0

        Next
        ' If no item passes the filter this leaves a zero-length array, not Nothing, so a later
        ' save loops over no rows.
        ReDim Preserve bMagStavr(uBroj - 1)
    End Sub
    ''' <summary>
    ''' Shared variant for any BazaDokr. It copies every item, keeps each item's own direction, and
    ''' sets Paketi to 0 and SSCC to "". The result goes into the ByRef array, which is Nothing when
    ''' the document has no items.
    ''' </summary>
    Public Shared Sub KopirajStavkiOdDokr(ByVal DrugObj As BazaDokr, ByRef MagStavrStavki As MagStavrStav())
        If DrugObj.Stavki Is Nothing Then
            MagStavrStavki = Nothing
            Return
        End If
        ReDim MagStavrStavki(UBound(DrugObj.Stavki))

        Dim objstava1 As Stavr
        Dim uBroj As Integer = 0
        For i As Integer = 0 To UBound(DrugObj.Stavki)
            objstava1 = DrugObj.Stavki(i)
            uBroj += 1
            Dim uRbr As Integer = uBroj - 1
            MagStavrStavki(uRbr).STRbr = uBroj
            MagStavrStavki(uRbr).STVlIzl = objstava1.STVlIzl
            MagStavrStavki(uRbr).Sifra_Art = objstava1.STSifra_Art
            MagStavrStavki(uRbr).ImeArt = objstava1.STImeArt
            MagStavrStavki(uRbr).EdMera = objstava1.STEdMera
            MagStavrStavki(uRbr).Kolic = objstava1.STKolic

            MagStavrStavki(uRbr).Paketi = 0
            MagStavrStavki(uRbr).LotBr = ""
            MagStavrStavki(uRbr).ImaKomerc = 1
            MagStavrStavki(uRbr).AltSerBr = ""
            MagStavrStavki(uRbr).SpecOzn = ""
            MagStavrStavki(uRbr).Lokacija = ""
            MagStavrStavki(uRbr).LokacPrima = ""
            MagStavrStavki(uRbr).SifraKatPak = ""
            MagStavrStavki(uRbr).SifraKatStatus = ""
            MagStavrStavki(uRbr).RokRed = ""
            MagStavrStavki(uRbr).Sifra_Oe_WHM = 0
            MagStavrStavki(uRbr).Sifra_Oper = 0
            MagStavrStavki(uRbr).NarID = 0
            MagStavrStavki(uRbr).SSCC = ""

        Next
        ReDim Preserve MagStavrStavki(uBroj - 1)
    End Sub

#End Region

    ''' <summary>
    ''' The document's rows; Nothing means no rows.
    ''' </summary>
    Private bMagStavr() As MagStavrStav
    ''' <summary>
    ''' The getter returns the internal array itself, so changing its elements changes this
    ''' document's rows. The setter copies element by element. Because MagStavrStav is a structure,
    ''' each element is copied by value and the caller's array stays separate. The existing array is
    ''' reused when lengths match and reallocated otherwise. Assigning Nothing clears the rows.
    ''' </summary>
    Public Property MagStavr() As MagStavrStav()
        Get
            Return bMagStavr
        End Get
        Set(ByVal Value As MagStavrStav())
            If Value Is Nothing Then
                bMagStavr = Nothing
                Return
            End If
            Dim RazmerVal As Integer = UBound(Value)

            If bMagStavr Is Nothing OrElse Value.Length <> bMagStavr.Length Then ReDim bMagStavr(RazmerVal)

            For i As Integer = 0 To RazmerVal
                bMagStavr(i) = Value(i)
            Next
        End Set
    End Property

#Region " ------ TEMPORARY OBJECT ------ "
    ' SERVICEI
    Public Shared Function OdSpecOznVoLot(ByVal wSpecOzn As String, ByVal wLotBr As String) As String
        ' Extracts the lot from a special mark, as the inverse of OdLotVoSpecOzn for each mask. A
        ' mask with no matching form returns "" in the first branch and the mark unchanged in the
        ' final Else.
        Dim vrni As String = ""
        If TekParam.PosebniMaski = PosebniMaskiMozni.LANRAVAN OrElse TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok Then
            ' A 23-character "M" mark is "M", a 6-digit article, a 9-character lot and a
            ' 7-character quantity part, so the lot starts at position 7. For example, "M000123AB
            ' P000012" gives "AB       " with its padding kept. An 18-character mark gives 6
            ' characters from position 7, and other lengths give "".
            If wSpecOzn.Length = 23 AndAlso wSpecOzn.StartsWith("M") Then
                vrni = wSpecOzn.Substring(7, 9)
            ElseIf wSpecOzn.Length = 18 Then
                vrni = wSpecOzn.Substring(7, 6)
            End If
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.CalsaRio Then
            vrni = wSpecOzn

        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex OrElse TekParam.TipWhm = WHMVarijanti.Telnevex Then
            'A00369954000000021141902441 19028600000460 1551203174
            vrni = wLotBr
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.WelbeVio Then
            ' Takes the 12-character lot of the "M"+6+12 form; a mark shorter than 19 characters
            ' makes Substring throw ArgumentOutOfRangeException.
            vrni = wSpecOzn.Substring(7, 12)

        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus Then
            ' GS1Plus decodes only the 23-character "M" form and otherwise falls back to the
            ' separately stored lot wLotBr. GS1_128 always returns wLotBr.
            If wSpecOzn.Length = 23 AndAlso wSpecOzn.StartsWith("M") Then
                vrni = wSpecOzn.Substring(7, 9)
            Else
                vrni = wLotBr
            End If
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
            vrni = wLotBr

        Else
            vrni = wSpecOzn
        End If
        Return vrni
    End Function
    ''' <summary>
    ''' Builds the special mark for a lot under the configured mask. wSpecOznPost, when non-empty,
    ''' is returned unchanged under GS1Plus and GS1_128. The optional last step hands the GS1 fields
    ''' to BarAnalizaGS1 when WHM10 is active.
    ''' </summary>
    Public Shared Function OdLotVoSpecOzn(ByVal wLot As String, ByVal wSifArt As String, ByVal wKolic As Decimal, ByVal wFaktor As Decimal, ByVal wPaketi As Decimal, ByVal wSpecOznPost As String, ByVal wRokRed As String, Optional ByVal wSakamGS1Fors As Boolean = False) As String
        Dim vtoreTo2sep As Boolean = True
        Dim vrni As String = ""
        Dim wIdentifArt As String = ""
        Dim DaliPodTacka As Boolean = True
        Dim DaliPodTockaZaKolicina As Boolean = True
        ' The mark is "M", the article zero-padded to 6, the lot padded or cut to 9, and a
        ' 7-character quantity part. A whole non-zero factor gives "P" and 6 digits: factor 12
        ' with article "123" and lot "AB" yields "M000123AB       P000012". Otherwise the quantity
        ' per package is rounded to 3 places in invariant culture, cut to 7, given a dot if it has
        ' none and zero-padded. For example, 10 over 4 packages gives "00002.5". With no packages
        ' the quantity itself is used.
        If TekParam.PosebniMaski = PosebniMaskiMozni.LANRAVAN OrElse TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok Then
            Dim LotPadRight9 As String = wLot.PadRight(9)
            If LotPadRight9.Length > 9 Then LotPadRight9 = LotPadRight9.Substring(0, 9)

            Dim UdelKolic As String = ""

            If wFaktor <> 0 AndAlso Decimal.Floor(wFaktor) = wFaktor Then
                UdelKolic = "P" & Convert.ToInt32(wFaktor).ToString().PadLeft(6, "0"c)
            Else
                Dim presmetaneKolic As Decimal
                If wPaketi <> 0 Then
                    presmetaneKolic = Math.Round(wKolic / wPaketi, 3)

                    UdelKolic = presmetaneKolic.ToString(System.Globalization.CultureInfo.InvariantCulture)
                Else
                    presmetaneKolic = Math.Round(wKolic, 3)
                    UdelKolic = presmetaneKolic.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
                If UdelKolic.Length > 7 Then UdelKolic = UdelKolic.Remove(7, UdelKolic.Length - 7)
                If UdelKolic.IndexOf("."c) < 0 Then UdelKolic = UdelKolic & "."
                UdelKolic = UdelKolic.PadLeft(7, "0"c)
            End If
            vrni = "M" & wSifArt.PadLeft(6, "0"c) & LotPadRight9 & UdelKolic
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.CalsaRio Then
            vrni = wLot
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex OrElse TekParam.TipWhm = WHMVarijanti.Telnevex Then
            ' Telnevex form: "A", the article padded to 8 digits, then the lot right-aligned in 15
            ' characters.
            vrni = "A" & wSifArt.PadLeft(8, "0"c) & wLot.PadLeft(15)
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.WelbeVio Then
            ' WelbeVio form: "M", the 6-digit article, the lot left-aligned in 12 characters, then
            ' "P" and 3 digits only when the factor is a whole non-zero number.
            vrni = "M" & wSifArt.PadLeft(6, "0"c) & wLot.PadRight(12)
            If wFaktor <> 0 AndAlso Decimal.Floor(wFaktor) = wFaktor Then
                vrni = vrni & "P" & Convert.ToInt32(wFaktor).ToString().PadLeft(3, "0"c)
            End If
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus Then
            ' GS1Plus builds the same "M" mark only when no mark was given.
            If wSpecOznPost = "" Then
                Dim LotPadRight9 As String = wLot.PadRight(9)
                If LotPadRight9.Length > 9 Then LotPadRight9 = LotPadRight9.Substring(0, 9)

                Dim UdelKolic As String = ""

                If wFaktor <> 0 AndAlso Decimal.Floor(wFaktor) = wFaktor Then
                    UdelKolic = "P" & Convert.ToInt32(wFaktor).ToString().PadLeft(6, "0"c)
                Else
                    Dim presmetaneKolic As Decimal
                    If wPaketi <> 0 Then
                        presmetaneKolic = Math.Round(wKolic / wPaketi, 3)

                        UdelKolic = presmetaneKolic.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        presmetaneKolic = Math.Round(wKolic, 3)
                        UdelKolic = presmetaneKolic.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    If UdelKolic.Length > 7 Then UdelKolic = UdelKolic.Remove(7, UdelKolic.Length - 7)
                    If UdelKolic.IndexOf("."c) < 0 Then UdelKolic = UdelKolic & "."
                    UdelKolic = UdelKolic.PadLeft(7, "0"c)
                End If
                vrni = "M" & wSifArt.PadLeft(6, "0"c) & LotPadRight9 & UdelKolic
            Else
                vrni = wSpecOznPost
            End If
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then


            ' Builds a GS1-128 element string, with Chr(29) (ASCII group separator) ending
            ' variable-length fields. It starts with prefix "020" and the 13-character article
            ' identifier, or "240" with the article code when no identifier is found. This happens
            ' only when no mark was given, and a given mark passes through.
            Dim wFormaBarKod As String = "020"
            Dim wLotRaw As String
            ' The date field is RokRed cut to 6, or the lot padded or cut to 6 when RokRed is
            ' blank. It is prefixed with GS1 identifier "15" (best before) when Lot_RokDatProiz is
            ' "R", and "11" (production date) otherwise.
            If wSpecOznPost = "" Then
                If wRokRed.Trim = "" Then
                    wLotRaw = wLot.PadRight(6)
                Else
                    wLotRaw = wRokRed

                End If

                If wLotRaw.Length > 6 Then wLotRaw = wLotRaw.Substring(0, 6)

                If TekParam.FormaBarGS1.Lot_RokDatProiz = "R" Then
                    wLotRaw = "15" & wLotRaw
                Else
                    wLotRaw = "11" & wLotRaw
                End If

                wIdentifArt = ""
                ' With TrebaZaKolicVoAbarKod "D", BazaArtikl.DajBarKodIKolicPaket supplies the
                ' barcode and pack quantity, and a pack quantity of at least 1 replaces wFaktor,
                ' rounded. Otherwise BazaABarPak is searched for a barcode for quantity 1 (only
                ' when the factor is 0), then for the factor, then for 0. The first lookup that
                ' succeeds ends the search, and a non-blank barcode is zero-padded to 13.
                If TekParam.TrebaZaKolicVoAbarKod = "D" Then
                    Dim sKolicNad1 As Decimal = 0
                    BazaArtikl.DajBarKodIKolicPaket(wSifArt, wIdentifArt, sKolicNad1)
                    wIdentifArt = wIdentifArt.PadLeft(13, "0"c)
                    If sKolicNad1 >= 1D Then
                        wFaktor = Math.Round(sKolicNad1, 0)
                    End If
                Else
                    Dim DalimaSpecKolic As Boolean = False
                    Dim BovX As New BazaABarPak
                    BovX.Sifra_Art = wSifArt
                    Dim PockMes As New Greski, BarKOdRec As New BazaABarPak.BarKodovi
                    If BovX.Podigni(True, PodigniOpcii.Postoecki, PockMes) Then
                        If wFaktor = 0 AndAlso BovX.DajBarKodZaKolic(1, BarKOdRec) Then
                            DalimaSpecKolic = True
                            If BarKOdRec.BarKOd IsNot Nothing AndAlso BarKOdRec.BarKOd.Trim <> "" Then wIdentifArt = BarKOdRec.BarKOd.PadLeft(13, "0"c)
                        End If
                        If DalimaSpecKolic = False AndAlso BovX.DajBarKodZaKolic(wFaktor, BarKOdRec) Then
                            DalimaSpecKolic = True
                            If BarKOdRec.BarKOd IsNot Nothing AndAlso BarKOdRec.BarKOd.Trim <> "" Then wIdentifArt = BarKOdRec.BarKOd.PadLeft(13, "0"c)
                        End If
                        If DalimaSpecKolic = False AndAlso BovX.DajBarKodZaKolic(0, BarKOdRec) Then
                            DalimaSpecKolic = True
                            If BarKOdRec.BarKOd IsNot Nothing AndAlso BarKOdRec.BarKOd.Trim <> "" Then wIdentifArt = BarKOdRec.BarKOd.PadLeft(13, "0"c)
                        End If
                    End If
                End If

                ' With no identifier, the form switches to "240", the article code and a
                ' separator, and DaliPodTacka becomes False. The WHM10 step below then passes the
                ' article as additional information instead of an identifier.
                If wIdentifArt.Trim = "" Then
                    wFormaBarKod = "240"
                    wIdentifArt = wSifArt & Chr(29)
                    DaliPodTacka = False

                End If

                Dim wKolicRaw As String

                ' With a whole factor and a whole quantity, the quantity field is "37" plus the
                ' count of units, quantity divided by factor. For example, 24 with factor 6 gives
                ' "374" plus a separator, and the WHM10 step receives the quantity as a count
                ' rather than a net weight. Otherwise "310n" is followed by 6 digits of quantity
                ' per package with n decimals.
                If wFaktor <> 0 AndAlso Decimal.Floor(wFaktor) = wFaktor AndAlso Decimal.Floor(wKolic) = wKolic Then
                    wKolicRaw = "37" & Math.Round((wKolic / wFaktor), 0).ToString & Chr(29)
                    DaliPodTockaZaKolicina = False
                Else
                    Dim wPaketiRaw As Decimal = wPaketi
                    If wPaketiRaw = 0 Then wPaketiRaw = 1

                    Dim DecPosli As Integer = 0

                    ' With DecZaKolic -1 the decimals are counted from the quantity's text,
                    ' skipping trailing zeros: "12.500" counts 1 and "10.05" counts 2. Any other
                    ' setting is used as a fixed count.
                    If TekParam.FormaBarGS1.DecZaKolic = -1 Then
                        Dim wKolArt As String = wKolic.ToString.Trim
                        Do Until wKolArt.Length <= 1
                            Dim ZadnaCifra As String = wKolArt.Substring(wKolArt.Length - 1, 1)
                            If ZadnaCifra = "." OrElse ZadnaCifra = "," Then Exit Do
                            If Not (ZadnaCifra = "0" And DecPosli = 0) Then
                                DecPosli += 1
                            End If
                            wKolArt = wKolArt.Substring(0, wKolArt.Length - 1)
                        Loop
                    Else
                        DecPosli = TekParam.FormaBarGS1.DecZaKolic
                    End If
                    Dim sFormatKolic As String = NumTextBox.NajdiFormat(DecPosli, DecPosli)
                    ' Packages of 0 count as 1. After formatting, both separators are removed, so
                    ' "12.5" becomes "125". A result longer than 6 digits drops the quantity field
                    ' entirely; otherwise it is passed through SrediSifra with 6 and prefixed with
                    ' "310" and the decimal count.
                    wKolicRaw = Math.Round((wKolic / wPaketiRaw), DecPosli).ToString(sFormatKolic)
                    wKolicRaw = wKolicRaw.Replace(".", "")
                    wKolicRaw = wKolicRaw.Replace(",", "")
                    If wKolicRaw.Length > 6 Then
                        wKolicRaw = ""
                    Else
                        wKolicRaw = TekProm.SrediSifra(wKolicRaw, 6)
                        wKolicRaw = "310" & DecPosli.ToString & wKolicRaw
                    End If

                End If

                ' FormaBarKod sets the field order. "LKL" is identifier, date, quantity, then "10"
                ' and the lot, and "LK" has no lot. Any other value is identifier, quantity, date,
                ' then "10", the trimmed lot and a separator when the lot is not blank.
                If TekParam.FormaBarGS1.FormaBarKod = "LKL" Then
                    Dim wLotZaPecatenje As String = ""
                    ' Under LKL a lot longer than 6 whose first six characters equal RokRed (or
                    ' RokRed is empty) prints only the part after a "-" at position 6. This
                    ' matches the "date-mark" lots GenerirajLot makes under LKL: "123456-A7"
                    ' prints "10A7". Without the dash there, no lot field is printed. Other longer
                    ' lots, and short lots with a RokRed, print whole.
                    If wLot.Length > 6 Then
                        If wRokRed = "" OrElse wRokRed = wLot.Substring(0, 6) Then
                            ' ako roced=lot zemi gi site off 7
                            If wLot.Substring(6, 1) = "-" Then wLotZaPecatenje = "10" & wLot.Substring(7)
                        Else
                            wLotZaPecatenje = "10" & wLot.Trim
                        End If
                    ElseIf wRokRed <> "" Then
                        wLotZaPecatenje = "10" & wLot.Trim
                    End If
                    wSpecOznPost = wFormaBarKod & wIdentifArt & wLotRaw & wKolicRaw & wLotZaPecatenje
                ElseIf TekParam.FormaBarGS1.FormaBarKod = "LK" Then

                    wSpecOznPost = wFormaBarKod & wIdentifArt & wLotRaw & wKolicRaw
                Else
                    wSpecOznPost = wFormaBarKod & wIdentifArt & wKolicRaw & wLotRaw

                    If wLot.Trim <> "" Then wSpecOznPost = wSpecOznPost & "10" & wLot.Trim & Chr(29)
                End If

            End If

            vrni = wSpecOznPost

        Else
            vrni = wLot
        End If

        ' BARAM SAKAM PREKU BAZA DA PODDRZAM ISTA APLKACIJA I ZA OBICEN I ZA WHM10
        If wSakamGS1Fors = vtoreTo2sep AndAlso TekParam.Whm = "D" AndAlso TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > DefDatum Then
            Dim wTekstGreska As String = ""
            Dim wMoja As BarAnalizaGS1.ZapisGS1
            Dim wNovGS1 As String = ""

            If DaliPodTacka Then
                wMoja.Identif_Art = wIdentifArt.Trim
            Else
                wMoja.DodatnaInformacija = wSifArt.Trim
            End If
            If DaliPodTockaZaKolicina Then
                wMoja.NetoTezina = wKolic
            Else
                wMoja.Kolic = wKolic
            End If

            wMoja.RokTraenje = wRokRed
            wMoja.LotBr = wLot
            If BarAnalizaGS1.GenerirajGS1(wMoja, vrni, wNovGS1, wTekstGreska) = False Then
                MsgBox(wTekstGreska)
                vrni = ""
            End If
        End If

        Return vrni
    End Function
    ''' <summary>
    ''' Joins the trimmed parts as "wSifArt wBoja:wGolemina"; OdLot_BojaGol splits that form back.
    ''' </summary>
    Public Shared Function GenerirajLot(ByVal wSifArt As String, ByVal wBoja As String, ByVal wGolemina As String) As String
        GenerirajLot = wSifArt.Trim & " " & wBoja.Trim & ":" & wGolemina.Trim
    End Function
    ''' <summary>
    ''' Text before the first space becomes wSifArt, text between it and the first ":" becomes
    ''' wBoja, and the rest becomes wGolemina: "A12 RED:XL" gives "A12", "RED" and "XL". With no
    ''' space after position 0, wBoja and wGolemina come back "" and wSifArt is left unchanged.
    ''' </summary>
    Public Shared Sub OdLot_BojaGol(ByVal wLot As String, ByRef wBoja As String, ByRef wGolemina As String, ByRef wSifArt As String)
        wBoja = ""
        wGolemina = ""
        Dim Pozzi As Integer = wLot.IndexOf(" ")
        If Pozzi > 0 Then
            wSifArt = wLot.Substring(0, Pozzi).Trim
            Dim Pozzi2 As Integer = wLot.IndexOf(":")
            If Pozzi2 > 0 Then
                wBoja = wLot.Substring(Pozzi + 1, Pozzi2 - Pozzi - 1)
                If wLot.Length > Pozzi2 + 1 Then
                    wGolemina = wLot.Substring(Pozzi2 + 1)
                End If
            End If
        End If
    End Sub

    Public Shared Function GenerirajLot(ByVal wDatumDok As Date, ByVal wDodOzn As String) As String
        GenerirajLot = ""
        If TekParam.PosebniMaski = PosebniMaskiMozni.LANRAVAN OrElse TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok OrElse _
        TekParam.PosebniMaski = PosebniMaskiMozni.GS1Plus OrElse TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
            ' Two-digit year plus zero-padded month and day, so the date part is always six digits
            ' before any mark is added.
            Dim Lot As String = wDatumDok.Year.ToString.Substring(2, 2) & wDatumDok.Month.ToString.PadLeft(2, "0"c) & wDatumDok.Day.ToString.PadLeft(2, "0"c)
            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                GenerirajLot = Lot

                ' Under GS1_128 the mark is appended only for the "LKL" form, after a "-"; that
                ' dash at position 6 is what OdLotVoSpecOzn looks for when printing the lot.
                If TekParam.FormaBarGS1.FormaBarKod = "LKL" AndAlso wDodOzn.Trim <> "" Then
                    GenerirajLot = GenerirajLot & "-" & wDodOzn
                End If
            Else
                ' Other masks append the extra mark and cut to 9 characters, the lot width of the
                ' "M" mark. WelbeVio cuts to 12. Modes not listed return "".
                GenerirajLot = Lot & wDodOzn.Trim
                If GenerirajLot.Length > 9 Then GenerirajLot = GenerirajLot.Substring(0, 9)
            End If
        ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.WelbeVio Then

            Dim Lot As String = wDatumDok.Year.ToString.Substring(2, 2) & wDatumDok.Month.ToString.PadLeft(2, "0"c) & wDatumDok.Day.ToString.PadLeft(2, "0"c)
            GenerirajLot = Lot & wDodOzn.Trim
            If GenerirajLot.Length > 12 Then GenerirajLot = GenerirajLot.Substring(0, 12)
        End If
    End Function

    ''' <summary>
    ''' Builds an expiry code YYMMDD by mode. "DEN" is today and "DENT" is today plus the article's
    ''' shelf-life days. "DOK" is the document date and "DOKT" is the document date plus shelf life.
    ''' "NE" or any other value returns "". When the article cannot be loaded, no days are added.
    ''' </summary>
    Public Shared Function GenerirajWHMRokProiz(ByVal wSifraArt As String, ByVal wWHMKakovRokProiz As String, ByVal bDatumDok As Date) As String
        Dim wRokRed As Date = DefDatum

        Dim MestoSt As New Greski
        If wWHMKakovRokProiz = "DEN" Then
            wRokRed = Now

        ElseIf wWHMKakovRokProiz = "DENT" Then
            wRokRed = Now
            Dim BovArt As New BazaArtikl

            If BovArt.Podigni(wSifraArt, PodigniOpcii.Postoecki, MestoSt) Then
                wRokRed = wRokRed.AddDays(BovArt.RokTraDen)
            End If
        ElseIf wWHMKakovRokProiz = "DOK" Then
            wRokRed = bDatumDok
        ElseIf wWHMKakovRokProiz = "DOKT" Then
            wRokRed = bDatumDok
            Dim BovArt As New BazaArtikl
            If BovArt.Podigni(wSifraArt, PodigniOpcii.Postoecki, MestoSt) Then
                wRokRed = wRokRed.AddDays(BovArt.RokTraDen)
            End If
        ElseIf wWHMKakovRokProiz = "NE" Then
            wRokRed = DefDatum
        End If

        ' Only a date later than DefDatum is formatted; the default date yields "".
        If wRokRed > DefDatum Then
            Return wRokRed.Year.ToString.Substring(2, 2) & wRokRed.Month.ToString.PadLeft(2, "0"c) & wRokRed.Day.ToString.PadLeft(2, "0"c)
        End If
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' Writes each row with one sp_ZacuvajMagStavr call on the shared command and sets the
    ''' stored-procedure type itself. Nothing writes nothing and returns True. Defaults are written
    ''' into the elements, and since the array reference is shared the caller's rows change too.
    ''' LotIstSoSpecOzn "D" fills blank status, pack and location with "1" and replaces LotBr with
    ''' SpecOzn, and lot evidence "S" fills only status and pack. A failing call raises an exception
    ''' to the caller.
    ''' </summary>
    Public Shared Function UnvZacuvajMagStavr(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal wDokrId As Integer, ByVal wSifra_Oe As String, ByVal wVlIzl As String, ByVal acMagStavr() As MagStavrStav, ByVal wLotoviEvid As String, ByVal Znak As Integer) As Boolean


        If acMagStavr Is Nothing Then Return True


        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajMagStavr"
            For Me_i As Integer = 0 To UBound(acMagStavr)
                If TekParam.LotIstSoSpecOzn = "D" Then
                    If acMagStavr(Me_i).SifraKatStatus.Trim = "" Then acMagStavr(Me_i).SifraKatStatus = "1"
                    If acMagStavr(Me_i).SifraKatPak.Trim = "" Then acMagStavr(Me_i).SifraKatPak = "1"
                    If acMagStavr(Me_i).Lokacija.Trim = "" Then acMagStavr(Me_i).Lokacija = "1"
                    acMagStavr(Me_i).LotBr = acMagStavr(Me_i).SpecOzn
                ElseIf wLotoviEvid = "S" Then
                    If acMagStavr(Me_i).SifraKatStatus.Trim = "" Then acMagStavr(Me_i).SifraKatStatus = "1"
                    If acMagStavr(Me_i).SifraKatPak.Trim = "" Then acMagStavr(Me_i).SifraKatPak = "1"
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrId", wDokrId))
                .Parameters.Add(New SqlParameter("@Rbr", acMagStavr(Me_i).STRbr))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifra_Oe))
                .Parameters.Add(New SqlParameter("@VlIzl", wVlIzl))
                .Parameters.Add(New SqlParameter("@Sifra_Art", acMagStavr(Me_i).Sifra_Art))
                ' The sign is applied here: Kolic 5 with Znak -1 is stored as -5.
                .Parameters.Add(New SqlParameter("@Kolic", (Znak * acMagStavr(Me_i).Kolic)))
                .Parameters.Add(New SqlParameter("@Paketi", acMagStavr(Me_i).Paketi))
                .Parameters.Add(New SqlParameter("@SpecOzn", acMagStavr(Me_i).SpecOzn))
                ' Empty optional texts go in as DB NULL. An empty location is NULL under WHM and
                ' "" otherwise.
                If acMagStavr(Me_i).LotBr = "" Then
                    .Parameters.Add(New SqlParameter("@LotBr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@LotBr", acMagStavr(Me_i).LotBr))
                End If
                If acMagStavr(Me_i).SifraKatStatus = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_KatStatus", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_KatStatus", acMagStavr(Me_i).SifraKatStatus))
                End If
                If acMagStavr(Me_i).Lokacija = "" Then
                    If TekParam.Whm = "D" Then
                        .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Lokacija", ""))
                    End If
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", acMagStavr(Me_i).Lokacija))
                End If
                If acMagStavr(Me_i).SifraKatPak = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_KatPak", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_KatPak", acMagStavr(Me_i).SifraKatPak))
                End If
                If acMagStavr(Me_i).RokRed = "" Then
                    .Parameters.Add(New SqlParameter("@RokRed", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@RokRed", acMagStavr(Me_i).RokRed))
                End If
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                If acMagStavr(Me_i).AltSerBr = "" Then
                    .Parameters.Add(New SqlParameter("@AltSerBr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@AltSerBr", acMagStavr(Me_i).AltSerBr))
                End If
                ' WHM values are sent only when the row's WHMSys is "D". The WHM org unit,
                ' operation and order id are added only when positive and are left out of the call
                ' otherwise.
                If ObjVoStr(acMagStavr(Me_i).WHMSys) = "D" Then
                    .Parameters.Add(New SqlParameter("@WHMSys", acMagStavr(Me_i).WHMSys))
                    If acMagStavr(Me_i).Sifra_Oe_WHM > 0 Then .Parameters.Add(New SqlParameter("@Sifra_oe_Whm", acMagStavr(Me_i).Sifra_Oe_WHM))
                End If
                If acMagStavr(Me_i).Sifra_Oper > 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oper", acMagStavr(Me_i).Sifra_Oper))
                End If

                If acMagStavr(Me_i).NarID > 0 Then
                    .Parameters.Add(New SqlParameter("@NarID", acMagStavr(Me_i).NarID))
                End If
                .Parameters.Add(New SqlParameter("@LokacPrima", acMagStavr(Me_i).LokacPrima))

                ' SSCC is sent only when some SSCC setting is "D" and the row's SSCC is not
                ' Nothing, with a blank label sent as NULL.
                If TekParam.DaliSSCC = "D" OrElse TekParam.DaliSSCCEdenArtPriem = "D" OrElse TekParam.DaliSSCCPovekeArtPriem = "D" Then
                    If acMagStavr(Me_i).SSCC IsNot Nothing Then
                        .Parameters.Add(New SqlParameter("@SSCC_Oznaka", IIf(acMagStavr(Me_i).SSCC.Trim = "", System.DBNull.Value, acMagStavr(Me_i).SSCC)))
                    End If

                End If

                .ExecuteNonQuery()

            Next
        End With

        Return True
    End Function
    ''' <summary>
    ''' Deletes all rows of a document. It returns True only when the procedure's return value is 0
    ''' and False on any exception. The command must already be set for stored procedures.
    ''' </summary>
    Public Shared Function UnvBrisiMagStavr(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal wDokrId As Integer) As Boolean
        Dim wGreska As Integer
        UnvBrisiMagStavr = False
        Try

            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiMagStavr"
                MojCmd.Parameters.Add(New SqlParameter("@DokrID", wDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                wGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If wGreska = 0 Then
                    UnvBrisiMagStavr = True
                Else
                    UnvBrisiMagStavr = False
                End If
            End With
        Catch ex As System.Exception
            UnvBrisiMagStavr = False
        End Try
    End Function
    ''' <summary>
    ''' Same deletion limited to one article; an exception leaves the default result False.
    ''' </summary>
    Public Shared Function UnvBrisiMagStavr_Art(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal wDokrId As Integer, ByVal wSifArt As String) As Boolean
        Dim wGreska As Integer
        UnvBrisiMagStavr_Art = False
        Try

            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_BrisiMagStavr_Art"
                MojCmd.Parameters.Add(New SqlParameter("@DokrID", wDokrId))
                MojCmd.Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                wGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If wGreska = 0 Then
                    UnvBrisiMagStavr_Art = True
                Else
                    UnvBrisiMagStavr_Art = False
                End If
            End With
        Catch ex As System.Exception
        End Try
    End Function
    Public Shared Function UnvPodigniMagStavr(ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal wDokrId As Integer, ByRef bacMagStavr() As MagStavrStav) As Boolean
        Dim MojCmd As New SqlClient.SqlCommand
        Dim UnvReader As System.Data.SqlClient.SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniMagStavr_DokrID"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", wDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                UnvReader = MojCmd.ExecuteReader

                UnvDodeliStavkiOdEvReader(UnvReader, bacMagStavr)

                UnvReader.Close()
                If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                    MsgBox("Greska - Podigni MagStavr")
                    Return False
                End If
                Return True
            End With
        Catch ex As Exception
            If UnvReader IsNot Nothing AndAlso UnvReader.IsClosed = False Then UnvReader.Close()
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Same load keyed by order id through SP_PodigniMagStavr_NarID.
    ''' </summary>
    Public Shared Function UnvPodigniMagStavr_PoNarID(ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal wNarID As Integer, ByRef bacMagStavr() As MagStavrStav) As Boolean
        Dim MojCmd As New SqlClient.SqlCommand
        Dim UnvReader As System.Data.SqlClient.SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniMagStavr_NarID"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarID", wNarID))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                UnvReader = MojCmd.ExecuteReader
                UnvDodeliStavkiOdEvReader(UnvReader, bacMagStavr)

                UnvReader.Close()
                If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                    MsgBox("Greska - Podigni MagStavr")
                    Return False
                End If
                Return True
            End With
        Catch ex As Exception
            If UnvReader IsNot Nothing AndAlso UnvReader.IsClosed = False Then UnvReader.Close()
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Rows of one article in a document; the result is True whenever reading finishes without an
    ''' exception.
    ''' </summary>
    Public Shared Function UnvPodigniMagStavr_Art(ByVal cnTek As System.Data.SqlClient.SqlConnection, _
                                                  ByVal wDokrId As Integer, _
                                                  ByVal wSifArt As String, ByRef bacMagStavr() As MagStavrStav) As Boolean
        'moe da vrakja poveke slogovi
        Dim MojCmd As New SqlClient.SqlCommand
        Dim UnvReader As System.Data.SqlClient.SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniMagStavr_DokrIDArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", wDokrId))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                UnvReader = MojCmd.ExecuteReader
                UnvDodeliStavkiOdEvReader(UnvReader, bacMagStavr)

                UnvReader.Close()
                Return True
            End With
        Catch ex As Exception
            Try
                UnvReader.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Rows of several documents, whose ids are passed as one text parameter; the list format is
    ''' whatever the procedure expects.
    ''' </summary>
    Public Shared Function UnvPodigniMagStavr_ListDokrId(ByVal cnTek As System.Data.SqlClient.SqlConnection, _
                                                  ByVal wListDokrId As String, ByRef bacMagStavr() As MagStavrStav) As Boolean
        'moe da vrakja poveke slogovi
        Dim MojCmd As New SqlClient.SqlCommand
        Dim UnvReader As System.Data.SqlClient.SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniMagStavr_ListDokrID"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID_List", wListDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                UnvReader = MojCmd.ExecuteReader
                UnvDodeliStavkiOdEvReader(UnvReader, bacMagStavr)

                UnvReader.Close()
                Return True
            End With
        Catch ex As Exception
            Try
                UnvReader.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Fills one element per row, with its stored item number (STRbr).
    ''' </summary>
    Private Shared Sub UnvDodeliStavkiOdEvReader(ByVal sqlRead As SqlDataReader, ByRef bacMagStavr() As MagStavrStav)
        ' The sign rule is set once, from the first row. If TipDRazlZnakKolic is not empty and
        ' that row's Sifra_Dok is in its comma list, quantities keep the stored sign and are
        ' negated when Znak is negative. Otherwise every quantity is made absolute. For example,
        ' stored -5 with Znak 1 stays -5 when listed and becomes 5 when not.
        Dim Dokument As String = ""
        Dim Znak As Integer = 1
        Dim Broj As Integer = -1
        Dim DaliDadiNegativen As Boolean
        ' Starts from a zero-length array, not Nothing, so a query with no rows yields an empty
        ' array; the array grows by one element per row.
        ReDim bacMagStavr(-1)
        DaliDadiNegativen = False

        Do While sqlRead.Read
            If Broj = -1 AndAlso TekParam.TipDRazlZnakKolic <> "" Then
                Dokument = ObjVoStr(sqlRead("Sifra_Dok"))
                Znak = ObjVoInt(sqlRead("Znak"))
                Dim ListaSifDok As String() = TekParam.TipDRazlZnakKolic.Split(",")
                If Array.IndexOf(ListaSifDok, Dokument) >= 0 Then
                    DaliDadiNegativen = True
                End If
            End If
            Broj += 1
            ReDim Preserve bacMagStavr(Broj)
            With bacMagStavr(Broj)
                .STRbr = TekParam.ZemiIntOdReader("Rbr", sqlRead)
                .Sifra_Art = ObjVoStr(sqlRead("Sifra_Art"))
                If DaliDadiNegativen = False Then
                    .Kolic = Math.Abs(Convert.ToDecimal(sqlRead("kolic")))
                Else
                    .Kolic = Convert.ToDecimal(sqlRead("kolic"))
                    If Znak < 0 Then
                        .Kolic = -.Kolic
                    End If
                End If

                .Paketi = ObjVoDec(sqlRead("Paketi"))
                .SpecOzn = ObjVoStr(sqlRead("SpecOzn"))
                .LotBr = ObjVoStr(sqlRead("LotBr"))
                .Lokacija = ObjVoStr(sqlRead("Lokacija"))
                .SifraKatPak = ObjVoStr(sqlRead("Sifra_KatPak"))
                .SifraKatStatus = ObjVoStr(sqlRead("Sifra_KatStatus"))
                .RokRed = ObjVoStr(sqlRead("RokRed"))
                .ImaKomerc = CDec(ObjVoInt(sqlRead("ImaKomerc")))
                .LokacPrima = TekParam.ZemiStrOdReader("LokacPrima", sqlRead)
                .ImeArt = sqlRead("imeart").ToString
                .EdMera = sqlRead("edmera").ToString
                .AltSerBr = ObjVoStr(sqlRead("AltSerBr"))
                .WHMSys = ObjVoStr(sqlRead("WHMSys"))
                .Sifra_Oe_WHM = ObjVoInt(sqlRead("Sifra_Oe_WHM"))
                .Sifra_Oper = TekParam.ZemiIntOdReader("Sifra_Oper", sqlRead)
                .NarID = TekParam.ZemiIntOdReader("NarID", sqlRead)
                .SSCC = ObjVoStr(sqlRead("SSCC_Oznaka"))
            End With
        Loop
    End Sub

    ''' <summary>
    ''' Expands document items into stock rows, with each item appended by Postavi_1_Lotovi into one
    ''' array. iKolkuMag is the last filled index, starting at -1, so STRbr continues across items.
    ''' Nothing in gives Nothing, and an empty array gives an empty result. This overload passes
    ''' wDokrID so split alternative-quantity items reload their saved rows.
    ''' </summary>
    Public Shared Function UnvPostaviLotovi(ByVal wVlIzl As String, ByVal wDatumDok As Date, ByVal acMatStavki() As Stavr, ByVal wTocenLot As Boolean, ByVal AltKolicZaedMag As String, ByVal wDokrID As Integer) As MagStavrStav()
        If acMatStavki Is Nothing Then Return Nothing
        Dim ReturnMagStavr(-1) As MagStavrStav
        Dim iKolkuMag As Integer = -1
        Dim ParentType As Integer = acMatStavki.Length
        For i As Integer = 0 To (ParentType) - 1
            Postavi_1_Lotovi(wVlIzl, wDatumDok, acMatStavki(i), ReturnMagStavr, iKolkuMag, wTocenLot, AltKolicZaedMag, wDokrID)
        Next
        Return ReturnMagStavr
    End Function

    ''' <summary>
    ''' Same expansion with document id 0, so rows are always generated and never reloaded.
    ''' </summary>
    Public Shared Function UnvPostaviLotovi(ByVal wVlIzl As String, ByVal wDatumDok As Date, ByVal acMatStavki() As Stavr, ByVal wTocenLot As Boolean, ByVal AltKolicZaedMag As String) As MagStavrStav()
        If acMatStavki Is Nothing Then Return Nothing
        Dim ReturnMagStavr(-1) As MagStavrStav
        Dim iKolkuMag As Integer = -1
        Dim ParentType As Integer = acMatStavki.Length
        For i As Integer = 0 To (ParentType) - 1
            Postavi_1_Lotovi(wVlIzl, wDatumDok, acMatStavki(i), ReturnMagStavr, iKolkuMag, wTocenLot, AltKolicZaedMag, 0)
        Next
        Return ReturnMagStavr
    End Function
    ''' <summary>
    ''' Decides how many rows an item becomes. With an alternative quantity above 0, AltKolicZaedMag
    ''' "D" or WHMNov10 gives one row with the full quantity. Otherwise the alternative quantity,
    ''' rounded, gives rows of quantity 0, or the saved rows. Without an alternative quantity, the
    ''' article's Imakomerc factor decides: 0 or an unknown article gives one row, and any other
    ''' factor gives one row carrying a package count.
    ''' </summary>
    Private Shared Sub Postavi_1_Lotovi(ByVal wVlIzl As String, ByVal wDatumDok As Date, ByVal EdenStavr As Stavr, ByRef acMagStavr() As MagStavrStav, ByRef wKolkuMag As Integer, ByVal wTocenLot As Boolean, ByVal AltKolicZaedMag As String, ByVal wDokrID As Integer)

        'Ne podignuvanje vo Nov10 za potreba od stavki
        Dim wSifArt As String = EdenStavr.STSifra_Art
        Dim DaliImaFactorVoKolic As Boolean = False
        Dim wFactorKomKolic As Decimal = 0
        Dim DaliImaAltkolicina As Boolean = False

        Dim ParentKolic As Integer
        Dim wKolic As Decimal
        Dim uRokTra As Integer = 0
        Dim uImeArt As String = ""

        If EdenStavr.STAlt_Kolic > 0 Then
            If AltKolicZaedMag = "D" Then
                wKolic = EdenStavr.STKolic
                ParentKolic = 1
            Else
                If TekParam.WHMNov10 Then
                    wKolic = EdenStavr.STKolic
                    ParentKolic = 1
                Else
                    ' Example: an alternative quantity of 3 gives three rows, each with Kolic 0,
                    ' Paketi 1 and AltSerBr "1". A value of 0.4 rounds to 0 and gives no rows.
                    ParentKolic = CInt(Math.Round(EdenStavr.STAlt_Kolic, 0))
                    DaliImaAltkolicina = True
                End If

            End If

        Else

            Dim BazArtOdStavka As New BazaArtikl
            Dim MestoSt As New Greski
            If BazArtOdStavka.Podigni(wSifArt, PodigniOpcii.Postoecki, MestoSt) Then
                wFactorKomKolic = BazArtOdStavka.Imakomerc
                uRokTra = BazArtOdStavka.RokTraDen
                uImeArt = BazArtOdStavka.ImeArt
            End If
            If wFactorKomKolic = 0 Then
                wKolic = EdenStavr.STKolic
                ParentKolic = 1
            Else
                DaliImaFactorVoKolic = True
                ' Example: quantity 24 with factor 6 gives one row with Kolic 24 and Paketi 4, and
                ' a mark carrying "P000006" under LANRAVAN. Math.Round rounds halves to even, so
                ' 15 over 6 (2.5) gives 2.
                ParentKolic = CInt(Math.Round(EdenStavr.STKolic / wFactorKomKolic, 0))
                wKolic = EdenStavr.STKolic
            End If
        End If

        ParentKolic = Math.Abs(ParentKolic)

        Dim wLot As String = ""
        Dim ZbirKolic As Integer
        ' ZbirKolic starts at the current last index, so an item that adds no rows leaves the
        ' count unchanged.
        ZbirKolic = wKolkuMag
        EdenStavr.STRok = ObjVoStr(EdenStavr.STRok)
        ' An exact lot comes from STTros with "LT" removed. It is cut to 9 characters except under
        ' GS1_128 and WelbeVio.
        If wTocenLot AndAlso EdenStavr.STTros.Trim <> "" Then
            wLot = EdenStavr.STTros.Replace("LT", "")
            If TekParam.PosebniMaski <> PosebniMaskiMozni.GS1_128 Then
                If wLot.Length > 9 AndAlso TekParam.PosebniMaski <> PosebniMaskiMozni.WelbeVio Then wLot = wLot.Substring(0, 9)
            End If
        ElseIf TekParam.PosebniMaski <> PosebniMaskiMozni.WelbeVio OrElse wVlIzl <> "I" Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.LotSoRok OrElse (TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 AndAlso _
                                                                          TekParam.FormaBarGS1.Lot_RokDatProiz = "R") Then
                If EdenStavr.STRok Is Nothing Then EdenStavr.STRok = ""
                Dim DaliOkRok As Boolean = True
                If EdenStavr.STRok <> "" AndAlso EdenStavr.STRok.Length = 6 Then
                    DaliOkRok = Not DatVre.NapraviDatumYMD(EdenStavr.STRok, wDatumDok)
                End If
                If DaliOkRok Then wDatumDok = wDatumDok.AddDays(uRokTra)
            End If
            If EdenStavr.STRok.Trim = "" Then
                wLot = GenerirajLot(wDatumDok, EdenStavr.STKontrSer)
            Else
                wLot = EdenStavr.STKontrSer

            End If
        End If

        Dim ZgolemiDims As Integer

        ' Factor case: one row whose mark is built with the article's factor. Under WHM the
        ' location, status, WHM org unit, expiry, SSCC and SSCC action are taken from the item;
        ' otherwise the expiry is "".
        If DaliImaFactorVoKolic Then 'NEMA VO PAKETI ZA VA
            ZbirKolic = wKolkuMag + 1
            ReDim Preserve acMagStavr(ZbirKolic)
            With acMagStavr(wKolkuMag + 1)
                .STRbr = wKolkuMag + 1 + 1
                .STVlIzl = wVlIzl
                .Sifra_Art = wSifArt
                .Kolic = wKolic
                .Paketi = ParentKolic
                .LotBr = wLot
                .Lokacija = ""
                .SifraKatPak = ""
                .SifraKatStatus = ""
                .LokacPrima = ""
                .SSCC = ""

                If TekParam.Whm = "D" Then
                    .WHMSys = "D"
                    .Lokacija = EdenStavr.STLokacija
                    If EdenStavr.STSifra_KatStatus IsNot Nothing Then
                        .SifraKatStatus = EdenStavr.STSifra_KatStatus
                    End If
                    .Sifra_Oe_WHM = TxtVoInt(EdenStavr.STOE_WHM)
                    .RokRed = EdenStavr.STRok
                    If EdenStavr.STSSCC IsNot Nothing Then .SSCC = EdenStavr.STSSCC
                    If EdenStavr.STVnesiSSCCMatic IsNot Nothing Then .VnesiSSCCMatic = EdenStavr.STVnesiSSCCMatic
                Else
                    .RokRed = ""
                End If
                .SpecOzn = OdLotVoSpecOzn(wLot, wSifArt, .Kolic, wFactorKomKolic, .Paketi, "", .RokRed.Trim)
                .AltSerBr = ""
            End With
        Else
            Dim PodignatoPoAltKol As Boolean = False
            ' Split items with a document id reload that document's saved rows for the article on
            ' the shared connection cn. The quantity is made absolute, and AltSerBr is set to "1"
            ' when TxtVoDec gives 0. A query with zero rows still counts as loaded, so the item
            ' adds nothing. An exception shows its message and falls through to generation.
            If DaliImaAltkolicina AndAlso wDokrID > 0 Then
                Dim MojPom2Cmd As New SqlClient.SqlCommand, PomReader As SqlDataReader = Nothing
                Try

                    With MojPom2Cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_PodigniMagStavr_DokrIDArt"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@DokrID", wDokrID))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                        PomReader = .ExecuteReader()
                    End With
                    Dim iBrStav As Integer = 0


                    Do While PomReader.Read
                        iBrStav += 1

                        ZbirKolic = wKolkuMag + iBrStav
                        ReDim Preserve acMagStavr(wKolkuMag + iBrStav)
                        With acMagStavr(wKolkuMag + iBrStav)
                            .STRbr = wKolkuMag + iBrStav + 1
                            .STVlIzl = wVlIzl
                            .Sifra_Art = wSifArt
                            .Kolic = Math.Abs(ObjVoDec(PomReader("Kolic")))
                            .Paketi = ObjVoDec(PomReader("Paketi"))
                            .SpecOzn = ObjVoStr(PomReader("SpecOzn"))
                            .LotBr = ObjVoStr(PomReader("LotBr"))
                            .Lokacija = ObjVoStr(PomReader("Lokacija"))
                            .SifraKatPak = ObjVoStr(PomReader("Sifra_KatPak"))
                            .SifraKatStatus = ObjVoStr(PomReader("Sifra_KatStatus"))
                            .LokacPrima = ObjVoStr(PomReader("LokacPrima"))
                            .RokRed = ObjVoStr(PomReader("RokRed"))
                            .WHMSys = ObjVoStr(PomReader("WHMSys"))
                            .Sifra_Oe_WHM = ObjVoInt(PomReader("Sifra_Oe_WHM"))
                            .AltSerBr = ObjVoStr(PomReader("AltSerBr"))
                            If TxtVoDec(.AltSerBr) = 0 Then .AltSerBr = "1"
                            .Sifra_Oper = TekParam.ZemiIntOdReader("Sifra_Oper", PomReader)
                            .NarID = TekParam.ZemiIntOdReader("NarID", PomReader)
                            .SSCC = ObjVoStr(PomReader("SSCC_Oznaka"))
                        End With

                    Loop

                    PomReader.Close()
                    PodignatoPoAltKol = True

                Catch ex As Exception
                    If PomReader IsNot Nothing AndAlso PomReader.IsClosed = False Then PomReader.Close()
                    MessageBox.Show(ex.Message)

                End Try

            End If

            ' Generation adds ParentKolic rows, each with Paketi 1 and a mark built with factor 0.
            ' Quantity is 0 for split items and the full item quantity otherwise. AltSerBr is the
            ' full alternative quantity as text under "D" or WHMNov10, "1" when split, and ""
            ' without an alternative quantity. The article name, empty unless the article was
            ' loaded above, is copied to both the row and the item.
            If PodignatoPoAltKol = False Then
                ZbirKolic = wKolkuMag + ParentKolic


                ReDim Preserve acMagStavr(ZbirKolic)

                For i As Integer = 1 To ParentKolic
                    ZgolemiDims = wKolkuMag + i
                    With acMagStavr(ZgolemiDims)
                        .STRbr = wKolkuMag + i + 1
                        .STVlIzl = wVlIzl
                        .Sifra_Art = wSifArt
                        If DaliImaAltkolicina Then
                            .Kolic = 0
                        Else
                            .Kolic = wKolic
                        End If

                        .Paketi = 1
                        .LotBr = wLot
                        .Lokacija = ""
                        .SifraKatPak = ""
                        .SifraKatStatus = ""
                        .LokacPrima = ""
                        .AltSerBr = ""
                        If EdenStavr.STAlt_Kolic > 0 Then
                            If AltKolicZaedMag = "D" OrElse TekParam.WHMNov10 Then
                                .AltSerBr = EdenStavr.STAlt_Kolic.ToString
                            Else
                                .AltSerBr = "1"
                            End If
                        End If
                        If TekParam.Whm = "D" Then
                            .WHMSys = "D"
                            .Lokacija = EdenStavr.STLokacija
                            If EdenStavr.STSifra_KatStatus IsNot Nothing Then
                                .SifraKatStatus = EdenStavr.STSifra_KatStatus
                            End If
                            .Sifra_Oe_WHM = TxtVoInt(EdenStavr.STOE_WHM)
                            .RokRed = EdenStavr.STRok
                            If EdenStavr.STSSCC IsNot Nothing Then .SSCC = EdenStavr.STSSCC
                        Else
                            .RokRed = ""
                        End If
                        .SpecOzn = OdLotVoSpecOzn(wLot, wSifArt, .Kolic, 0, .Paketi, "", .RokRed.Trim)

                        .ImeArt = uImeArt
                        EdenStavr.STImeArt = uImeArt

                    End With
                Next
            End If

        End If
        ' Returns the new last index through the ByRef argument so the next item appends after
        ' these rows.
        wKolkuMag = ZbirKolic
    End Sub

    ''' <summary>
    ''' Reads the highest stored item number for the document given by org unit, type and number,
    ''' using the shared connection cn. wMaxRbr stays 0 unless the return value is 0; an exception
    ''' shows a message and returns False.
    ''' </summary>
    Public Shared Function DajMaxRbrMagStavr(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByRef wMaxRbr As Integer) As Boolean
        wMaxRbr = 0
        Dim MojCmd As New SqlClient.SqlCommand
        Dim cmdtxt As String = "SP_DajMaxRbr_MagStavr"
        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdtxt
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBrojDok))
                .Parameters.Add(New SqlParameter("@MaxRbr", SqlDbType.Int))
                .Parameters("@MaxRbr").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    DajMaxRbrMagStavr = True
                Else
                    DajMaxRbrMagStavr = False
                End If
                If DajMaxRbrMagStavr Then
                    wMaxRbr = ObjVoInt(MojCmd.Parameters("@MaxRbr").Value)
                End If

            End With
        Catch ex As Exception
            DajMaxRbrMagStavr = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the server build stock rows from the document's items for both the document and its
    ''' receiving document in one call. It returns True after the call, and on an exception the
    ''' function keeps its default False.
    ''' </summary>
    Public Shared Function UnvZacuvajMagStavrOdStavr(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal wDokrId As Integer, ByVal wDokrIdPrima As Integer, ByVal wSifra_Oe As String, ByVal wSifra_Dok As String, ByVal wBroj_Dok As String, ByVal wSifra_Prim As String) As Boolean

        Try

            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajMagStavrOdStavr"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrId", wDokrId))
                .Parameters.Add(New SqlParameter("@DokrIdPrima", wDokrIdPrima))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifra_Oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifra_Dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wBroj_Dok))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", wSifra_Prim))

                .ExecuteNonQuery()
                UnvZacuvajMagStavrOdStavr = True

            End With

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Accepts only six digits as YYMMDD. The year, read as 2000 plus YY, must lie within ten years
    ''' of today's year, and the month must be 1 to 12. The day must be at least 1 and at most
    ''' Date.DaysInMonth for the parsed values.
    ''' </summary>
    Public Shared Function ProveriDatum(ByVal wGGMMDD As String) As Boolean
        If wGGMMDD.Length <> 6 Then Return False
        Dim datOdDen As Date = Date.Today
        For Each K As Char In wGGMMDD
            If Char.IsDigit(K) = False Then Return False
        Next
        If TxtVoInt(wGGMMDD.Substring(0, 2)) + 2000 < datOdDen.Year - 10 OrElse TxtVoInt(wGGMMDD.Substring(0, 2)) + 2000 > datOdDen.Year + 10 Then Return False
        If TxtVoInt(wGGMMDD.Substring(2, 2)) < 1 OrElse TxtVoInt(wGGMMDD.Substring(2, 2)) > 12 Then Return False
        If TxtVoInt(wGGMMDD.Substring(4, 2)) > Date.DaysInMonth(TxtVoInt(wGGMMDD.Substring(0, 2)), TxtVoInt(wGGMMDD.Substring(2, 2))) OrElse TxtVoInt(wGGMMDD.Substring(4, 2)) < 1 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Setting "" turns off both writing and deleting of the work-order link.
    ''' </summary>
    Public Property Broj_RabNal() As String
        Get
            Return bBrRabNal
        End Get
        Set(ByVal Value As String)
            bBrRabNal = Value
        End Set
    End Property
    Public Property Proiz_Org_Trosok() As String
        Get
            Return bProiz_Org_Trosok
        End Get
        Set(ByVal Value As String)
            bProiz_Org_Trosok = Value
        End Set
    End Property
    ''' <summary>
    ''' Lot setting used only when rows are mirrored to the receiving document.
    ''' </summary>
    Public Property LotoviImaPrim() As String
        Get
            Return bLotoviImaPrim
        End Get
        Set(ByVal Value As String)
            bLotoviImaPrim = Value
        End Set
    End Property


End Class
