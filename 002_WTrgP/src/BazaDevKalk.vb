' Keeps one calculation document in memory and writes it through stored procedures. The document
' has a header with currency (KojaVal) and rate (Kurs), item lines (DevStavki), CarNaim entries
' with their StavkiFakt detail lines, a linked warehouse document (BazaDokr) and a list of
' BazaFinDok financial documents. The overridden Param* routines build the header commands.
' DodatnoNov, DodatnoIzm and DodatnoBrisi handle the details and sub-documents on the same command
' and transaction, and an edit deletes the stored detail rows and inserts them again. Loading runs
' Smesti for the header, then PodigniDodatno and PodigniExtraDodatno, while setting MatDevStavki
' rebuilds the warehouse lines and refills the warehouse document before NaknadniObr applies
' follow-up price and order changes.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType

Public Class BazaDevKalk
    Inherits BazaOpstObj
    Dim WithEvents MojNalog As New BazaNalozi
    Dim bSifra_oe As String
    Dim bBrojKalk As String
    Dim bSifra_Dok As String
    Dim bDokrId As Integer
    Dim bBroj_dok As String
    Dim bRok As Integer
    ''' <summary>
    ''' Sign applied to quantities when they are written in CistoDodatnoNov and to the total built
    ''' in PopolniDokr. It is 1 by default and becomes -1 only when a caller sets Znak, typically
    ''' from ProvTipDokDevKalk. Loaded quantities pass through Math.Abs, so the sign exists only in
    ''' the stored rows.
    ''' </summary>
    Dim bZnak As Integer = 1
    Dim bStorno As String
    Dim bSifra_Nal As String
    Dim bBroj_Nal As Integer
    Dim bECD As String
    Dim bOpis As String
    Dim bDatum_Dok As Date
    Dim bKurs As Decimal
    Dim bKojaVal As String
    Dim bVoGLK As String
    Dim bTrosVoMatFak As Decimal
    Dim bNeFaktTros As Decimal
    Dim bNeFaktDanok1 As Decimal
    Dim bNeFaktDanok2 As Decimal
    Dim bDanok1Opc As Decimal
    Dim bDanok2Opc As Decimal
    Dim bPrelevman As Decimal
    Dim bPrevoz As Decimal
    Dim bOsiguruv As Decimal
    Dim bSpedicija As Decimal
    Dim bBProvizija As Decimal
    Dim bCarina As Decimal
    Dim bDrugo As Decimal
    Dim bPrevozPoTez As String
    Dim bKalo As Decimal
    Dim bKasa As Decimal
    Dim bAkciza As Decimal
    Dim bDaliCenaSoa As String
    Dim bNabavni As String
    Dim bDaliRokKontr As String
    Dim bPrenesen As String
    Dim bSMST As String
    Dim bNorrelor_Tek_Ceni As String
    ''' <summary>
    ''' Empty by default and not cleared by DrugoReset; the MatDevStavki setter forwards it to the
    ''' warehouse document only when it is D.
    ''' </summary>
    Dim bNabCKatArtBezDDV As String = ""
    Dim bSifra_Div As String
    ''' <summary>
    ''' Key captured by the public Podigni overload and read by ParamKluc_OdParam, so a requested
    ''' key is kept apart from the current key fields.
    ''' </summary>
    Dim pSifra_oe As String
    Dim pBrojKalk As String
    Dim pSifra_dok As String
    ''' <summary>
    ''' Warehouse document tied to this calculation: saved before the financial documents in
    ''' DodatnoNov, refilled by PopolniDokr and deleted last in DodatnoBrisi.
    ''' </summary>
    Dim MojDokr As New BazaDokr
    ''' <summary>
    ''' Warehouse lines derived from bMatDevStav by the MatDevStavki setter; PopolniDokr hands them
    ''' to MojDokr and NaknadniObr reads their STMagCena values.
    ''' </summary>
    Dim bStavr As Stavr()
    ''' <summary>
    ''' Item lines of the calculation; CistoDodatnoNov writes one row per element and
    ''' DodeliStavkiOdReader refills the array on load.
    ''' </summary>
    Dim bMatDevStav As DevStavki()
    Dim bDevNaim As CarNaim()
    ''' <summary>
    ''' Detail lines of every CarNaim entry in one flat array; each element's Sifra holds the
    ''' CarBroj of the entry it belongs to.
    ''' </summary>
    Dim bDevNaimSt As StavkiFakt()
    ''' <summary>
    ''' Financial documents linked to the calculation; Nothing means none, and DodajNovFinDok grows
    ''' the array one element at a time.
    ''' </summary>
    Dim MoiFinDok As BazaFinDok()
    ''' <summary>
    ''' Three-part key of a linked order, loaded from Sifra_OENar, Sifra_Nar and Broj_Nar and used
    ''' only by NaknadniObr.
    ''' </summary>
    Public bRealOe As String
    Public bRealDok As String
    Public bRealBroj As String
    Dim bParcZatvNar As String = "" 'Ako Parcijalno Zatvora Nar
    Dim bAzNPSSoKalk As String      'Smeni nabavna cena od Kalkulacija
    Dim bAzMagStavr As String
    Dim bMagStavr As BazaMagStavr.MagStavrStav()

    Public Event DodeliOdObj()  'zatoa brojki. stavki ni triger na event (pr. naknadni obrabotki)
    ''' <summary>
    ''' Raised by SrediBroj when a key change clears a calculation number that was filled.
    ''' </summary>
    Public Event SmenetBroj()

    Public Overrides Function InternoIme() As String
        Return "DevKalk"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bBrojKalk = ""
        bSifra_Dok = ""
        bSifra_Nal = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_oe = Sifra
    End Sub
    ''' <summary>
    ''' Returns every non-key field to its empty state. The detail arrays become zero-length arrays
    ''' rather than Nothing, because CistoDodatnoNov and PopolniDokr run UBound loops over them; a
    ''' zero-length array gives an upper bound of -1, so those loops simply do nothing. DaliCenaSoa
    ''' starts as D, which enables the price updates in NaknadniObr.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bBroj_dok = ""
        bRok = 0
        bBroj_Nal = 0
        bDokrId = 0
        bECD = ""
        bOpis = ""
        ' A reset calculation is dated today with a rate of 1; bZnak is not touched, so a sign set
        ' earlier survives the reset.
        bDatum_Dok = Today
        bKurs = 1
        bKojaVal = ""
        bStorno = ""
        bTrosVoMatFak = 0
        bNeFaktTros = 0
        bNeFaktDanok1 = 0
        bNeFaktDanok2 = 0
        bDanok1Opc = 0
        bDanok2Opc = 0
        bVoGLK = ""
        bPrelevman = 0
        bPrevoz = 0
        bOsiguruv = 0
        bSpedicija = 0
        bBProvizija = 0
        bCarina = 0
        bDrugo = 0
        bPrevozPoTez = ""
        bKalo = 0
        bPrenesen = ""
        bSMST = ""
        bNorrelor_Tek_Ceni = ""
        bKasa = 0
        bAkciza = 0
        bSifra_Div = ""
        bDaliCenaSoa = "D"
        bRealOe = ""
        bRealDok = ""
        bRealBroj = ""
        bParcZatvNar = ""
        bStavr = New Stavr() {}
        bMatDevStav = New DevStavki() {}
        bDevNaim = New CarNaim() {}
        bDevNaimSt = New StavkiFakt() {}
        BrisiPodObjekti()
        bMagStavr = Nothing
        bAzMagStavr = ""
    End Sub
    ''' <summary>
    ''' Drops the financial document list; DrugoReset calls this, and DodajNovFinDok starts again at
    ''' index 0 afterwards.
    ''' </summary>
    Public Sub BrisiPodObjekti()
        MoiFinDok = Nothing
    End Sub
    Protected Overrides Sub DodatnoRaise()
    End Sub
    ''' <summary>
    ''' With SebePodigni True the load uses the current key fields; with False it uses the values
    ''' stored by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniDevKalk"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajDevKalk1"
            'treba i Broj_Kalk OUTPUT-INPUT
            ParamOpst(MojCmd, True)
        End With
    End Sub
    ''' <summary>
    ''' Update uses the same parameter set without the output parameters, so the stored id and
    ''' number stay as they are.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDevKalk"
            ParamOpst(MojCmd, False)
        End With
    End Sub
    ''' <summary>
    ''' The header delete passes only the three key parts; detail rows and linked documents are
    ''' handled in DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiDevKalk"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        'zaednicki parametri za Izmeniv i Zacuvajv
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            ' Storno is sent as the constant N; the value held in bStorno is not passed to the
            ' procedure.
            .Parameters.Add(New SqlParameter("@Storno", "N"))
            .Parameters.Add(New SqlParameter("@Datum_dok", bDatum_Dok))
            .Parameters.Add(New SqlParameter("@ECD", bECD))
            .Parameters.Add(New SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlParameter("@KojaVal", bKojaVal))
            .Parameters.Add(New SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlParameter("@Sifra_nal", bSifra_Nal))
            ' An order number of 0 means none and goes in as NULL; when Smesti reads NULL back it
            ' leaves bBroj_Nal unchanged.
            .Parameters.Add(New SqlParameter("@Broj_nal", IIf(bBroj_Nal = 0, DBNull.Value, bBroj_Nal)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", bBroj_dok))
            .Parameters.Add(New SqlParameter("@TrosVoMatFak", bTrosVoMatFak))
            .Parameters.Add(New SqlParameter("@NeFaktTros", bNeFaktTros))
            .Parameters.Add(New SqlParameter("@NeFaktDanok1", bNeFaktDanok1))
            .Parameters.Add(New SqlParameter("@NeFaktDanok2", bNeFaktDanok2))
            .Parameters.Add(New SqlParameter("@Danok1Opc", bDanok1Opc))
            .Parameters.Add(New SqlParameter("@Danok2Opc", bDanok2Opc))
            .Parameters.Add(New SqlParameter("@Prelevman", bPrelevman))
            .Parameters.Add(New SqlParameter("@Prevoz", bPrevoz))
            .Parameters.Add(New SqlParameter("@Osiguruv", bOsiguruv))
            .Parameters.Add(New SqlParameter("@Spedicija", bSpedicija))
            .Parameters.Add(New SqlParameter("@BProvizija", bBProvizija))
            .Parameters.Add(New SqlParameter("@Carina", bCarina))
            .Parameters.Add(New SqlParameter("@Drugo", bDrugo))
            .Parameters.Add(New SqlParameter("@PrevozPoTez", bPrevozPoTez))
            .Parameters.Add(New SqlParameter("@Kalo", bKalo))
            .Parameters.Add(New SqlParameter("@Kasa", bKasa))
            .Parameters.Add(New SqlParameter("@Akciza", bAkciza))
            If DaliDokrId Then
                ' Declared as an Int output parameter, so SmestiID can read the id the procedure
                ' assigns to the new row.
                .Parameters.Add(New SqlParameter("@DevKalkID", SqlDbType.Int))
                .Parameters("@DevKalkID").Direction = ParameterDirection.Output
                .Parameters("@Broj_Kalk").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
        'potreben zatoa sto brojot nema saldo i ne moze da go brojki.stavki
        bDokrId = Convert.ToInt32(NovCmd.Parameters("@DevKalkID").Value)
        bBrojKalk = Convert.ToString(NovCmd.Parameters("@Broj_kalk").Value)
    End Sub

    ''' <summary>
    ''' Inserts the detail rows for the current key in three passes: every item line, then every
    ''' CarNaim entry, then every CarNaim detail line. The command text and parameters are reset
    ''' inside each iteration because one SqlCommand, and so one transaction, is reused for every
    ''' row. Each array must be a real array, and a zero-length one skips its pass. The method
    ''' itself always returns True, so a failed ExecuteNonQuery reaches the caller only as an
    ''' exception.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bMatDevStav)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajDevStavk"
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Sifra_Art", bMatDevStav(i).StSifra_Art))
                ' The stored quantity carries bZnak's sign: a quantity of 5 with Znak -1 is
                ' written as -5, and DodeliStavkiOdReader turns it back into 5 on load.
                .Parameters.Add(New SqlParameter("@Kolic", (bZnak * bMatDevStav(i).StKolic)))
                .Parameters.Add(New SqlParameter("@DevCena", bMatDevStav(i).StDevCena))
                .Parameters.Add(New SqlParameter("@Uces", bMatDevStav(i).StUces))
                .Parameters.Add(New SqlParameter("@CenaIznos", bMatDevStav(i).StCenaIznos))
                .Parameters.Add(New SqlParameter("@PTar", bMatDevStav(i).StPTar))
                .Parameters.Add(New SqlParameter("@POsn", bMatDevStav(i).StPOsn))
                .Parameters.Add(New SqlParameter("@CarBroj", bMatDevStav(i).StCarBroj))
                .Parameters.Add(New SqlParameter("@CarProc", bMatDevStav(i).StCarProc))
                ' Derived cost and price values are rounded to 6 decimals before storing, while
                ' quantities, currency price, discount and percentages are sent unrounded.
                .Parameters.Add(New SqlParameter("@Prelevman", Math.Round(bMatDevStav(i).StPrelev, 6)))
                .Parameters.Add(New SqlParameter("@TrPredCar", Math.Round(bMatDevStav(i).StTrPredCar, 6)))
                .Parameters.Add(New SqlParameter("@TrPoCar", Math.Round(bMatDevStav(i).StTrPoCar, 6)))
                .Parameters.Add(New SqlParameter("@ProdCena", Math.Round(bMatDevStav(i).StProdCena, 6)))
                .Parameters.Add(New SqlParameter("@DanProdCena", bMatDevStav(i).StDanProdCena))
                .Parameters.Add(New SqlParameter("@NabCena", Math.Round(bMatDevStav(i).StNabCena, 6)))
                .Parameters.Add(New SqlParameter("@EdPlatDan", Math.Round(bMatDevStav(i).StEdPlatDan, 6)))
                .Parameters.Add(New SqlParameter("@EdTrosok", Math.Round(bMatDevStav(i).StEdTrosok, 6)))
                .Parameters.Add(New SqlParameter("@KaloProc", bMatDevStav(i).StKaloProc))
                .Parameters.Add(New SqlParameter("@EdPrelevman", Math.Round(bMatDevStav(i).StEdPrelevman, 6)))
                .Parameters.Add(New SqlParameter("@EdSpedicija", Math.Round(bMatDevStav(i).StEdSpedicija, 6)))
                .Parameters.Add(New SqlParameter("@EdBankProviz", Math.Round(bMatDevStav(i).StEdBankProviz, 6)))
                .Parameters.Add(New SqlParameter("@EdKalo", Math.Round(bMatDevStav(i).StEdKalo, 6)))
                .Parameters.Add(New SqlParameter("@DrugiTros", Math.Round(bMatDevStav(i).StDrugiTros, 6)))
                .Parameters.Add(New SqlParameter("@Carina", Math.Round(bMatDevStav(i).StCarina, 6)))
                ' A blank KontrSer is stored as NULL rather than an empty string, and a non-blank
                ' one is trimmed.
                If bMatDevStav(i).StKontrSer.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@KontrSer", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KontrSer", bMatDevStav(i).StKontrSer.Trim))
                End If
                .Parameters.Add(New SqlParameter("@FaktKolic", bMatDevStav(i).StFaktKolic))
                .Parameters.Add(New SqlParameter("@Alt_Kolic", bMatDevStav(i).STAlt_Kolic))
                .Parameters.Add(New SqlParameter("@SpecCena", bMatDevStav(i).STSpecCena))
                .ExecuteNonQuery()
            Next i
            For i = 0 To UBound(bDevNaim)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajDevNaim"
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@CarBroj", bDevNaim(i).CarBroj))
                .Parameters.Add(New SqlParameter("@Danok1", bDevNaim(i).Danok1))
                .Parameters.Add(New SqlParameter("@Danok2", bDevNaim(i).Danok2))
                .ExecuteNonQuery()
            Next i
            For i = 0 To UBound(bDevNaimSt)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajDevNaimSt"
                ParamKluc(MojCmd)
                ' The parent's CarBroj, held in Sifra, links each detail line to its CarNaim row.
                .Parameters.Add(New SqlParameter("@CarBroj", bDevNaimSt(i).Sifra))
                .Parameters.Add(New SqlParameter("@Opis", bDevNaimSt(i).Opis))
                .Parameters.Add(New SqlParameter("@Iznos", bDevNaimSt(i).Iznos))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Calls VratiPrethSostojba on every sub-object already saved during this pass, so their
    ''' in-memory state goes back when a later save fails. Nothing means no sub-object was saved
    ''' yet, and the method just returns.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba As BazaOpstObj())
        Dim i As Integer
        If acPametiSostojba Is Nothing Then
            Return
        End If

        For i = 0 To UBound(acPametiSostojba)
            acPametiSostojba(i).VratiPrethSostojba()
        Next i
    End Sub
    ''' <summary>
    ''' Saves the details, then the warehouse document, then each financial document that has a
    ''' customer code, all on the caller's transaction. Every sub-object saved successfully is added
    ''' to acPametiSostojba. On the first failure those objects are rolled back in memory through
    ''' VratiSostZacuvaniObj, and False is returned so the caller can abandon the transaction.
    ''' PrvaGreska keeps the earliest error, because it is only overwritten while its message is
    ''' still empty.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim LoSo As Greski

        Dim acPametiSostojba As BazaOpstObj()
        If CistoDodatnoNov(MojCmd) Then
            ' An undefined warehouse document is skipped entirely, and the financial documents are
            ' still saved.
            If MojDokr.SostObj <> SostDataObj.Nedefiniran Then
                LoSo.Poraka = ""
                MojDokr.PostaviBrojDokAkoMoras(bBrojKalk)
                MojDokr.PovekeObidi = False
                If MojDokr.Zacuvaj(LoSo, MojCmd.Transaction) = False Then
                    If PrvaGreska.Poraka = "" Then PrvaGreska = LoSo
                    VratiSostZacuvaniObj(acPametiSostojba)
                    Return False
                Else
                    ' An object is recorded only after its save succeeds, so a rollback never
                    ' touches an object that was not written.
                    UnvPole.DodajElementBaza(acPametiSostojba, MojDokr)
                End If
            End If

            Dim i As Integer
            ' Without a financial document list, only the details and the warehouse document are
            ' saved.
            If MoiFinDok Is Nothing = False Then
                For i = 0 To UBound(MoiFinDok)
                    'PRVO DOKR, i Site Fin Dok, SPROTIVNO NE GO NAOGJA KLJUCOT PRI VLEZ
                    If MoiFinDok(i).SostObj <> SostDataObj.Nedefiniran Then
                        ' Financial documents without a customer code are not saved here; on edit,
                        ' BrisiFinDok with Site False removes their stored copies instead.
                        If MoiFinDok(i).Sifra_Kup <> "" Then
                            LoSo.Poraka = ""
                            ' Each financial document receives the calculation number as an
                            ' integer, so bBrojKalk must hold digits at this point.
                            MoiFinDok(i).Broj_kalk = Convert.ToInt32(bBrojKalk)
                            MoiFinDok(i).MaxObidi = 200
                            ' When DevKalkEcdOpis is D, the financial document's description is
                            ' replaced by the calculation's ECD.
                            If TekParam.DevKalkEcdOpis = "D" Then
                                MoiFinDok(i).Opis = ECD
                            End If
                            If MoiFinDok(i).Zacuvaj(LoSo, MojCmd.Transaction) = False Then
                                If PrvaGreska.Poraka = "" Then PrvaGreska = LoSo
                                VratiSostZacuvaniObj(acPametiSostojba)
                                Return False
                            Else
                                UnvPole.DodajElementBaza(acPametiSostojba, MoiFinDok(i))
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes stored financial documents. With Site True it deletes every one loaded from the
    ''' database, and with Site False only those whose customer code is empty. Objects not loaded
    ''' from the database are skipped. The first failed delete stops the loop and returns False, and
    ''' its error detail in LoSo is not passed on. No list means nothing to delete, and the result
    ''' is True.
    ''' </summary>
    Protected Function BrisiFinDok(ByVal MojCmd As SqlCommand, ByVal Site As Boolean) As Boolean
        Dim i As Integer
        Dim LoSo As Greski
        If MoiFinDok Is Nothing = False Then
            For i = 0 To UBound(MoiFinDok)
                If Site Or MoiFinDok(i).Sifra_Kup = "" Then
                    If MoiFinDok(i).SostObj = SostDataObj.DefiniranOdBaza Then
                        If MoiFinDok(i).Brisi(LoSo, MojCmd.Transaction) = False Then
                            Return False
                        End If
                    End If
                End If
            Next
        End If
        Return True
    End Function
    ''' <summary>
    ''' Removes the stored detail rows in the order items, CarNaim detail lines, CarNaim entries.
    ''' Each procedure reports through its return value, and any nonzero value stops the chain, so
    ''' the remaining deletes are not run. An exception is caught and turned into False, which means
    ''' the caller sees only success or failure.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean

        Dim Greska As Integer
        Dim Sostojba As Boolean = False

        Try
            With MojCmd
                .CommandText = ("sp_BrisiDevStavk")
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                ' The return value is read after ExecuteNonQuery has finished; 0 means success.
                Greska = Convert.ToInt32(.Parameters("@Greska").Value)

                If Greska = 0 Then
                    Sostojba = True
                Else
                    Sostojba = False
                End If

                If Sostojba Then
                    .CommandText = ("sp_BrisiDevNaimSt")
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                    If Greska = 0 Then
                        Sostojba = True
                    Else
                        Sostojba = False
                    End If
                End If

                If Sostojba Then
                    .CommandText = ("sp_BrisiDevNaim")
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()
                    Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                    If Greska = 0 Then
                        Sostojba = True
                    Else
                        Sostojba = False
                    End If
                End If
            End With
        Catch ex As Exception
            Sostojba = False
        End Try
        Return Sostojba
    End Function
    ''' <summary>
    ''' An edit replaces the details wholesale. It deletes all detail rows, then deletes the stored
    ''' financial documents that have no customer code, then inserts everything again through
    ''' DodatnoNov. DodatnoNov also saves the warehouse document and the financial documents that
    ''' have a customer code. Any step returning False stops the rest.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If BrisiFinDok(MojCmd, False) = False Then
                Return False
            End If
            If DodatnoNov(MojCmd) = False Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Removes everything tied to the calculation: the detail rows, every stored financial
    ''' document, then the warehouse document if it came from the database. The first failure
    ''' returns False and leaves the later deletes undone.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) = False Then
            Return False
        End If
        If BrisiFinDok(MojCmd, True) = False Then
            Return False
        End If
        Dim LoSo As Greski
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If MojDokr.Brisi(LoSo, MojCmd.Transaction) = False Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub ParamKlucDokr(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_dok", Convert.ToInt16(bSifra_Dok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(bBroj_dok)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
        End With
    End Sub
    ''' <summary>
    ''' Adds the three-part key. Sifra_oe goes in as Int16 and the number as Int32, so bSifra_oe
    ''' must be numeric text within Int16 range and bBrojKalk must be numeric text. Convert fails on
    ''' an empty string, so the number must be set before any command that uses this key.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)

        'NE SE VRAKJA VO ENDEDIT-SOSTOJBA-NOVONESZACUVANO
        'zatoa vo funkcija SmestiID (nakraj na BazaOpstoj.Zacuvaj).
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(bBrojKalk)))
        End With
    End Sub

    ''' <summary>
    ''' Builds the same key from the values stored by the public Podigni overload, with the same
    ''' numeric conversions and the same range limits.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlParameter("@Broj_Kalk", Convert.ToInt32(pBrojKalk)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", pSifra_dok))
        End With
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        ' Vrakjanje na detalite (DevStavk1 i DevNaim od papir i devcelosnakal od sql)   
        Dim readerX As System.Data.SqlClient.SqlDataReader
        Dim Vidlivost As Boolean
        Dim MojCmd As New SqlCommand()
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                ' With DaliPelveLin = "D" the _Mag procedure is used. That procedure returns the
                ' LotBr, ImeBoja and ImeVelic columns that DodeliStavkiOdReader then reads.
                If TekParam.DaliPelveLin = "D" Then
                    .CommandText = "sp_MatStavkiOdDevKalk_Mag"
                Else
                    .CommandText = "sp_MatStavkiOdDevKalk"
                End If
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            readerX = MojCmd.ExecuteReader

            DodeliStavkiOdReader(readerX)

            readerX.Close()

            ' The Int32 return value is used as a Boolean, so any nonzero value counts as failure.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) Then
                MsgBox("Greska - Nema Stavki", _
                      MsgBoxStyle.OkOnly, Nothing)

                Exit Sub
            End If

            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_DevNaimOdDevKalk"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            readerX = MojCmd.ExecuteReader

            DodeliNaimOdReader(readerX)

            readerX.Close()

            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) Then
                MsgBox("Greska - Naimenuvanja", _
                      MsgBoxStyle.OkOnly, Nothing)

                Exit Sub
            End If

            'stavki za naimenuvanja
            Dim i As Integer
            ' One procedure call per CarNaim entry. DodeliNaimStOdReader appends to bDevNaimSt, so
            ' the lines of all entries end up in one array in entry order.
            For i = 0 To UBound(bDevNaim)
                With MojCmd
                    .Connection = cnTek
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_DevNaimStOdDevKalk"
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@CarBroj", bDevNaim(i).CarBroj))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                End With

                readerX = MojCmd.ExecuteReader

                DodeliNaimStOdReader(readerX, bDevNaim(i).CarBroj)
                readerX.Close()

                If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) Then
                    MsgBox("Greska - Stavki Naimenuvanja", _
                            MsgBoxStyle.OkOnly, Nothing)

                    Exit Sub
                End If
            Next

            ' The warehouse document is reloaded under the same key so that Prenesen, SMST,
            ' Norrelor_Tek_Ceni and Sifra_Div reflect what is stored with it.
            With MojDokr
                .Odnovo()
                .ForsNov = False
                .Sifra_oe = bSifra_oe
                ' Uses the Sifra_dok property, which returns bSifra_Dok.
                .Sifra_dok = Sifra_dok
                .Broj_dok = bBroj_dok

                bPrenesen = .Prenesen
                bSMST = .SMST
                bNorrelor_Tek_Ceni = .Norrelor_Tek_Ceni
                bSifra_Div = .Sifra_Div

            End With

        Catch ex As Exception
            Vidlivost = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not readerX Is Nothing Then
                If Not readerX.IsClosed Then readerX.Close()
            End If
            ' The partly read details must not be saved back, so the object is left undefined.
            eSostojba = SostDataObj.Nedefiniran
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the financial document list from the database. Keys are first collected into ExtTab
    ''' while the reader is open, and the BazaFinDok objects are created only after the reader is
    ''' closed, each receiving its key through property setters. Unlike PodigniDodatno, an error
    ''' here is shown and not rethrown.
    ''' </summary>
    Protected Overrides Sub PodigniExtraDodatno(ByVal cnTek As SqlConnection)

        Dim readerX As System.Data.SqlClient.SqlDataReader
        Dim MojCmd As New SqlCommand()
        Dim ExtTab() As PolinjaZaKluc
        Dim Vidlivost As Boolean

        ' The list is cleared first, so the first DodajNovFinDok call starts a fresh array.
        MoiFinDok = Nothing

        Try
            Dim i As Integer
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = ("sp_PodigniAnFinDokDevKalk")
                .Parameters.Clear()
                ParamKluc(MojCmd)

                readerX = .ExecuteReader

                i = -1
                ' ReDim ExtTab(0) only gives the array a starting size; the row count is kept in
                ' i. With no rows i stays -1, the creating loop never runs, and MoiFinDok stays
                ' Nothing.
                ReDim ExtTab(0)
                While readerX.Read
                    i = i + 1
                    ReDim Preserve ExtTab(i)
                    With ExtTab(i)
                        .Sifra_OE = Convert.ToInt32(readerX("Sifra_OE"))
                        .Sifra_Dok = Convert.ToInt32(readerX("Sifra_dok"))
                        .Broj_dok = Convert.ToInt32(readerX("Broj_dok"))
                    End With
                End While
                readerX.Close()
            End With
            Dim f As Integer
            For f = 0 To i
                Dim xfin As BazaFinDok
                xfin = DodajNovFinDok()
                With xfin
                    .Odnovo()
                    ' The integer key parts read from the reader are turned back into the string
                    ' form that the BazaFinDok properties take.
                    .Sifra_OE = Convert.ToString(ExtTab(f).Sifra_OE)
                    .Sifra_Dok = Convert.ToString(ExtTab(f).Sifra_Dok)
                    .Broj_dok = Convert.ToString(ExtTab(f).Broj_dok)
                End With
            Next f
        Catch ex As Exception
            Vidlivost = False
            Try
                readerX.Close()
            Catch ex1 As Exception
            End Try
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks validity before a save. An undefined object fails with Nedefiniran. A new calculation
    ''' fails when its warehouse document is already stored, with a message built from Sifra_oe,
    ''' Sifra_Dok and Broj_dok. A message already present in NasaGreska also makes the check return
    ''' False.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim NegStr As String = resTek.GetStrRob("nevneseno")
        Dim PoleStr As String = resTek.GetStrRob("pole")
        Dim StrGreska As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If StrGreska <> "" Then
            NasaGreska.Poraka = NegStr & PoleStr & StrGreska
            Return False
        End If
        ' For a new calculation, MojDokr reporting DefiniranOdBaza means a warehouse document with
        ' that key already exists in the database.
        If eSostojba = SostDataObj.DefiniranNov And MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifra_oe & "/" & bSifra_Dok & "-" & bBroj_dok & " " & resTek.GetStrRob("postoi")
            Return False
        End If
        If NasaGreska.Poraka <> "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Rebuilds bMatDevStav from the item reader, growing the array by one element per row. The
    ''' ReDim to -1 gives an empty array first, so a result with no rows leaves a zero-length array
    ''' rather than Nothing. Quantities are made positive with Math.Abs because CistoDodatnoNov
    ''' stores them with bZnak's sign. StPosnPren starts equal to StPOsn.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
        'rekv vo nabavna cena od magacin go zema
        Dim broj As Integer = -1
        ReDim bMatDevStav(-1)
        Dim SifBoja As String
        Dim ImeBoja As String
        Dim SifVelic As String
        Dim LotBr As String
        While sqlRead.Read
            broj = broj + 1
            ReDim Preserve bMatDevStav(broj)
            With bMatDevStav(broj)
                .StSifra_Art = sqlRead("sifra_art").ToString
                .StKolic = Math.Abs(Convert.ToDecimal(sqlRead("kolic")))
                .StDevCena = ObjVoDec(sqlRead("devcena"))
                .StUces = ObjVoDec(sqlRead("uces"))
                .StCenaIznos = sqlRead("cenaiznos").ToString
                .StNabCena = ObjVoDec(sqlRead("nabcena"))
                .StPOsn = ObjVoDec(sqlRead("posn"))
                .StPosnPren = .StPOsn
                .StPTar = sqlRead("ptar").ToString
                .StCarBroj = sqlRead("carbroj").ToString
                .StCarProc = ObjVoDec(sqlRead("carproc"))
                .StPrelev = ObjVoDec(sqlRead("prelevman"))
                .StTrPredCar = ObjVoDec(sqlRead("trpredcar"))
                .StTrPoCar = ObjVoDec(sqlRead("trpocar"))
                .StProdCena = ObjVoDec(sqlRead("prodcena"))
                .StDanProdCena = ObjVoStr(sqlRead("danprodcena"))
                .StNabCena = ObjVoDec(sqlRead("nabcena"))
                .StEdPlatDan = ObjVoDec(sqlRead("edplatdan"))
                .StEdTrosok = ObjVoDec(sqlRead("edtrosok"))
                .StKaloProc = ObjVoDec(sqlRead("KaloProc"))
                .StEdPrelevman = ObjVoDec(sqlRead("edPrelevman"))
                .StEdSpedicija = ObjVoDec(sqlRead("edSpedicija"))
                .StEdBankProviz = ObjVoDec(sqlRead("edBankProviz"))
                .StEdKalo = ObjVoDec(sqlRead("edKalo"))
                .StDrugiTros = ObjVoDec(sqlRead("DrugiTros"))
                .StCarina = ObjVoDec(sqlRead("Carina"))
                .StKontrSer = ObjVoStr(sqlRead("KontrSer"))
                .StImeArt = sqlRead("imeart").ToString()
                .StEdMera = sqlRead("sedmera").ToString()
                .StFaktKolic = ObjVoDec(sqlRead("FaktKolic"))
                .STAlt_Kolic = ObjVoDec(sqlRead("Alt_Kolic"))
                .STSpecCena = ObjVoDec(sqlRead("SpecCena"))

                .STSifBoja = ""
                .STimeBoja = ""
                .STSifVelic = ""
                .StImeVelic = ""
                ' Colour and size stay blank unless DaliPelveLin = "D" and the row has a non-blank
                ' LotBr.
                If TekParam.DaliPelveLin = "D" Then
                    'Vo MatProdnalog("sp_MatStavkiOdProdnalog_Mag"), pokraj LotBr od PodigniStavki plakaj i ImeBoja,ImeBoja ,SifBoja i SifVelic
                    LotBr = ObjVoStr(sqlRead("LotBr")).Trim
                    If LotBr <> "" Then
                        .STimeBoja = ObjVoStr(sqlRead("ImeBoja"))
                        .StImeVelic = ObjVoStr(sqlRead("ImeVelic"))

                        ' The colour and size codes are derived from the lot number through
                        ' BazaMagStavr.OdLot_BojaGol, while their names come straight from the
                        ' row.
                        BazaMagStavr.OdLot_BojaGol(LotBr, SifBoja, SifVelic, ImeBoja)
                        .STSifBoja = SifBoja
                        .STSifVelic = SifVelic
                    End If
                End If
            End With
        End While
    End Sub
    ''' <summary>
    ''' Rebuilds bDevNaim from the reader, with a ReDim to -1 first so that no rows give a
    ''' zero-length array. danok1 and danok2 go through Convert.ToDecimal, so those columns must
    ''' hold values.
    ''' </summary>
    Private Sub DodeliNaimOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
        Dim broj As Integer = -1
        ReDim bDevNaim(-1)
        While sqlRead.Read
            broj = broj + 1
            ReDim Preserve bDevNaim(broj)
            With bDevNaim(broj)
                .CarBroj = sqlRead("carbroj").ToString
                .Danok1 = Convert.ToDecimal(sqlRead("danok1"))
                .Danok2 = Convert.ToDecimal(sqlRead("danok2"))
                .Ime = sqlRead("ime").ToString
            End With
        End While
    End Sub
    ''' <summary>
    ''' Appends the reader's rows to bDevNaimSt instead of replacing it, tagging each row with CBr.
    ''' The start index comes from the current upper bound: with 2 lines already present (upper
    ''' bound 1) and 3 new rows, i runs 1 to 3 and the new lines land at 2, 3 and 4. Nothing clears
    ''' the array here, so it must be empty before the first call of a load. DrugoReset leaves it
    ''' with upper bound -1, which puts the first row at 0.
    ''' </summary>
    Private Sub DodeliNaimStOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal CBr As String)
        Dim Broj As Integer = UBound(bDevNaimSt)
        Dim i As Integer
        While sqlRead.Read
            i = i + 1
            ReDim Preserve bDevNaimSt(Broj + i)
            With bDevNaimSt(Broj + i)
                .Sifra = CBr
                .Opis = sqlRead("opis").ToString
                .Iznos = Convert.ToDecimal(sqlRead("iznos"))
            End With
        End While
    End Sub
    ''' <summary>
    ''' Refills the linked warehouse document from the calculation header and bStavr. It totals the
    ''' items in the currency, builds an identification text from the number, the currency name and
    ''' the signed total, and picks the customer code from the financial documents. It then sets the
    ''' warehouse document fields. NajdiSmestiZbirovi is called last, so it works on the finished
    ''' field values and lines.
    ''' </summary>
    Private Sub PopolniDokr(ByVal DanProdCena As String)
        Dim EvidBrojDokr As String
        Dim ECD As String
        '---------------------------Informacija--------------------------------------
        'EvidBroj
        Dim DevVal As String = ""
        Dim ImeVal As String = ""
        Dim VkIznos As Decimal = 0
        Dim i As Integer
        Dim LoSo As Greski
        Dim wVal As New BazaValuti
        ' If the currency cannot be loaded, its name stays empty and the identification holds only
        ' the number and the total.
        If wVal.Podigni(bKojaVal, PodigniOpcii.Postoecki, LoSo) Then
            ImeVal = wVal.ImeVal
        End If
        For i = 0 To UBound(bMatDevStav)
            ' Each item adds its quantity times its currency price, less its own discount and less
            ' the Kasa percentage. For example, 10 × 5.00 with a 10% discount and Kasa 0 gives 10
            ' × 5 × 0.9 × 1 = 45.
            VkIznos = VkIznos + (bMatDevStav(i).StKolic * bMatDevStav(i).StDevCena * (1 - (bMatDevStav(i).StUces / 100)) * (1 - (bKasa / 100)))
        Next i
        '---------------------------Brojki-------------------------------------------
        ImeVal = ImeVal & Convert.ToString(Math.Round(VkIznos * bZnak, 2)).Trim

        '------------------------------------------------------------------------------------------------------------------
        ' SifraKup na DokrPoDefault od TipDok popolnet od DevKup4
        '

        EvidBrojDokr = "DEV.KALK." & bBrojKalk
        ' Keeps Identif_Br near 25 characters. With number 123 the prefix DEV.KALK.123 is 12
        ' characters, so with the space it is kept while the currency-and-total text has at most
        ' 12 characters. Beyond that the prefix shrinks to D.K.123.
        If (EvidBrojDokr & " " & ImeVal).Length > 25 Then
            EvidBrojDokr = "D.K." & bBrojKalk
        End If

        Dim wSifra_kup As String = ""
        If MoiFinDok Is Nothing = False Then
            For i = 0 To UBound(MoiFinDok)
                ' The first financial document whose type equals TekParam.DevkTipdMatFra supplies
                ' the customer code; if there is none, Sifra_Kup stays empty.
                If MoiFinDok(i).Sifra_Dok = TekParam.DevkTipdMatFra.ToString Then
                    wSifra_kup = MoiFinDok(i).Sifra_Kup
                    Exit For
                End If
            Next i
        End If

        With MojDokr
            .Odnovo()
            ' ForsNov follows the calculation's own state, so only a new calculation sets ForsNov
            ' True on its warehouse document.
            If SostObj = SostDataObj.DefiniranNov Then
                .ForsNov = True
            Else
                .ForsNov = False
            End If
            .Sifra_oe = bSifra_oe
            .Sifra_dok = bSifra_Dok
            .Broj_dok = bBroj_dok
            .Sifra_prim = ""
            .Imadodatna = ""
            .Sifra_Kup = wSifra_kup
            .Sifra_Obj = ""
            .Broj_nal = bBroj_Nal
            .Identif_Br = EvidBrojDokr & " " & ImeVal
            ' ECD is cut to its first 25 characters for Ispratnica, and the full text stays in
            ' bECD.
            If bECD.Length > 25 Then
                ECD = bECD.Substring(0, 25)
            Else
                ECD = bECD
            End If
            .Ispratnica = ECD
            .Opis = bOpis
            .Datum_dok = bDatum_Dok
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = bRok
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = ""
            .Kurs = bKurs
            .KojaVal = bKojaVal
            .DanDokCena = "N"
            ' DanMagCena comes from the caller; the MatDevStavki setter passes the first item's
            ' StDanProdCena.
            .DanMagCena = DanProdCena
            .Toc200 = 0
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .CenaIznos = ""
            .ProcMarza = 0
            .Kod_Danok = ""
            .Stavki = bStavr
            .TekstPosle = ""

            .Sifra_Div = bSifra_Div
            .DaliCenaSoa = bDaliCenaSoa  '26.12.2005 
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
        End With

    End Sub
    ''' <summary>
    ''' Copies a header row into the fields, reading the key columns only when DaliSifra is True. A
    ''' NULL sifra_nal or broj_nal leaves the current value in place, while a NULL TrosVoMatFak
    ''' becomes 0. Any failure shows a message, marks the object undefined and rethrows, so the
    ''' caller's load fails.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_oe = Convert.ToString(sqlRead("Sifra_oe")).Trim
                bSifra_Dok = Convert.ToString(sqlRead("Sifra_Dok"))
                bBrojKalk = Convert.ToString(sqlRead("Broj_kalk"))
            End If

            bStorno = Convert.ToString(sqlRead("storno"))
            bECD = Convert.ToString(sqlRead("ecd"))

            bOpis = Convert.ToString(sqlRead("Opis"))
            bKurs = Convert.ToDecimal(sqlRead("Kurs"))
            bKojaVal = Convert.ToString(sqlRead("KojaVal"))
            bDatum_Dok = Convert.ToDateTime(sqlRead("datum_dok"))
            bBroj_dok = Convert.ToString(sqlRead("Broj_dok")).Trim
            If sqlRead("sifra_nal") Is DBNull.Value = False Then
                bSifra_Nal = Convert.ToString(sqlRead("Sifra_nal")).Trim
            End If
            If sqlRead("broj_nal") Is DBNull.Value = False Then
                bBroj_Nal = Convert.ToInt32(sqlRead("broj_nal"))
            End If

            If sqlRead("TrosVoMatFak") Is DBNull.Value = False Then
                bTrosVoMatFak = Convert.ToDecimal(sqlRead("TrosVoMatFak"))
            Else
                bTrosVoMatFak = 0
            End If
            bNeFaktTros = ObjVoDec(sqlRead("NeFaktTros"))
            bNeFaktDanok1 = ObjVoDec(sqlRead("NeFaktDanok1"))
            bNeFaktDanok2 = ObjVoDec(sqlRead("NeFaktDanok2"))
            bDanok1Opc = ObjVoDec(sqlRead("Danok1Opc"))
            bDanok2Opc = ObjVoDec(sqlRead("Danok2Opc"))
            bPrelevman = ObjVoDec(sqlRead("Prelevman"))
            bPrevoz = ObjVoDec(sqlRead("Prevoz"))
            bOsiguruv = ObjVoDec(sqlRead("Osiguruv"))
            bSpedicija = ObjVoDec(sqlRead("Spedicija"))
            bBProvizija = ObjVoDec(sqlRead("BProvizija"))
            bCarina = ObjVoDec(sqlRead("Carina"))
            bDrugo = ObjVoDec(sqlRead("Drugo"))
            bVoGLK = ObjVoStr(sqlRead("VoGLK"))
            bPrevozPoTez = ObjVoStr(sqlRead("PrevozPoTez"))
            bKalo = ObjVoDec(sqlRead("Kalo"))
            bKasa = ObjVoDec(sqlRead("Kasa"))
            bAkciza = ObjVoDec(sqlRead("Akciza"))
            bRealOe = ObjVoStr(sqlRead("Sifra_OENar"))
            bRealDok = ObjVoStr(sqlRead("Sifra_Nar"))
            bRealBroj = ObjVoStr(sqlRead("Broj_Nar"))
        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
            eSostojba = SostDataObj.Nedefiniran
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Sifra_oe and Sifra_Dok are always required, but the number only when GledajBroj is True, so
    ''' SledenBroj can run before a number exists.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_oe = "" Or bSifra_Dok = "" Then Return False
        If GledajBroj And bBrojKalk = "" Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Loads by an explicit key. The three values are stored in the p-fields, and Podigni with
    ''' False makes ParamPodigni use ParamKluc_OdParam. DodeliOdObj is raised afterwards whether or
    ''' not loading succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Broj_Kalk As String, ByVal Sifra_Dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_oe = Sifra_oe
        pBrojKalk = Broj_Kalk
        pSifra_dok = Sifra_Dok
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    ''' <summary>
    ''' Reloads by the current key fields and accepts either an existing or a missing row
    ''' (PostoiNepostoi), then raises DodeliOdObj whatever the result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim LoSo As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, LoSo)
        RaiseEvent DodeliOdObj()
    End Function
    ''' <summary>
    ''' Runs after a key part changes. It clears the number, raising SmenetBroj only if one was set,
    ''' marks the object undefined and calls MojRaise.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrojKalk <> "" Then
            bBrojKalk = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub
    ''' <summary>
    ''' Proposes the next number from the BazaBrDok record for the same Sifra_oe and Sifra_Dok. A
    ''' stored Broj_Dok of 41 gives 42, a missing record gives 1, and an incomplete key gives an
    ''' empty string. Nothing is written, so two callers can receive the same proposal.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As SqlConnection) As String
        Dim LoSo As Greski
        SledenBroj = ""
        If KompletenKluc(False) = False Then Return ""
        Dim wBrojDok As New BazaBrDok
        With wBrojDok
            .Sifra_OE = bSifra_oe
            .Sifra_Dok = bSifra_Dok
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, LoSo) Then
                SledenBroj = Convert.ToString(TxtVoInt(.Broj_Dok) + 1)
            Else
                SledenBroj = "1"
            End If
        End With
    End Function
    ''' <summary>
    ''' Creates a financial document and appends it. The first call makes a one-element array
    ''' holding it at index 0 (i is still 0), and later calls grow the array by one and place it at
    ''' the new last index. The caller fills the returned object.
    ''' </summary>
    Public Function DodajNovFinDok() As BazaFinDok
        Dim fine As New BazaFinDok
        Dim i As Integer
        If MoiFinDok Is Nothing Then
            ReDim MoiFinDok(0)
        Else
            i = UBound(MoiFinDok) + 1
            ReDim Preserve MoiFinDok(i)
        End If
        MoiFinDok(i) = fine
        Return fine
    End Function

#Region "Properties"
    ''' <summary>
    ''' A trimmed value that differs from the current one reloads DaliRokKontr from the BazaOrgEd
    ''' record and clears the number through SrediBroj. The value is then passed to MojDokr, and
    ''' Nabavni is read back from it. If the record cannot be loaded, DaliRokKontr keeps its old
    ''' value. Setting the same value does nothing.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Dim Str_oe As String
            Dim LoSo As Greski
            Str_oe = Trim(Value)
            If Str_oe <> bSifra_oe Then
                bSifra_oe = Str_oe
                Dim bOe As New BazaOrgEd
                If bOe.Podigni(bSifra_oe, PodigniOpcii.Postoecki, LoSo) Then
                    bDaliRokKontr = bOe.DaliRokKontr
                End If
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()

                MojDokr.Sifra_oe = bSifra_oe
                bNabavni = MojDokr.Nabavni
            End If
        End Set
    End Property
    ''' <summary>
    ''' There is no change check here: every assignment trims the value and reloads when the key is
    ''' complete. Changing Sifra_oe or Sifra_dok clears the number, so the number must be assigned
    ''' after those two for a load to happen.
    ''' </summary>
    Public Property Broj_kalk() As String
        Get
            Return bBrojKalk
        End Get
        Set(ByVal Value As String)
            bBrojKalk = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    ''' <summary>
    ''' Like Sifra_oe, a change clears the number. The warehouse document then receives the type,
    ''' and its Sifra_nal is adopted only while the calculation has none, so a value that was set
    ''' explicitly is not overwritten.
    ''' </summary>
    Public Property Sifra_dok() As String
        Get
            Return bSifra_Dok
        End Get
        Set(ByVal Value As String)
            Dim StrDokr As String = Trim(Value)
            If StrDokr <> bSifra_Dok Then
                bSifra_Dok = StrDokr
                SrediBroj()

                If KompletenKluc(True) Then SebePodigni()
                MojDokr.Sifra_dok = bSifra_Dok
                If bSifra_Dok <> "" And bSifra_Nal = "" Then
                    bSifra_Nal = MojDokr.Sifra_nal
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' A changed, trimmed number is marked through ObrabCepnat(True) and passed to MojDokr, keeping
    ''' the warehouse document number in step with the calculation.
    ''' </summary>
    Public Property Broj_dok() As String
        Get
            Return bBroj_dok
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bBroj_dok Then
                bBroj_dok = Value.Trim
                ObrabCepnat(True)
                MojDokr.Broj_dok = bBroj_dok
            End If
        End Set
    End Property
    Public ReadOnly Property DokrVrati_SamoAkoMoras() As BazaDokr
        Get
            Return MojDokr
        End Get
    End Property
    Public Property Storno() As String
        Get
            Return bStorno
        End Get
        Set(ByVal Value As String)
            Dim StrVal As String = Trim(Value)
            If Value <> bStorno Then
                bStorno = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Compared and stored trimmed, so surrounding blanks on their own never count as a change.
    ''' </summary>
    Public Property ECD() As String
        Get
            Return bECD
        End Get
        Set(ByVal Value As String)
            Dim StrVal As String = Trim(Value)
            If StrVal <> bECD Then
                bECD = StrVal
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Opis() As String

        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value <> bOpis Then
                bOpis = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Nal Then
                bSifra_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Broj_nal() As Integer
        Get
            Return bBroj_Nal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBroj_Nal Then
                bBroj_Nal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    'PRIVREMENO

    Public Property Datum_dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Dok Then
                bDatum_Dok = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the numeric and text setters that follow store the value and call
    ''' ObrabCepnat(True) only when it differs from the stored one. Reassigning an equal value
    ''' therefore leaves the object's state as it is.
    ''' </summary>
    Public Property Kurs() As Decimal
        Get
            Return bKurs
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKurs Then
                bKurs = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TrosVoMatFak() As Decimal
        Get
            Return bTrosVoMatFak
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bTrosVoMatFak Then
                bTrosVoMatFak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PrelevmanDod() As Decimal
        Get
            Return bPrelevman
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPrelevman Then
                bPrelevman = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SpedicijaDod() As Decimal
        Get
            Return bSpedicija
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bSpedicija Then
                bSpedicija = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PrevozDod() As Decimal
        Get
            Return bPrevoz
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bPrevoz Then
                bPrevoz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OsiguruvDod() As Decimal
        Get
            Return bOsiguruv
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bOsiguruv Then
                bOsiguruv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BProvizijaDod() As Decimal
        Get
            Return bBProvizija
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBProvizija Then
                bBProvizija = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property CarinaDod() As Decimal
        Get
            Return bCarina
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bCarina Then
                bCarina = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DrugoDod() As Decimal
        Get
            Return bDrugo
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDrugo Then
                bDrugo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kalo() As Decimal
        Get
            Return bKalo
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKalo Then
                bKalo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kasa is applied as a percentage on top of each item's discount in the PopolniDokr total.
    ''' </summary>
    Public Property Kasa() As Decimal
        Get
            Return bKasa
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKasa Then
                bKasa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PrevozPoTez() As String
        Get
            Return bPrevozPoTez
        End Get
        Set(ByVal Value As String)
            If Value <> bPrevozPoTez Then
                bPrevozPoTez = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KojaVal() As String
        Get
            Return bKojaVal
        End Get
        Set(ByVal Value As String)
            If Value <> bKojaVal Then
                bKojaVal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NeFaktTros() As Decimal
        Get
            Return bNeFaktTros
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNeFaktTros Then
                bNeFaktTros = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NeFaktDanok1() As Decimal
        Get
            Return bNeFaktDanok1
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNeFaktDanok1 Then
                bNeFaktDanok1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property NeFaktDanok2() As Decimal
        Get
            Return bNeFaktDanok2
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bNeFaktDanok2 Then
                bNeFaktDanok2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Danok1Opc() As Decimal
        Get
            Return bDanok1Opc
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDanok1Opc Then
                bDanok1Opc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Danok2Opc() As Decimal
        Get
            Return bDanok2Opc
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bDanok2Opc Then
                bDanok2Opc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Akciza() As Decimal
        Get
            Return bAkciza
        End Get
        Set(ByVal Value As Decimal)
            If bAkciza <> Value Then
                bAkciza = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    '-------- Barwnice --------
    Public Property MatDevStavki() As DevStavki()
        Get
            Return bMatDevStav
        End Get
        Set(ByVal Value As DevStavki())
            ' Copies the incoming elements into Privr, and reallocates the stored array only when
            ' the length changes. Each element that differs by Equals is copied, with the object
            ' marked changed. Afterwards bStavr is rebuilt from the items, and PopolniDokr refills
            ' the warehouse document. Passing Nothing clears the items but leaves bStavr and the
            ' warehouse document untouched.
            Dim DanProdCena As String = "N"
            If Value Is Nothing Then
                bMatDevStav = Nothing
                Return
            End If

            Dim GorenB As Integer = UBound(Value)
            Dim Privr(GorenB) As DevStavki
            Array.Copy(Value, Privr, GorenB + 1)

            ' After a reallocation the stored elements hold default values, so nearly every
            ' incoming element counts as different and is copied.
            If bMatDevStav Is Nothing _
                    OrElse Privr.Length <> bMatDevStav.Length Then
                ReDim bMatDevStav(GorenB)
            End If


            Dim i As Integer
            For i = 0 To GorenB

                If Privr(i).Equals(bMatDevStav(i)) = False Then
                    bMatDevStav(i) = Privr(i)
                    ObrabCepnat(True)
                End If
                ' Only the first item decides DanProdCena, which is then applied to every
                ' warehouse line and to the warehouse document.
                If i = 0 AndAlso bMatDevStav(i).StDanProdCena = "D" Then
                    DanProdCena = "D"
                End If
            Next i
            ' Each warehouse line mirrors one item. Line numbers start at 1 and the direction is
            ' V. The document price and purchase price both come from StNabCena and the shop price
            ' from StProdCena. Discount is 0 and CenaIznos is N on every line.
            ReDim bStavr(GorenB)
            For i = 0 To GorenB
                bStavr(i).STRBr = i + 1
                bStavr(i).STVlIzl = "V"
                bStavr(i).STSifra_Art = bMatDevStav(i).StSifra_Art
                bStavr(i).STKolic = bMatDevStav(i).StKolic
                bStavr(i).STAlt_Kolic = bMatDevStav(i).STAlt_Kolic
                bStavr(i).STDokCena = bMatDevStav(i).StNabCena
                bStavr(i).STMagCena = bMatDevStav(i).StProdCena
                bStavr(i).STNabCena = bMatDevStav(i).StNabCena
                bStavr(i).STPOsn = bMatDevStav(i).StPOsn
                ' StPosnPren is rounded to 10 decimals as it goes into the line.
                bStavr(i).STPOsnPren = Math.Round(bMatDevStav(i).StPosnPren, 10)
                bStavr(i).STPTar = bMatDevStav(i).StPTar
                bStavr(i).STUces = 0
                bStavr(i).STDanDokCena = "N"
                bStavr(i).STDanMagCena = DanProdCena
                bStavr(i).STCenaIznos = "N"
                bStavr(i).STKod_Danok = "D"
                bStavr(i).STTros = " "
                ' With TrosFaktKolic set to D, the invoiced quantity is carried in STTros as text;
                ' otherwise STTros stays a single blank.
                If TekParam.TrosFaktKolic = "D" Then
                    bStavr(i).STTros = bMatDevStav(i).StFaktKolic.ToString
                End If
                bStavr(i).STImeMat = " "
                bStavr(i).STEdMera = ""
                bStavr(i).STDobav = ""
                bStavr(i).STCrr = ""
                bStavr(i).STKontrSer = bMatDevStav(i).StKontrSer
            Next i
            ' Only a D is forwarded; any other value leaves MojDokr's NabCKatArtBezDDV as it was.
            If bNabCKatArtBezDDV = "D" Then MojDokr.NabCKatArtBezDDV = "D"
            PopolniDokr(DanProdCena)
        End Set
    End Property
    Public Property DevNaimSt() As StavkiFakt()
        Get
            Return bDevNaimSt
        End Get
        Set(ByVal Value As StavkiFakt())
            ' Follows the same copy-and-compare pattern as MatDevStavki, but nothing derived is
            ' rebuilt afterwards.
            If Value Is Nothing Then
                bDevNaimSt = Nothing
                Return
            End If
            Dim GorenB As Integer = UBound(Value)
            Dim Privr(GorenB) As StavkiFakt
            Array.Copy(Value, Privr, GorenB + 1)
            If bDevNaimSt Is Nothing = True OrElse _
             Privr.Length <> bDevNaimSt.Length Then
                ReDim bDevNaimSt(GorenB)
            End If
            Dim i As Integer
            For i = 0 To GorenB
                If Privr(i).Equals(bDevNaimSt(i)) = False Then
                    bDevNaimSt(i) = Privr(i)
                    ObrabCepnat(True)
                End If
            Next i
        End Set
    End Property
    Public Property DevNaim() As CarNaim()
        Get
            Return bDevNaim
        End Get
        Set(ByVal Value As CarNaim())
            If Value Is Nothing Then
                bDevNaim = Nothing
                Return
            End If
            Dim GorenB As Integer = UBound(Value)
            Dim Privr(GorenB) As CarNaim
            Array.Copy(Value, Privr, GorenB + 1)
            If bDevNaim Is Nothing = True OrElse _
             Privr.Length <> bDevNaim.Length Then
                ReDim bDevNaim(GorenB)
            End If
            Dim i As Integer
            For i = 0 To GorenB
                If Privr(i).Equals(bDevNaim(i)) = False Then
                    bDevNaim(i) = Privr(i)
                    ObrabCepnat(True)
                End If
            Next i
        End Set
    End Property
    Public Property SiteFinDok() As BazaFinDok()
        Get
            Return MoiFinDok
        End Get
        Set(ByVal Value As BazaFinDok())
            ' Follows the same pattern; whether an element counts as changed depends on
            ' BazaFinDok's Equals.
            If Value Is Nothing Then
                MoiFinDok = Nothing
                Return
            End If
            Dim GorenB As Integer = UBound(Value)
            Dim Privr(GorenB) As BazaFinDok
            Array.Copy(Value, Privr, GorenB + 1)
            If MoiFinDok Is Nothing = True OrElse _
                Privr.Length <> MoiFinDok.Length Then
                ReDim MoiFinDok(GorenB)
            End If
            Dim i As Integer
            For i = 0 To GorenB
                If Privr(i).Equals(MoiFinDok(i)) = False Then
                    MoiFinDok(i) = Privr(i)
                    ObrabCepnat(True)
                End If
            Next i
        End Set
    End Property
    ''' <summary>
    ''' Delegated to MojDokr without ObrabCepnat, so a change does not mark the calculation itself
    ''' changed.
    ''' </summary>
    Public Property Likvid() As String
        Get
            Return MojDokr.Likvid
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> MojDokr.Likvid Then
                MojDokr.Likvid = Value.Trim
            End If
        End Set
    End Property
    Public Property BazaDokrVrzana() As BazaDokr
        Get
            Return MojDokr
        End Get
        Set(ByVal Value As BazaDokr)

        End Set
    End Property
    ''' <summary>
    ''' The three Real properties are stored without change tracking, and NaknadniObr reads them
    ''' after a save.
    ''' </summary>
    Public Property RealOe() As String
        Get
            Return bRealOe
        End Get
        Set(ByVal Value As String)
            bRealOe = Value
        End Set
    End Property
    Public Property RealDok() As String
        Get
            Return bRealDok
        End Get
        Set(ByVal Value As String)
            bRealDok = Value
        End Set
    End Property
    Public Property RealBroj() As String
        Get
            Return bRealBroj
        End Get
        Set(ByVal Value As String)
            bRealBroj = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored without change tracking. D, the DrugoReset default, enables the price updates in
    ''' NaknadniObr, and the value is passed on to MojDokr in PopolniDokr.
    ''' </summary>
    Public Property DaliCenaSoa() As String
        Get
            Return bDaliCenaSoa
        End Get
        Set(ByVal Value As String)
            bDaliCenaSoa = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled by the Sifra_oe setter; it decides whether KontrSer is copied in KopirajStavkiOdKons
    ''' and KopirajStavkiOdDokr.
    ''' </summary>
    Public ReadOnly Property DaliRokKontr() As String
        Get
            Return bDaliRokKontr
        End Get
    End Property
    ''' <summary>
    ''' Filled from MojDokr at the end of PodigniDodatno.
    ''' </summary>
    Public ReadOnly Property Prenesen() As String
        Get
            Return bPrenesen
        End Get
    End Property
    Public ReadOnly Property SMST() As String
        Get
            Return bSMST
        End Get
    End Property
    ''' <summary>
    ''' Reads Norrelor_Tek_Ceni straight from the document type of Sifra_dok; if the type is not
    ''' found, the old value stays.
    ''' </summary>
    Public Sub Najdi_Sigurno_Norrelor_Tek_Ceni()
        Dim LoSo As Greski
        Dim wTipDok As New BazaTipDok
        If wTipDok.Podigni(Sifra_dok, PodigniOpcii.Postoecki, LoSo) Then
            bNorrelor_Tek_Ceni = wTipDok.Norrelor_Tek_Ceni
        End If
    End Sub
    Public ReadOnly Property Norrelor_Tek_Ceni() As String
        Get
            Return bNorrelor_Tek_Ceni
        End Get
    End Property


    ''' <summary>
    ''' Fixed values of 2, 0, 2 and 15 that do not depend on any data.
    ''' </summary>
    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            Return 2
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get
            Return 2
        End Get
    End Property
    Public ReadOnly Property GranDanok() As Integer
        Get
            Return 15
        End Get
    End Property
    Public ReadOnly Property Nabavni() As String
        Get
            Return bNabavni
        End Get
    End Property
    Public ReadOnly Property VoGLK() As String
        Get
            Return bVoGLK
        End Get
    End Property
    Public Property Sifra_Div() As String
        Get
            Return bSifra_Div
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifra_Div Then
                bSifra_Div = Value.Trim
                MojDokr.Sifra_Div = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Copies header fields from a BazaKonsDok straight into the fields, bypassing the property
    ''' setters, so neither ObrabCepnat nor a MojDokr update happens. Identif_Br becomes the
    ''' description, and DaliStavki also copies the items.
    ''' </summary>
    Public Sub KopirajOdKons(ByVal DrugObj As BazaKonsDok, ByVal DaliStavki As Boolean, ByVal DaliSoDan As Boolean)
        bECD = DrugObj.ECD
        bOpis = DrugObj.Identif_Br
        bDatum_Dok = DrugObj.Datum_dok
        bRok = DrugObj.Rok_Dosp
        bKurs = DrugObj.Kurs
        bKojaVal = DrugObj.KojaVal
        If DaliStavki Then
            KopirajStavkiOdKons(DrugObj, DaliSoDan)
        End If
    End Sub
    ''' <summary>
    ''' Builds one item per source line. Article, quantity and currency price come from the source,
    ''' and every cost field is zeroed. Selling price, tariff, tax rate, name and unit come from
    ''' UnvMater.NajdiCeniITar for this Sifra_oe. A source without lines clears the items to
    ''' Nothing.
    ''' </summary>
    Private Sub KopirajStavkiOdKons(ByVal DrugObj As BazaKonsDok, ByVal DaliSoDan As Boolean)
        If DrugObj.MatKonsDokStavki Is Nothing Then
            bMatDevStav = Nothing
            Return
        End If
        ReDim bMatDevStav(UBound(DrugObj.MatKonsDokStavki))
        With DrugObj
            Dim i As Integer
            Dim stav As DevKonsStavki
            For i = 0 To UBound(.MatKonsDokStavki)
                stav = .MatKonsDokStavki(i)
                With bMatDevStav(i)
                    .StSifra_Art = stav.StSifra_Art
                    .StKolic = stav.StKolic
                    .STAlt_Kolic = 0

                    .StDevCena = stav.StDevCena
                    .StUces = 0            'dali Cena Go Sodrzi So Rabat
                    .StCenaIznos = "N"     'Cenata Go Sodrzi So Rabat
                    .StTrPredCar = 0
                    .StTrPoCar = 0
                    .StNabCena = 0
                    .StEdPlatDan = 0
                    .StEdTrosok = 0

                    .StCarBroj = ""
                    .StCarProc = 0
                    .StCarina = 0
                    .StDrugiTros = 0
                    .StTrosPredCar = 0
                    .StPrelev = 0
                    .StKaloProc = 0
                    .StEdPrelevman = 0
                    .StEdSpedicija = 0
                    .StEdBankProviz = 0
                    .StEdKalo = 0

                    Dim wCena As Decimal
                    Dim wPDanok1 As Decimal
                    Dim wPTar As String
                    Dim wImeArt As String
                    Dim wEdMera As String
                    Dim wCenaIznos As String

                    UnvMater.NajdiCeniITar(Sifra_oe, .StSifra_Art, wCena, wPTar, wPDanok1, wImeArt, wEdMera, wCenaIznos)
                    ' The looked-up price is adjusted by the tax rate when DaliSoDan and
                    ' wCenaIznos disagree. A price of 118 at 18% with DaliSoDan True and
                    ' wCenaIznos N becomes 118 / 1.18 = 100.00. A price of 100 at 18% with
                    ' DaliSoDan False and wCenaIznos D becomes 118.00. The other two combinations
                    ' leave it as found, and the result is then rounded to 2 decimals.
                    If DaliSoDan AndAlso wCenaIznos = "N" Then
                        wCena = wCena / (1 + (wPDanok1 / 100))
                    ElseIf DaliSoDan = False AndAlso wCenaIznos = "D" Then
                        wCena = wCena * (1 + (wPDanok1 / 100))
                    End If

                    wCena = Math.Round(wCena, 2)

                    If DaliSoDan Then
                        .StDanProdCena = "D"
                    Else
                        .StDanProdCena = "N"
                    End If

                    .StProdCena = wCena

                    .StPTar = wPTar
                    .StPOsn = wPDanok1
                    .StPosnPren = wPDanok1
                    .StImeArt = wImeArt
                    .StEdMera = wEdMera
                    ' KontrSer is copied only when DaliRokKontr is D; otherwise it is blank.
                    If bDaliRokKontr = "D" Then
                        .StKontrSer = stav.StKontrSer
                    Else
                        .StKontrSer = ""
                    End If

                    .STSifBoja = ""
                    .STimeBoja = ""
                    .STSifVelic = ""
                    .StImeVelic = ""

                End With
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Copies the header and every cost amount from another calculation, bypassing this object's
    ''' setters. The key, number, order link and warehouse document are not copied. With DaliStavki
    ''' the items are taken over as they are.
    ''' </summary>
    Public Sub KopirajOdDrugaKalk(ByVal DrugObj As BazaDevKalk, ByVal DaliStavki As Boolean)
        'On Drug Komintenta

        With DrugObj
            bECD = .ECD
            bOpis = .Opis
            bDatum_Dok = .Datum_dok
            bKurs = .Kurs
            bKojaVal = .KojaVal
            bNeFaktDanok1 = .NeFaktDanok1
            bNeFaktDanok2 = .NeFaktDanok2
            bNeFaktTros = .NeFaktTros
            bDanok1Opc = .Danok1Opc
            bDanok2Opc = .Danok2Opc
            bPrelevman = .PrelevmanDod
            bPrevoz = .PrevozDod
            bOsiguruv = .OsiguruvDod
            bKalo = .Kalo
            bSpedicija = .SpedicijaDod
            bBProvizija = .BProvizijaDod
            bCarina = .CarinaDod
            bDrugo = .DrugoDod
            bPrevozPoTez = .PrevozPoTez
            bAkciza = .Akciza
        End With
        If DaliStavki Then
            KopirajStavkiOdKalk(DrugObj)
        End If
    End Sub
    ''' <summary>
    ''' Takes only the description and date from a warehouse document; the items are converted by
    ''' KopirajStavkiOdDokr.
    ''' </summary>
    Public Sub KopirajOdNekojDokr(ByVal DrugObj As BazaDokr, ByVal DaliStavki As Boolean, ByVal DaliSoDan As Boolean)
        'On Drug Komintenta
        With DrugObj
            bOpis = .Opis
            bDatum_Dok = .Datum_dok
        End With
        If DaliStavki Then
            KopirajStavkiOdDokr(DrugObj, DaliSoDan)
        End If
    End Sub

    ''' <summary>
    ''' Does the same conversion as KopirajStavkiOdKons, using the document price as currency price.
    ''' The name taken from the source is overwritten by NajdiCeniITar. With DaliPelveLin D the
    ''' colour and size codes are copied and their names left blank.
    ''' </summary>
    Private Sub KopirajStavkiOdDokr(ByVal DrugObj As BazaDokr, ByVal DaliSoDan As Boolean)
        If DrugObj.Stavki Is Nothing Then
            bMatDevStav = Nothing
            Return
        End If
        ReDim bMatDevStav(UBound(DrugObj.Stavki))
        With DrugObj
            Dim i As Integer
            For i = 0 To UBound(.Stavki)
                With bMatDevStav(i)
                    .StSifra_Art = DrugObj.Stavki(i).STSifra_Art
                    .StImeArt = DrugObj.Stavki(i).STImeArt
                    .StKolic = DrugObj.Stavki(i).STKolic
                    .STAlt_Kolic = DrugObj.Stavki(i).STAlt_Kolic
                    .StDevCena = DrugObj.Stavki(i).STDokCena

                    .StUces = 0            'dali Cena Go Sodrzi So Rabat
                    .StCenaIznos = "N"     'Cenata Go Sodrzi So Rabat
                    .StTrPredCar = 0
                    .StTrPoCar = 0
                    .StNabCena = 0
                    .StEdPlatDan = 0
                    .StEdTrosok = 0

                    .StCarBroj = ""
                    .StCarProc = 0
                    .StCarina = 0
                    .StDrugiTros = 0
                    .StTrosPredCar = 0
                    .StPrelev = 0
                    .StKaloProc = 0
                    .StEdPrelevman = 0
                    .StEdSpedicija = 0
                    .StEdBankProviz = 0
                    .StEdKalo = 0


                    Dim wCena As Decimal
                    Dim wPDanok1 As Decimal
                    Dim wPTar As String
                    Dim wImeArt As String
                    Dim wEdMera As String
                    Dim wCenaIznos As String

                    UnvMater.NajdiCeniITar(Sifra_oe, .StSifra_Art, wCena, wPTar, wPDanok1, wImeArt, wEdMera, wCenaIznos)

                    If DaliSoDan AndAlso wCenaIznos = "N" Then
                        wCena = wCena / (1 + (wPDanok1 / 100))
                    ElseIf DaliSoDan = False AndAlso wCenaIznos = "D" Then
                        wCena = wCena * (1 + (wPDanok1 / 100))
                    End If

                    wCena = Math.Round(wCena, 2)

                    If DaliSoDan Then
                        .StDanProdCena = "D"
                    Else
                        .StDanProdCena = "N"
                    End If

                    .StProdCena = wCena
                    .StPTar = wPTar
                    .StPOsn = wPDanok1
                    .StPosnPren = wPDanok1
                    .StImeArt = wImeArt
                    .StEdMera = wEdMera
                    If bDaliRokKontr = "D" Then
                        .StKontrSer = DrugObj.Stavki(i).STKontrSer
                    Else
                        .StKontrSer = ""
                    End If
                    If TekParam.DaliPelveLin = "D" Then
                        .STSifBoja = DrugObj.Stavki(i).STSifBoja
                        .STimeBoja = ""
                        .STSifVelic = DrugObj.Stavki(i).STSifVelic
                        .StImeVelic = ""
                    Else
                        .STSifBoja = ""
                        .STimeBoja = ""
                        .STSifVelic = ""
                        .StImeVelic = ""
                    End If
                End With
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Copies the other calculation's items element by element, so prices, costs and quantities are
    ''' taken over without any lookup.
    ''' </summary>
    Private Sub KopirajStavkiOdKalk(ByVal DrugObj As BazaDevKalk)
        If DrugObj.MatDevStavki Is Nothing Then
            bMatDevStav = Nothing
            Return
        End If
        ReDim bMatDevStav(UBound(DrugObj.MatDevStavki))
        With DrugObj
            Dim i As Integer
            For i = 0 To UBound(.MatDevStavki)
                bMatDevStav(i) = DrugObj.MatDevStavki(i)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Always takes the order's description, and takes its rate, currency and costs only when
    ''' TekParam.DM5 is not D. In that case Kalo, Prelevman and BProvizija are reset to 0 and Drugo
    ''' receives SiteTros. PrevozPoTez is cleared through its property, which marks the object
    ''' changed if it held a value.
    ''' </summary>
    Public Sub KopirajOdDrugaNar(ByVal DrugObj As BazaNaracki, ByVal DaliStavki As Boolean, ByVal DaliSoDan As Boolean, ByVal DevKalkPoslNab As String)


        bOpis = DrugObj.Identif_Br

        'Treba se proveri posle so konkretni podatoci 20.09.2008
        If TekParam.DM5 <> "D" Then
            bKurs = DrugObj.Kurs
            bKojaVal = DrugObj.KojaVal
            bPrevoz = DrugObj.Prevoz
            bOsiguruv = DrugObj.Osiguruv
            bKalo = 0
            bCarina = DrugObj.Carina
            bSpedicija = DrugObj.Spedicija
            bPrelevman = 0
            bDrugo = DrugObj.SiteTros
            bBProvizija = 0
        End If
        PrevozPoTez = ""
        If DaliStavki Then
            KopirajStavkiOdNar(DrugObj, DaliSoDan, True, DevKalkPoslNab) 'wOdnovo=True
        End If
    End Sub

    ''' <summary>
    ''' Appends the order's items to the current ones without touching the header.
    ''' </summary>
    Public Sub DodajOdDrugaNar(ByVal DrugObj As BazaNaracki, ByVal DaliStavki As Boolean, ByVal DaliSoDan As Boolean, ByVal DevKalkPoslNab As String)
        If DaliStavki Then
            KopirajStavkiOdNar(DrugObj, DaliSoDan, False, DevKalkPoslNab)         'wOdnovo=False
        End If
    End Sub

    '<<wOdnovo=True  - kopiraj na Novo, False za prodolzi na stari
    Private Sub KopirajStavkiOdNar(ByVal DrugObj As BazaNaracki, ByVal DaliSoDan As Boolean, ByVal wOdnovo As Boolean, ByVal DevKalkPoslNab As String)
        ' Converts order lines into items. With wOdnovo True the list is replaced, and with False
        ' the new items go after the existing ones. An order without lines clears the list only in
        ' replace mode.
        If DrugObj.Stavki Is Nothing Then
            If wOdnovo Then bMatDevStav = Nothing
            Return
        End If
        Dim i, org As Integer
        org = 0

        ' org is the index of the first new item. Appending 2 order lines (upper bound 1) to 3
        ' existing items resizes the array to upper bound 3 + 1 = 4 and fills indexes 3 and 4.
        ' When nothing needs keeping, a plain ReDim is enough.
        If wOdnovo = False AndAlso bMatDevStav Is Nothing = False Then org = bMatDevStav.Length

        If wOdnovo OrElse org = 0 Then
            ReDim bMatDevStav(org + UBound(DrugObj.Stavki))
        Else
            ReDim Preserve bMatDevStav(org + UBound(DrugObj.Stavki))
        End If

        With DrugObj
            Dim i2 As Integer
            Dim stav As StaNaracki
            For i = 0 To UBound(.Stavki)
                stav = DrugObj.Stavki(i)
                i2 = org + i

                With bMatDevStav(i2)

                    .StSifra_Art = stav.STSifra_Art
                    .StKolic = stav.STKolic

                    'Proverka 26.12.2005
                    'odluceno na 14.02.2008 da kopira Alt Kolic

                    .STAlt_Kolic = stav.STAlt_Kolic
                    .StDevCena = stav.STDokCena

                    'Najdi Poslednja Uvozna Cena ako vo drug al.objekt 16.01.2009
                    If DevKalkPoslNab = "2" Then
                        ' DevKalkPoslNab 2 replaces the order price with
                        ' UnvMater.NajdiPoslUvozCena for the article.
                        .StDevCena = UnvMater.NajdiPoslUvozCena(stav.STSifra_Art)
                    End If
                    '---------------------------------------------------------------


                    .StUces = stav.STUces            'dali Cena Go Sodrzi So Rabat
                    .StCenaIznos = "N"     'Cenata Go Sodrzi So Rabat
                    .StTrPredCar = 0
                    .StTrPoCar = 0
                    .StNabCena = 0
                    .StEdPlatDan = 0
                    .StEdTrosok = 0

                    .StCarBroj = ""
                    ' StCarProc, like StUces above, is taken from the order line, whereas
                    ' KopirajStavkiOdKons and KopirajStavkiOdDokr set both to 0.
                    .StCarProc = stav.STCarProc
                    .StCarina = 0
                    .StDrugiTros = 0
                    .StTrosPredCar = 0
                    .StPrelev = 0
                    .StKaloProc = 0
                    .StEdPrelevman = 0
                    .StEdSpedicija = 0
                    .StEdBankProviz = 0
                    .StEdKalo = 0

                    Dim wCena As Decimal
                    Dim wPDanok1 As Decimal
                    Dim wPTar As String
                    Dim wImeArt As String
                    Dim wEdMera As String
                    Dim wCenaIznos As String

                    UnvMater.NajdiCeniITar(Sifra_oe, .StSifra_Art, wCena, wPTar, wPDanok1, wImeArt, wEdMera, wCenaIznos)

                    If DaliSoDan AndAlso wCenaIznos = "N" Then
                        wCena = wCena / (1 + (wPDanok1 / 100))
                    ElseIf DaliSoDan = False AndAlso wCenaIznos = "D" Then
                        wCena = wCena * (1 + (wPDanok1 / 100))
                    End If

                    wCena = Math.Round(wCena, 2)

                    If DaliSoDan Then
                        .StDanProdCena = "D"
                    Else
                        .StDanProdCena = "N"
                    End If

                    .StProdCena = wCena
                    .StPTar = wPTar
                    .StPOsn = wPDanok1
                    .StPosnPren = wPDanok1
                    .StImeArt = wImeArt
                    .StEdMera = wEdMera

                    ' Colour and size codes and names come from the order line only when
                    ' DaliPelveLin is D.
                    If TekParam.DaliPelveLin = "D" Then
                        .STSifBoja = stav.STSifBoja
                        .STimeBoja = stav.STImeBoja
                        .STSifVelic = stav.STSifVelic
                        .StImeVelic = stav.StImeVelic
                    Else
                        .STSifBoja = ""
                        .STimeBoja = ""
                        .STSifVelic = ""
                        .StImeVelic = ""
                    End If

                End With
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Runs follow-up work in three independent blocks: processing the linked order, copying shop
    ''' prices to the OrgEdinici of a group, and updating catalogue and group prices and the article
    ''' NPS value from the items.
    ''' </summary>
    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
        ' With SifAvtoDel D and a linked order, NaracKontraStav runs only if StaviNaracReal
        ' succeeds. Otherwise, with ParcZatvNar D, NaracKontraStavPoDokr works from the warehouse
        ' document.
        If TekParam.SifAvtoDel = "D" Then
            If bRealOe <> "" Then
                If UnvMater.StaviNaracReal(bRealOe, bRealDok, bRealBroj, Nothing) Then
                    UnvMater.NaracKontraStav(bRealOe, bRealDok, bRealBroj, Nothing, 20)
                End If
            End If
        ElseIf bParcZatvNar = "D" Then
            If bRealOe <> "" Then
                UnvMater.NaracKontraStavPoDokr(MojDokr, bRealOe, bRealDok, bRealBroj, Nothing, "E")
            End If
        End If

        'Promeni Mal. Cen. Org. Ist. Ceni. na arte-override
        If TekParam.MaloprOrgIstiCeni <> "" AndAlso _
                TekParam.MaloprGrpIstiCeni <> "" AndAlso _
                bDaliCenaSoa = "D" Then
            ' Runs only when Sifra_oe equals MaloprOrgIstiCeni or MaloprOrg2IstiCeni, and only
            ' when the group MaloprGrpIstiCeni loads with units. Each warehouse line's STMagCena
            ' and STDanMagCena are then applied to the group's OrgEdinici.
            If bSifra_oe = TekParam.MaloprOrgIstiCeni OrElse _
                bSifra_oe = TekParam.MaloprOrg2IstiCeni Then
                'Treba se smeni vo Pdb zatoa sto kalkulacijata ne po default ja sodrzi rabotnia MF-skladot i ne moze da se povtori za dva objekti zatoa sto ne ja naoga Kalk. pri vlez
                If bStavr Is Nothing = False Then
                    Dim wb As New BazaGrOrg
                    Dim LoSo As Greski
                    Dim OrgEd() As String
                    If wb.Podigni(TekParam.MaloprGrpIstiCeni, PodigniOpcii.Postoecki, LoSo) Then
                        OrgEd = wb.OrgEdinici
                    Else
                        OrgEd = Nothing
                    End If

                    If OrgEd Is Nothing = False Then
                        Dim i, k As Integer
                        For i = 0 To UBound(bStavr)
                            k = i
                            UnvMater.MaloprCeniStaviIsti(OrgEd, bStavr(k).STSifra_Art, bStavr(k).STMagCena, bStavr(k).STDanMagCena)
                        Next i
                    End If
                End If
            End If
        End If

        'Smeni Cenovnik, Soin. Ceni GrOrgEd, Ceni vo Arti
        '----------------------------------------------------------------------------------------------
        If TekParam.VrziMagcPriem = "D" AndAlso bDaliCenaSoa = "D" Then
            Dim Bgo As New BazaGrOrg
            Dim LoSo As Greski
            Dim wNekojaMaloprOrg As Boolean
            ' wNekojaMaloprOrg becomes True only when the group loads and this Sifra_oe is among
            ' its OrgEdinici; a failed load leaves it False.
            If Bgo.Podigni(TekParam.VrziNekojaCGrupa, PodigniOpcii.Postoecki, LoSo) Then
                wNekojaMaloprOrg = (System.Array.IndexOf(Bgo.OrgEdinici, Me.bSifra_oe) >= 0)
            End If

            ' VrziNekojaCGrupaKojaCena picks price 1, 2 or 3, and that price's tax flag and
            ' rounding are used for every item. Values outside 1 to 3 skip the block, so the
            ' Select always finds a case.
            If wNekojaMaloprOrg AndAlso _
                    TekParam.VrziNekojaCGrupaKojaCena >= 1 AndAlso TekParam.VrziNekojaCGrupaKojaCena <= 3 Then

                Dim wDanProd As String = "D"
                Dim i As Integer
                Dim KojCena_Str As String
                Dim zaokr As Integer
                KojCena_Str = TekParam.VrziNekojaCGrupaKojaCena.ToString
                Select Case KojCena_Str
                    Case "1"
                        wDanProd = TekParam.Cena1SoDanok
                        zaokr = TekParam.Cena1Zaokr
                    Case "2"
                        wDanProd = TekParam.Cena2SoDanok
                        zaokr = TekParam.Cena2Zaokr
                    Case "3"
                        wDanProd = TekParam.Cena3SoDanok
                        zaokr = TekParam.Cena3Zaokr
                End Select
                ' For each item, the catalogue price and the group price dated today are updated,
                ' then BazaArtikl.ZapisiRazlFix is called with 0 and the new selling price.
                For i = 0 To UBound(bMatDevStav)
                    UnvMater.SmeniCenaVoKatArt(bMatDevStav(i).StSifra_Art, bMatDevStav(i).StProdCena, KojCena_Str, bMatDevStav(i).StDanProdCena, wDanProd, zaokr, bMatDevStav(i).StPOsn)
                    UnvMater.SmeniCenaVoSoaGrOrg(TekParam.VrziNekojaCGrupa, bMatDevStav(i).StSifra_Art, bMatDevStav(i).StProdCena, bMatDevStav(i).StDanProdCena, Today)
                    'Ne treba da se povekje zatoa sto DevKalk ja povlekuva nabcen od GrupaOrganizEd na objekti 26.07.2008
                    BazaArtikl.ZapisiRazlFix(KojCena_Str, bMatDevStav(i).StSifra_Art, 0, bMatDevStav(i).StProdCena)
                Next
            End If
        End If

        'Smeni Nabv Cena od Artikal** GRESEN NACIN ZOSTO GO OPFATA I LOKALNIOT MAGACIN - treba da se obidi na uvozniot sklad
        If bAzNPSSoKalk = "D" AndAlso bDaliCenaSoa = "D" Then
            Dim i As Integer
            For i = 0 To UBound(bMatDevStav)
                UnvMater.SmeniNPSVoKatArt(bMatDevStav(i).StSifra_Art, bMatDevStav(i).StDevCena)
            Next
        End If
    End Sub
    Public Property AzNPSSoKalk() As String
        Get
            Return bAzNPSSoKalk
        End Get
        Set(ByVal Value As String)
            bAzNPSSoKalk = Value
        End Set
    End Property
    ''' <summary>
    ''' Sign used for stored quantities and for the PopolniDokr total. Set it before saving and
    ''' before assigning MatDevStavki, because that setter calls PopolniDokr.
    ''' </summary>
    Public Property Znak() As Integer
        Get
            Return bZnak
        End Get
        Set(ByVal Value As Integer)
            bZnak = Value
        End Set
    End Property
    Public Property AzMagStavr() As String
        Get
            Return bAzMagStavr
        End Get
        Set(ByVal Value As String)
            ' Stored here and forwarded at once to MojDokr as DokrAzMagStavr.
            bAzMagStavr = Value
            MojDokr.DokrAzMagStavr = Value
        End Set
    End Property
    Public Property MagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return bMagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())
            ' Copies the lines element by element into the stored array, reallocating only when
            ' the length changes, then hands the stored array to MojDokr. Nothing clears the local
            ' copy but leaves MojDokr's lines as they were.
            If Value Is Nothing Then
                bMagStavr = Nothing
                Return
            End If
            Dim goren As Integer = UBound(Value)
            If bMagStavr Is Nothing = True OrElse _
                Value.Length <> bMagStavr.Length Then
                ReDim bMagStavr(goren)
            End If
            Dim i As Integer
            For i = 0 To goren
                bMagStavr(i) = Value(i)
            Next
            MojDokr.DokrMagStavr = bMagStavr
        End Set
    End Property
    Public ReadOnly Property Datum_Vnes() As Date
        Get
            Return MojDokr.Datum_Vnes
        End Get
    End Property
    ''' <summary>
    ''' Tells whether a document type suits this calculation: it must load and have Vl_Izl V, Dev D,
    ''' Sifra_Za 2 and TipDok 1. ZnakDok is set to 1 first and becomes -1 only for an accepted type
    ''' whose Plus_Minus is a minus sign, so a rejected type always reports 1.
    ''' </summary>
    Public Shared Function ProvTipDokDevKalk(ByVal wSifra_Dok As String, ByRef ZnakDok As Integer) As Boolean
        Dim LoSo As Greski
        Dim wTipDok As New BazaTipDok
        ZnakDok = 1
        If wTipDok.Podigni(wSifra_Dok, PodigniOpcii.Postoecki, LoSo) Then
            If wTipDok.Vl_Izl = "V" _
                    AndAlso wTipDok.Dev = "D" _
                    AndAlso wTipDok.Sifra_Za = "2" AndAlso wTipDok.TipDok = "1" Then
                If wTipDok.Plus_Minus = "-" Then ZnakDok = -1
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Public WriteOnly Property NabCKatArtBezDDV() As String
        Set(ByVal Value As String)
            bNabCKatArtBezDDV = Value
        End Set
    End Property
    ''' <summary>
    ''' D makes NaknadniObr use NaracKontraStavPoDokr when SifAvtoDel is not D.
    ''' </summary>
    Public Property ParcZatvNar() As String
        Get
            Return bParcZatvNar
        End Get
        Set(ByVal Value As String)
            bParcZatvNar = Value
        End Set
    End Property
End Class
