''' <summary>
''' Holds one cash-book entry row and keeps a linked financial document (MojFinDok) and a list of
''' StKSDetal detail lines in step with it, all through stored procedures. The key is Sifra_Nal, P_I
''' and Broj_Dok, plus TipBlag when bKasStavSo4Kluca is "D". The key setters reload the row through
''' SebePodigni once KompletenKluc passes. ParamPodigni and Smesti read the row, and PodigniDodatno
''' then loads or builds MojFinDok, fills its open items through SmestiStavki and reads the detail
''' lines. On save, ParamNov and ParamIzm share ParamOpst. DodatnoNov or DodatnoIzm then save or
''' delete MojFinDok on the same transaction, store its AnID link and rewrite all detail rows. Most
''' data setters forward their value to MojFinDok only when its SostObj is not Nedefiniran.
''' </summary>
Public Class BazaKasStav
	Inherits BazaOpstObj

    ''' <summary>
    ''' Raised by SrediBroj, and only when a non-empty document number is being cleared.
    ''' </summary>
    Public Event SmenetBroj()
	Private bKStaID As Integer
    Private bBrDok As String
    Private bSifNal As String
    ''' <summary>
    ''' Order number. 0 means none, and VoRed rejects 0. The Broj_Nal setter checks positive values
    ''' through VidiNalog before storing them.
    ''' </summary>
    Private bBrNal As Integer = 0
	''' <summary>
	''' Compared with "P" throughout. "P" puts amounts on the Dolzi side and picks the payment or
	''' supplier-invoice document types; any other value uses Pobaruva and the other types.
	''' </summary>
	Private bPI As String 'pocetno inicijalen extra podatok
	''' <summary>
	''' Set only by VidiNalog, from the Datum_Nal of the order it loads successfully.
	''' </summary>
	Private bDatNal As DateTime = System.DateTime.Today
	Private bKto As String = ""
	Private bLice As String = ""
	Private bSMesto As String = ""
	Private bSifKom As String = ""
	Private bDolzi As Decimal = 0
    Private bPobar As Decimal = 0
	Private bDevDolzi As Decimal = 0
    Private bDevPobar As Decimal = 0
	Private bKurs As Decimal = 0
	Private bKojaVal As String = ""
    Private bDatDok As DateTime = System.DateTime.Today()
    Private bDatVnes As DateTime = System.DateTime.Today()
    Private bDatIzm As DateTime = System.DateTime.Today()
	Private bSifOper As String = ""
	Private bSifOpiz As String = ""
    Private bOpis As String = ""
    Private bOpis2 As String = ""
    Private bUSG As String
    Private bKasaGrupa As String
    Private bAnID As Integer
	Private bMaxObidi As Integer
    ''' <summary>
    ''' Defaults to 18. DrugoReset sets it to 0 instead when bIma0DDV is "D". PosnVoTar and
    ''' TarVoPosn map it to and from the codes "1", "2" and "0".
    ''' </summary>
    Private bPosn As Decimal = 18
    Private bOpcOe As String
    Private bProveriFinDok As Boolean
    Private bSifra_Div As String
    Private bDokrId As Integer
    Private bProvFin As Boolean

    Private bProknizen As String
    Private bIma0DDV As String
    Private bSifra_Nac As String
    Private bKasStavSo4Kluca As String
    Private bTipBlag As String
    Private bSifPat As String
    Private bDoBrojSleden As Integer = 0

    'Za parametri za podigni
    Private pSifNal As String
    ''' <summary>
    ''' Together with pSifNal, pBrDok and pTipBlag, this holds the key given to the public Podigni
    ''' overload. ParamKluc_OdParam reads these when the load is not a self-load, so the b-key
    ''' fields are not overwritten before the row is read.
    ''' </summary>
    Private pPI As String
    Private pBrDok As String
    Private pTipBlag As String

    ''' <summary>
    ''' The bStar fields capture values as loaded in Smesti (komintent, currency, amount, rate,
    ''' customer flag). PopolniMojFinDok also refreshes bStarDaliKup.
    ''' </summary>
    Private bStarKomint As String
    Private bStaraVal As String
    Private bStarIznos As Decimal
    Private bStarKurs As Decimal
    Private bStarDaliKup As String

    ''' <summary>
    ''' "D" or "K" marks an account used with a komintent. The Kto setter fills it from
    ''' BazaAnal.DaliKupuv, and PodigniDodatno fills it from the loaded document's SifraZa. Any
    ''' other value makes VoRed reject a set komintent.
    ''' </summary>
    Private bDaliKup As String
    ''' <summary>
    ''' "D" switches amounts, document types and open-item columns to their foreign-currency forms.
    ''' </summary>
    Private bDaliDev As String
    ''' <summary>
    ''' When "D", foreign-currency entries still use domestic columns for open items, and
    ''' SmestiStavki also derives a rate per item. The Kto setter and Smesti only fill it when
    ''' TekParam.ImaDenZatvNaDevKonta is "D".
    ''' </summary>
    Private bDevZatvDen As String
    ''' <summary>
    ''' The eight TD fields are document-type codes copied from TekParam when the object is created.
    ''' PopolniMojFinDok picks exactly one of them from bPI, bDaliKup and bDaliDev.
    ''' </summary>
    Private TDGotUplKup As String = TekParam.TipGotUkup
    Private TDGotUplDob As String = TekParam.TipGotUdob
    Private TDGotFakKup As String = TekParam.TipGotFkup
    Private TDGotFakDob As String = TekParam.TipGotFdob
    Private TDGotUplKupDev As String = TekParam.TipGotUkupDev
    Private TDGotUplDobDev As String = TekParam.TipGotUdobDev
    Private TDGotFakKupDev As String = TekParam.TipGotFkupDev
    Private TDGotFakDobDev As String = TekParam.TipGotFdobDev
    Private bStaviPatVoDokKup As String = ""
	''' <summary>
	''' The three name fields are the payload of DodeliOdObj, which is raised after every load
	''' through SebePodigni or the public Podigni overload.
	''' </summary>
	Private sImeKom As String 'extranon
	Private sImeVal As String 'extranon
	Private sImeKto As String 'extranon
    ''' <summary>
    ''' These four are filled by OdrediParamSporedTipNal from the order type and are cleared by
    ''' KlucReset, because they depend on Sifra_Nal.
    ''' </summary>
    Private bSimeValBlag As String 'extranon
    Private bKtoAnalDefBlag As String  'extranon
    Private bDozvKursBlag As String  'extranon
    Private bForsKurs As Decimal 'extranon
    Private bDDV1 As Decimal
    Private bDDV2 As Decimal
    Private bKtoOsnov As String 'extranon

    ''' <summary>
    ''' One detail line of the entry. DodZac sends Rbr, Kto_Anal, Iznos and Opis. ImeAnal is only
    ''' filled when loading.
    ''' </summary>
    Public Structure StKSDetal
        Public KSta_ID As Integer
        Public Kto_Anal As String
        Public ImeAnal As String
        Public Rbr As Integer
        Public Iznos As Decimal
        Public Opis As String
    End Structure

    ''' <summary>
    ''' Detail lines. DrugoReset makes it empty, and PodigniDodatno refills it from
    ''' sp_PodigniKasStavDetal, trimmed to the exact row count. DodZac walks it up to UBound.
    ''' </summary>
    Private bStKSDetal() As StKSDetal


    ''' <summary>
    ''' MojFinDok is created here and again in DrugoReset, so the SostObj checks in the setters
    ''' always have an instance to read.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MojFinDok = New BazaFinDok
    End Sub

    ''' <summary>
    ''' Passes the komintent, account and currency names to listeners after a load, whether or not
    ''' the load succeeded.
    ''' </summary>
    Public Event DodeliOdObj(ByVal ImeKomintent As String, ByVal ImeKto As String, ByVal ImeValuta As String)
    ''' <summary>
    ''' Linked financial document. While its SostObj is Nedefiniran it has been neither loaded nor
    ''' built, so setters skip forwarding and DodatnoNov leaves it untouched.
    ''' </summary>
    Private WithEvents MojFinDok As BazaFinDok

    Public Overrides Function InternoIme() As String
        Return "KStaID"
    End Function

    ''' <summary>
    ''' Clears only the key parts and the order-type values. Data fields are left to DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifNal = ""
        bPI = ""
        bBrDok = ""
        bKStaID = 0
        bTipBlag = ""
        bSimeValBlag = ""
        bKtoAnalDefBlag = ""
        bDozvKursBlag = ""
        bForsKurs = 0
    End Sub

    ''' <summary>
    ''' Only Sifra_Nal is stored from a single key string. P_I, Broj_Dok and TipBlag keep their
    ''' values.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifNal = Sifra
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        bKStaID = Convert.ToInt32(NovCmd.Parameters.Item("@KStaID").Value)
        bBrDok = Convert.ToString(NovCmd.Parameters.Item("@Broj_Dok").Value)
    End Sub

    ''' <summary>
    ''' Resets every non-key field to its blank state before a new entry or a load.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bBrNal = 0
        bKto = ""
        bSifKom = ""
        bDolzi = 0
        bPobar = 0
        bDevDolzi = 0
        bDevPobar = 0
        bKurs = 0
        bKojaVal = ""
        bDatDok = System.DateTime.Today()
        bLice = ""
        bSMesto = ""
        bOpis = ""
        bOpis2 = ""
        bKasaGrupa = ""
        bUSG = ""
        bAnID = 0
        bMaxObidi = 20
        bPosn = 18
        ' Set Ima0DDV before this reset runs if the 0 default rate is wanted.
        If bIma0DDV = "D" Then bPosn = 0
        bOpcOe = ""
        bProveriFinDok = True
        bSifra_Div = ""
        bDokrId = 0
        bProvFin = True
        bProknizen = ""
        bSifra_Nac = ""
        bSifPat = ""
        bDaliKup = ""
        bDaliDev = ""
        bDevZatvDen = ""
        ' A fresh document replaces the old one, so any document linked to the previous entry is
        ' dropped from this object, not deleted.
        MojFinDok = New BazaFinDok

        sImeKom = ""
        sImeKto = ""
        sImeVal = ""
        bStarKomint = ""
        bStaraVal = ""
        bStarIznos = 0
        bStarKurs = 0
        bStarDaliKup = ""

        bDDV1 = 0
        bDDV2 = 0
        bKtoOsnov = ""
        ' Gives a zero-length array, so UBound is -1 and the DodZac loop writes nothing.
        ReDim bStKSDetal(-1)

    End Sub

    Protected Overrides Sub DodatnoRaise()
    End Sub

    ''' <summary>
    ''' Runs after the main row is written, on the same command and transaction. If MojFinDok is
    ''' defined, it is deleted when there is no komintent or Dolzi + Pobaruva is 0, otherwise saved.
    ''' For example, Sifra_Kup "" triggers Brisi and a link of 0, and a saved document supplies its
    ''' AnID. The link is then written, and the detail rows follow through DodZac. Returning False
    ''' reports failure to the caller.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim RezFinDok As Boolean

        Dim NasaGreska As Greski
        If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then

            If MojFinDok.Sifra_Kup = "" Or MojFinDok.Dolzi + MojFinDok.Pobaruva = 0 Then
                ' MojCmd.Transaction is passed so the document change commits or rolls back
                ' together with the cash row.
                RezFinDok = MojFinDok.Brisi(NasaGreska, MojCmd.Transaction)
                If Not RezFinDok Then
                    Return False
                End If
                ' An AnID of 0 is later written as DBNull, which unlinks the deleted document.
                bAnID = 0
            Else
                RezFinDok = MojFinDok.Zacuvaj(NasaGreska, MojCmd.Transaction)
                If Not RezFinDok Then
                    ' The BazaFinDok error text is shown before failing, unlike the delete branch,
                    ' which fails silently.
                    MsgBox("Ahaaaa " & NasaGreska.Poraka)
                    Return False
                End If
                bAnID = MojFinDok.AnID
            End If
        End If

        ' Command type and parameters are reset because MojCmd arrives configured for the main-row
        ' procedure.
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKasStavAnID"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KStaID", bKStaID))
            .Parameters.Add(New SqlClient.SqlParameter("@AnID", IIf(bAnID = 0, System.DBNull.Value, bAnID)))
            .ExecuteNonQuery()
        End With

        Dim DodVal As Boolean = True
        DodVal = DodZac(MojCmd)

        Return DodVal
    End Function

    ''' <summary>
    ''' Updates delete every detail row first and then reuse the insert path. The document save or
    ''' delete, the link and the detail reinsert are identical for new and changed entries.
    ''' BrisiDetal's result is not checked; its errors surface as exceptions.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        BrisiDetal(MojCmd)
        Return DodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Deletes all detail rows of bKStaID with the command's current CommandType and transaction.
    ''' It returns True whenever ExecuteNonQuery does not throw.
    ''' </summary>
    Private Function BrisiDetal(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiKasStavDetal"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KStaID", bKStaID))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'treba da se izbrise detalot i ntoa zatvoreni dokumenti

        BrisiDetal(MojCmd)

        ' Order here: details go first, then the AnID link is nulled, and only then is MojFinDok
        ' deleted. The cash row therefore no longer points at the document when it is removed.
        Dim RezFinDok As Boolean
        Dim NasaGreska As Greski

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKasStavAnID"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KStaID", bKStaID))
            .Parameters.Add(New SqlClient.SqlParameter("@AnID", System.DBNull.Value))
            .ExecuteNonQuery()
        End With

        ' A document that was never loaded or built is skipped, so deleting an entry without a
        ' link only clears details and the link.
        If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
            RezFinDok = MojFinDok.Brisi(NasaGreska, MojCmd.Transaction)

            If Not RezFinDok Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same detail delete as BrisiDetal, but exceptions are caught: the message is shown and False
    ''' is returned instead of propagating.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim DodVal As Boolean = True

        Try

            With MojCmd
                .CommandText = "sp_BrisiKasStavDetal"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@KStaID", bKStaID))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            DodVal = False
            MsgBox("DodBrs: " & ex.Message)
        End Try

        Return DodVal
    End Function


    'ja povikuvam samo dodzac zatoa sto vo moj slucaj i dodbrs i dodzac
    'vo osnova imaat ist kod - trkaat ista sp. samo prvo vo principot
    'brisam postoecki svi zapisi (da ne razmisluvam tocno koji sum smenel
    'dali ke sum go stavil vo pomal set i sl.)
    'i povtorno gi vnesuvam zoisto potoa ista operacija.
    Protected Function DodZac(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Each detail line is inserted with its own Rbr. Lines with empty Kto_Anal are skipped,
        ' and nothing is written while bKStaID is 0. The first exception stops the loop, shows the
        ' message and returns False; rows already inserted are not removed here.
        Dim i As Integer
        Dim DodVal As Boolean = True

        Try
            With MojCmd
                For i = 0 To UBound(bStKSDetal)
                    ' Both tests use And, so both are evaluated, which is harmless because neither
                    ' can throw for an existing array element.
                    If bStKSDetal(i).Kto_Anal <> "" And bKStaID > 0 Then
                        .CommandText = "sp_ZacuvajKasStavDetal"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@KStaID", bKStaID))
                        .Parameters.Add(New SqlClient.SqlParameter("@Rbr", bStKSDetal(i).Rbr))
                        .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", bStKSDetal(i).Kto_Anal))
                        .Parameters.Add(New SqlClient.SqlParameter("@Iznos", bStKSDetal(i).Iznos))
                        .Parameters.Add(New SqlClient.SqlParameter("@Opis", bStKSDetal(i).Opis))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        Catch ex As Exception
            DodVal = False
            MsgBox("DodZac: " & ex.Message)
        End Try

        Return DodVal
    End Function

    ''' <summary>
    ''' Adds the key from the current fields. bSifNal and bBrDok must be numeric text:
    ''' Convert.ToInt16 and Convert.ToInt32 throw on "" or letters, so an incomplete key fails here,
    ''' not in the procedure.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt16(bSifNal)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@P_I", bPI))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(bBrDok)))
            If bKasStavSo4Kluca = "D" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipBlag", bTipBlag))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same parameter set as ParamKluc, but read from the p-fields stored by the public Podigni
    ''' overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt16(pSifNal)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@P_I", Convert.ToString(pPI)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(pBrDok)))
            If bKasStavSo4Kluca = "D" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipBlag", pTipBlag))
            End If
        End With
    End Sub

    'Vo osnova stavena kako zadaden finansiski dokument
    Private Sub PopolniMojFinDok()
        Dim MojaOE As String = "1"

        If bOpcOe <> "" Then MojaOE = bOpcOe

        With MojFinDok
            .ForsNov = True
            .Sifra_OE = MojaOE
            .ProveriGLK = False
            .Sifra_Nal = bSifNal
            .Broj_Nal = bBrNal
            If bPI = "P" Then
                If bDaliKup = "K" Then
                    If bDaliDev = "D" Then
                        .Sifra_Dok = TDGotUplKupDev
                    Else
                        .Sifra_Dok = TDGotUplKup
                    End If
                Else
                    If bDaliDev = "D" Then
                        .Sifra_Dok = TDGotFakDobDev
                    Else
                        .Sifra_Dok = TDGotFakDob
                    End If
                End If
            Else
                If bDaliKup = "D" Then
                    If bDaliDev = "D" Then
                        .Sifra_Dok = TDGotUplDobDev
                    Else
                        .Sifra_Dok = TDGotUplDob
                    End If
                Else
                    If bDaliDev = "D" Then
                        .Sifra_Dok = TDGotFakKupDev
                    Else
                        .Sifra_Dok = TDGotFakKup
                    End If
                End If
            End If
            bStarDaliKup = bDaliKup
            ' Asked only after Sifra_Nal and Sifra_Dok are assigned, so SledenBroj sees the chosen
            ' document type and order code.
            .Broj_dok = .SledenBroj()
            .Sifra_Kup = bSifKom
            .Datum_Dok = bDatDok
            .Sifra_Nal = bSifNal
            .Broj_Nal = bBrNal
            .Kto = bKto
            .Kurs = bKurs
            .KojaVal = bKojaVal
            ' Foreign entries give the document the foreign sum as IznosPoNovo and the domestic
            ' sum as DenIznosOdDev. Domestic entries set only Iznos.
            If bDaliDev = "D" Then
                .IznosPoNovo = bDevDolzi + bDevPobar
                .DenIznosOdDev = bDolzi + bPobar
            Else
                .Iznos = bDolzi + bPobar
            End If
            ' The external number is P_I, the cash number and a space, followed by Opis2 cut to a
            ' 25-character total. Example: "P" & "123" & " " is 5 characters, so 20 characters of
            ' a 30-character Opis2 are appended. The Opis2 setter repeats this rule.
            Dim ProbBroj As String = bPI & bBrDok & " "
            'namesto ovaa sostavka go zema vo konstrukcija brojdok i datumdok
            If bOpis2.Length > (25 - ProbBroj.Length) Then
                ProbBroj += bOpis2.Substring(0, 25 - ProbBroj.Length)
            Else
                ProbBroj += bOpis2
            End If
            .Brojdok = ProbBroj.ToString
            .Sifra_Div = bSifra_Div
            .Sifra_pat = bSifPat
            .ProveriGLK = False
            .Danok1 = bDDV1
            .Danok2 = bDDV2
        End With
    End Sub


    ''' <summary>
    ''' Finishes a load in four steps. First, a linked document is loaded by AnID when not yet
    ''' defined, setting bDaliKup from SifraZa ("2" gives "D", else "K") and bDaliDev to "D" for a
    ''' foreign type. Second, a document is built when none exists and both komintent and account
    ''' are set. Third, the komintent's open items are read into MojFinDok.StavkiZatv. Fourth, the
    ''' detail lines are read.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        'Ovde stavanjeto na zatvoreni stavki
        Dim drPom As SqlClient.SqlDataReader

        With MojFinDok
            If .SostObj = SostDataObj.Nedefiniran And Not bAnID = 0 Then
                .Odnovo()
                .ForsNov = False
                If .PodigniSoID(bAnID) Then
                    If MojFinDok.SifraZa = "2" Then
                        bDaliKup = "D"
                    Else
                        bDaliKup = "K"
                    End If
                    ' Only ever sets "D". A non-foreign document leaves bDaliDev at its previous
                    ' value.
                    If MojFinDok.bTDDev = "D" Then
                        bDaliDev = "D"
                    End If
                End If
            End If
        End With

        If MojFinDok.SostObj = SostDataObj.Nedefiniran Then
            If bSifKom <> "" And bKto <> "" Then
                PopolniMojFinDok()
            End If
        Else
            MojFinDok.ProveriGLK = False
            MojFinDok.bOKTipDok = True
        End If

        ' @Znak is -1 when Dolzi + Pobaruva is negative and 1 otherwise, including at exactly 0.
        Dim ZatvFaktura As Integer = 1
        Dim TipPrv As String
        Dim TipDokAnal As String
        If bDolzi + bPobar < 0 Then ZatvFaktura = -1

        If bPI = "P" Then
            If bDaliKup = "K" Then
                TipPrv = "1"
                TipDokAnal = "2"
            Else
                TipPrv = "2"
                TipDokAnal = "1"
            End If
        Else
            If bDaliKup = "D" Then
                TipPrv = "2"
                TipDokAnal = "2"
            Else
                TipPrv = "1"
                TipDokAnal = "1"
            End If
        End If


        Dim cmdOtv As New SqlClient.SqlCommand
        With cmdOtv
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IOS_Zatv"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", bSifKom))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", TipPrv))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDok", TipDokAnal))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", bKto))
            .Parameters.Add(New SqlClient.SqlParameter("@Znak", ZatvFaktura))
            .Parameters.Add(New SqlClient.SqlParameter("@Dev", bDaliDev))
            ' With no saved document, @KoiFri is "O" and @KojAnid is null. With one, @KoiFri is
            ' "S" and the document's AnID is passed.
            If MojFinDok.AnID = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", "O"))
                .Parameters.Add(New SqlClient.SqlParameter("@KojAnid", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", "S"))
                .Parameters.Add(New SqlClient.SqlParameter("@KojAnid", MojFinDok.AnID))
            End If
        End With
        ' The reader is closed in Finally even if SmestiStavki throws, so cnTek is free for the
        ' detail reader opened next.
        drPom = cmdOtv.ExecuteReader
        Try
            SmestiStavki(drPom)
        Finally
            drPom.Close()
        End Try

        ' Podigni detal
        Dim cmdDetal As New SqlClient.SqlCommand
        Dim BrojStavki As Integer = -1
        Dim drDetal As SqlClient.SqlDataReader

        ' The array starts at 21 slots (0 to 20) and grows by 100 whenever a row index passes the
        ' bound. The final ReDim trims it to the real count. Example: 25 rows grow it to 120 at
        ' row index 21, then trim it to index 24; no rows gives ReDim (-1), an empty array.
        Const WinceStDet As Integer = 20
        Dim MaxStavki As Integer = WinceStDet
        ReDim bStKSDetal(MaxStavki)
        With cmdDetal
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKasStavDetal"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KStaID", bKStaID))
        End With

        drDetal = cmdDetal.ExecuteReader

        While drDetal.Read
            BrojStavki += 1
            If BrojStavki > MaxStavki Then
                MaxStavki = MaxStavki + WinceStDet * 5
                ReDim Preserve bStKSDetal(MaxStavki)
            End If
            With bStKSDetal(BrojStavki)
                .Kto_Anal = Konv.ObjVoStr(drDetal.Item("Kto_Anal")).Trim
                .ImeAnal = Konv.ObjVoStr(drDetal.Item("ImeAnal")).Trim
                .Rbr = Konv.ObjVoInt(drDetal.Item("Rbr"))
                .Iznos = Konv.ObjVoDec(drDetal.Item("Iznos"))
                .Opis = Konv.ObjVoStr(drDetal.Item("Opis")).Trim
            End With
        End While
        drDetal.Close()
        ReDim Preserve bStKSDetal(BrojStavki)
    End Sub

    ''' <summary>
    ''' Turns the open-item rows into a FinZatv array for MojFinDok.StavkiZatv. The amount column is
    ''' Iznos_Dev for foreign entries without domestic closing, otherwise Iznos. Rows from another
    ''' OE with amount 0 are skipped when TekParam.ZatvFinEdnaOE is "D". In foreign mode, rows in
    ''' another currency are skipped unless bDevZatvDen is "D". The array grows 50 slots at a time
    ''' and is trimmed at the end.
    ''' </summary>
    Private Sub SmestiStavki(ByVal sqlReadStavki As System.Data.SqlClient.SqlDataReader)
        Dim ItemCnt As Integer = -1
        Dim WinceZac As Integer = 50
        Dim MaxZac As Integer = WinceZac
        Dim NovOOEDokId As String
        Dim IznDokDev As Decimal
        Dim IznDokPobarDev As Decimal
        Dim PlatDolziDev As Decimal
        Dim PlatPobarDev As Decimal
        Dim IznosZatv As Decimal = MojFinDok.PlatDolzi + MojFinDok.PlatPobar

        Dim IznosZaRazduzuvanje As Decimal
        Dim ItemsStost(MaxZac) As FinZatv

        While sqlReadStavki.Read()
            NovOOEDokId = Convert.ToString(sqlReadStavki("sifra_oe"))
            Dim KojaValStavki As String = Konv.ObjVoStr(sqlReadStavki("KojaVal"))
            Dim Iznos As Decimal

            If bDaliDev = "D" AndAlso bDevZatvDen <> "D" Then
                Iznos = Convert.ToDecimal(sqlReadStavki("Iznos_Dev"))
            Else
                Iznos = Convert.ToDecimal(sqlReadStavki("Iznos"))
            End If

            If TekParam.ZatvFinEdnaOE = "D" And Iznos = 0 And NovOOEDokId <> bOpcOe Then
                'ne go arnapuvaj vo lista treba da se raboti za 1 OE
            Else
                If bDaliDev <> "D" OrElse bKojaVal = KojaValStavki OrElse bDevZatvDen = "D" Then
                    ItemCnt += 1
                    ' Growth happens when the counter reaches the upper bound. For example, index
                    ' 50 grows the array to 101 slots before the write.
                    If ItemCnt = MaxZac Then
                        MaxZac += WinceZac
                        ReDim Preserve ItemsStost(MaxZac)
                    End If

                    ItemsStost(ItemCnt).AnID = Convert.ToInt32(sqlReadStavki("AnID"))
                    ItemsStost(ItemCnt).Sifra_OE = Convert.ToString(sqlReadStavki("sifra_oe"))
                    ItemsStost(ItemCnt).Sifra_Dok = Convert.ToString(sqlReadStavki("sifra_dok"))
                    ItemsStost(ItemCnt).Broj_Dok = Convert.ToString(sqlReadStavki("broj_dok"))
                    ItemsStost(ItemCnt).Datum = Convert.ToDateTime(sqlReadStavki("datum_dok"))
                    ItemsStost(ItemCnt).EkstBrDok = Convert.ToString(sqlReadStavki("brojdok"))
                    ItemsStost(ItemCnt).Rok = Konv.ObjVoInt(sqlReadStavki("rok"))

                    ' Amounts whose sign is opposite to the entry's total are negated before
                    ' summing. Example: Iznos 50 with a total of -100 adds -50, while Iznos -30
                    ' with a total of -100 adds -30.
                    If (Iznos > 0 AndAlso (bDolzi + bPobar + bDevDolzi + bDevPobar) < 0) OrElse (Iznos < 0 AndAlso (bDolzi + bPobar + bDevDolzi + bDevPobar) > 0) Then
                        IznosZaRazduzuvanje += Iznos * (-1)
                    Else
                        IznosZaRazduzuvanje += Iznos
                    End If


                    ' The same mode test as the amount column picks the foreign or domestic debit,
                    ' credit and paid columns.
                    If bDaliDev = "D" AndAlso bDevZatvDen <> "D" Then
                        IznDokDev = Convert.ToDecimal(sqlReadStavki("dev_dolzi"))
                        PlatDolziDev = Convert.ToDecimal(sqlReadStavki("dev_plat_dolzi"))
                        IznDokPobarDev = Convert.ToDecimal(sqlReadStavki("dev_pobaruva"))
                        PlatPobarDev = Convert.ToDecimal(sqlReadStavki("dev_plat_pobar"))

                    Else
                        IznDokDev = Convert.ToDecimal(sqlReadStavki("dolzi"))
                        PlatDolziDev = Convert.ToDecimal(sqlReadStavki("plateno_dolzi"))
                        IznDokPobarDev = Convert.ToDecimal(sqlReadStavki("pobaruva"))
                        PlatPobarDev = Convert.ToDecimal(sqlReadStavki("plateno_pobar"))

                    End If

                    ' The debit side is used when its document amount is nonzero, otherwise the
                    ' credit side. NezatvIzn is amount minus paid plus Iznos. Example: dolzi 1000,
                    ' plateno_dolzi 700 and Iznos 300 give IznDok 1000, NezatvIzn 600 and
                    ' IznZaZatv 300.
                    If IznDokDev <> 0 Then
                        ItemsStost(ItemCnt).IznDok = IznDokDev
                        ItemsStost(ItemCnt).NezatvIzn = IznDokDev - PlatDolziDev + Iznos
                        ItemsStost(ItemCnt).IznZaZatv = Iznos
                    Else
                        ItemsStost(ItemCnt).IznDok = IznDokPobarDev
                        ItemsStost(ItemCnt).NezatvIzn = IznDokPobarDev - PlatPobarDev + Iznos
                        ItemsStost(ItemCnt).IznZaZatv = Iznos
                    End If

                    ' In domestic-closing mode, each item's rate is its domestic total over its
                    ' foreign total. Example: 6150 domestic over 100 foreign gives 61.5. A foreign
                    ' total of 0 gives 0 instead of dividing by zero.
                    If bDevZatvDen = "D" Then
                        Dim IznDen As Decimal = Convert.ToDecimal(sqlReadStavki("dev_dolzi")) _
                        + Convert.ToDecimal(sqlReadStavki("dev_pobaruva"))
                        Dim IznDen_Ds As Decimal = Convert.ToDecimal(sqlReadStavki("dolzi")) _
                        + Convert.ToDecimal(sqlReadStavki("pobaruva"))
                        If IznDen <> 0 Then
                            ItemsStost(ItemCnt).Kurs = IznDen_Ds / IznDen
                        Else
                            ItemsStost(ItemCnt).Kurs = 0
                        End If
                    End If
                End If
            End If
        End While

        ' Trims to the used count. With no rows, ItemCnt is -1, so ReDim Preserve (-1) leaves an
        ' empty array.
        If ItemCnt >= -1 Then
            MaxZac = ItemCnt
            ReDim Preserve ItemsStost(MaxZac)
        Else
            ItemsStost = Nothing
        End If

        MojFinDok.StavkiZatv = ItemsStost
    End Sub

    ''' <summary>
    ''' Re-reads the open items, and with them the detail lines, through PodigniDodatno when both
    ''' komintent and account are set. Otherwise it clears StavkiZatv to Nothing without touching
    ''' the detail lines.
    ''' </summary>
    Public Sub PodigniOtvStavki(ByVal cnTek As SqlClient.SqlConnection)
        If bSifKom <> "" And bKto <> "" Then
            PodigniDodatno(cnTek)
        Else
            Dim ItemsStost() As FinZatv = Nothing
            MojFinDok.StavkiZatv = ItemsStost
        End If
    End Sub

    ''' <summary>
    ''' Calls MojFinDok.Odnovo before every load, then picks the 4-key or 3-key procedure.
    ''' SebePodigni True takes the key from the current fields, False from the p-fields of the
    ''' public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        MojFinDok.Odnovo()
        With MojCmd
            If bKasStavSo4Kluca = "D" Then
                .CommandText = "sp_PodigniKasStav4"
            Else
                .CommandText = "sp_PodigniKasStav"
            End If
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            If bKasStavSo4Kluca = "D" Then
                .CommandText = "sp_ZacuvajKasStav4"
            Else
                .CommandText = "sp_ZacuvajKasStav"
            End If
            ParamOpst(MojCmd, True)
            .Parameters.Add(New SqlClient.SqlParameter("@MaxObidi", bMaxObidi))
        End With
    End Sub

    ' Ovaa sub ti cuva vo kojasto ima samo keystav. Za update i add. Za delete sekoja posebno
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        ' Site parametri od klucot i od zaglavieto
        With MojCmd
            ' Clears parameters, adds the key and then all header fields. Empty strings for
            ' account, komintent, currency, division, method, base account and OE, and a DokrId of
            ' 0, are sent as DBNull. Text fields such as Opis, Lice and USG are sent as they are.
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@broj_Nal", bBrNal))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_Datum", bDatDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", IIf(bKto <> "", bKto, System.DBNull.Value)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifKom <> "", bSifKom, System.DBNull.Value)))
            .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", bDolzi))
            .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", bPobar))
            .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", bDevDolzi))
            .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobar", bDevPobar))
            .Parameters.Add(New SqlClient.SqlParameter("@Kurs", bKurs))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", IIf(bKojaVal = "", System.DBNull.Value, bKojaVal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis2", bOpis2))
            .Parameters.Add(New SqlClient.SqlParameter("@Lice", bLice))
            .Parameters.Add(New SqlClient.SqlParameter("@SMesto", bSMesto))
            'Zosto vo DM nemam USG ili LC
            .Parameters.Add(New SqlClient.SqlParameter("@USG", bUSG))
            .Parameters.Add(New SqlClient.SqlParameter("@KasaGrupa", bKasaGrupa))
            .Parameters.Add(New SqlClient.SqlParameter("@Posn", bPosn))
            If bOpcOe = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", bOpcOe))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(bSifra_Div = "", System.DBNull.Value, bSifra_Div)))
            .Parameters.Add(New SqlClient.SqlParameter("@DokrId", IIf(bDokrId = 0, System.DBNull.Value, bDokrId)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", IIf(bSifra_Nac = "", System.DBNull.Value, bSifra_Nac)))

            ' True only from ParamNov. It adds @KStaID as an output initialised to 0, which
            ' SmestiID reads back after the insert.
            If DaliDokrId Then
                .Parameters.Add(New SqlClient.SqlParameter("@KStaID", SqlDbType.Int))
                .Parameters("@KStaID").Direction = ParameterDirection.Output
                .Parameters("@KStaID").Value = 0
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Danok1", bDDV1))
            .Parameters.Add(New SqlClient.SqlParameter("@Danok2", bDDV2))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Osnovica", IIf(bKtoOsnov = "", System.DBNull.Value, bKtoOsnov)))

        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            If bKasStavSo4Kluca = "D" Then
                .CommandText = "sp_IzmeniKasStav4"
            Else
                .CommandText = "SP_IzmeniKasStav"
            End If
            ParamOpst(MojCmd, False)
        End With
    End Sub


    ''' <summary>
    ''' Deletion goes by KStaID alone, not by the key. DodatnoBrisi uses the same id for the details
    ''' and the link.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKasStav"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KStaID", Convert.ToInt32(bKStaID)))
        End With
    End Sub

    ''' <summary>
    ''' Checks run in this order. The object must not be Nedefiniran. Then the first missing value
    ''' among order code, P_I, number, order number, komintent (when bProvFin is set and the account
    ''' is a komintent account) and currency (in foreign mode) fails with a formatted message. Then
    ''' zero amounts with a komintent, a komintent on a non-komintent account, and a missing
    ''' financial document fail. A non-empty Poraka passed in also fails.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim VoRedDaliGreska As Boolean = False
        Dim StrNevn As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        Dim MsgSif As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifNal = "" Then
            MsgSif = resTek.GetStrRob("m-SifOE")
            VoRedDaliGreska = True
        ElseIf bPI = "" Then
            MsgSif = resTek.GetStrRob("m-SifDok")
            VoRedDaliGreska = True
        ElseIf bBrDok = "" Then
            MsgSif = resTek.GetStrRob("m-brdok")
            VoRedDaliGreska = True
        ElseIf bBrNal = 0 Then
            MsgSif = resTek.GetStrRob("m-brnal")
            VoRedDaliGreska = True
        ElseIf bProvFin AndAlso (bDaliKup = "D" Or bDaliKup = "K") And bSifKom = "" Then
            MsgSif = resTek.GetStrRob("komint")
            VoRedDaliGreska = True
        ElseIf bDaliDev = "D" AndAlso bKojaVal = "" Then
            MsgSif = resTek.GetStrRob("m-val")
            VoRedDaliGreska = True
        End If

        If VoRedDaliGreska OrElse MsgSif <> "" Then
            NasaGreska.Poraka = UnvFormat.TipnalBrojnal(bSifNal, bBrDok) & ": " & StrNevn & StrPole & MsgSif
            Return False
        End If

        ' Example: Sifra_Kup set with Dolzi 0 and Pobaruva 0 is rejected; the komintent must be
        ' cleared first.
        If bSifKom <> "" And bDolzi + bPobar = 0 Then
            NasaGreska.Poraka = "Izbrisi go komintentot - iznosot e 0"
            Return False
        End If

        If Not bDaliKup = "D" And Not bDaliKup = "K" And bSifKom <> "" Then
            NasaGreska.Poraka = "Kontoto ne e za komintent - Izbrisi go komintentot"
            Return False
        End If


        ' Skipped when ProveriFinDok is False, so such entries can be saved without a document.
        If bProveriFinDok AndAlso bSifKom <> "" AndAlso MojFinDok.SostObj = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Ne e definiran finansiskiot dokument"
            Return False
        End If

        If Not NasaGreska.Poraka = "" Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies one result row into the fields. Key parts are copied only when DaliSifra is set. The
    ''' bStar snapshots record komintent, currency and rate, and the amount snapshot is the foreign
    ''' sum when nonzero, otherwise the domestic sum. Example: dev 0/0 with domestic 500/0 gives
    ''' 500. Any conversion error is shown in a message box and leaves fields read before the
    ''' failing column already updated.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            'DaliSifra -> da se smestur vo zaglavie i sifra i pi i broj_dok
            'vo osnova ova se ensure-uva vo delovi od kluc
            If DaliSifra Then
                bSifNal = Convert.ToString(sqlRead("sifra_nal"))
                bPI = Convert.ToString(sqlRead("P_I"))
                bBrDok = Convert.ToString(sqlRead("broj_dok"))

                bTipBlag = Konv.ObjVoStr(sqlRead("TipBlag"))
            End If

            bKStaID = Convert.ToInt32(sqlRead("KStaID"))
            bBrNal = Convert.ToInt32(sqlRead("broj_nal"))
            bKto = Konv.ObjVoStr(sqlRead("kto_anal"))
            bSifKom = Konv.ObjVoStr(sqlRead("sifra_kup"))
            bStarKomint = bSifKom
            bDolzi = Convert.ToDecimal(sqlRead("dolzi"))
            bPobar = Convert.ToDecimal(sqlRead("pobaruva"))
            bDevDolzi = Convert.ToDecimal(sqlRead("dev_dolzi"))
            bDevPobar = Convert.ToDecimal(sqlRead("dev_pobar"))
            bKurs = Konv.ObjVoDec(sqlRead("kurs"))
            bStarKurs = bKurs
            If bDevDolzi + bDevPobar <> 0 Then
                bStarIznos = bDevDolzi + bDevPobar
            Else
                bStarIznos = bDolzi + bPobar
            End If
            bKojaVal = Konv.ObjVoStr(sqlRead("kojaval"))
            bStaraVal = bKojaVal
            bDatDok = Convert.ToDateTime(sqlRead("dod_datum"))
            bOpis = Konv.ObjVoStr(sqlRead("opis")).Trim
            bOpis2 = Konv.ObjVoStr(sqlRead("opis2")).Trim
            bLice = Konv.ObjVoStr(sqlRead("lice")).Trim
            bSMesto = Konv.ObjVoStr(sqlRead("SMesto")).Trim
            bKasaGrupa = Konv.ObjVoStr(sqlRead("KasaGrupa")).Trim
            bUSG = Konv.ObjVoStr(sqlRead("USG"))
            bAnID = Konv.ObjVoInt(sqlRead("AnID"))
            bPosn = Konv.ObjVoDec(sqlRead("POsn"))
            bOpcOe = Konv.ObjVoStr(sqlRead("sifra_oe"))
            bDatVnes = Convert.ToDateTime(sqlRead("datum_vnes"))
            bDatIzm = Konv.ObjVoDate(sqlRead("datum_izm"))
            ' These two columns are read only when not null; a null keeps the previous operator
            ' code.
            If sqlRead("Sifra_oper") IsNot DBNull.Value Then bSifOper = Konv.ObjVoStr(sqlRead("sifra_oper"))

            If sqlRead("sifra_opiz") IsNot DBNull.Value Then bSifOpiz = Konv.ObjVoStr(sqlRead("sifra_opiz"))
            bStarDaliKup = Konv.ObjVoStr(sqlRead("DaliKupuv"))

            bSifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div"))
            bDokrId = Konv.ObjVoInt(sqlRead("DokrId"))
            bProknizen = Konv.ObjVoStr(sqlRead("Proknizen"))
            bSifra_Nac = Konv.ObjVoStr(sqlRead("Sifra_Nac"))
            bSifPat = Konv.ObjVoStr(sqlRead("Sifra_Pat"))
            bDDV1 = Konv.ObjVoDec(sqlRead("Danok1"))
            bDDV2 = Konv.ObjVoDec(sqlRead("Danok2"))
            bKtoOsnov = Konv.ObjVoStr(sqlRead("Kto_Osnovica"))
            ' DevZatvDen is read only when the parameter is "D", otherwise bDevZatvDen keeps its
            ' value.
            If TekParam.ImaDenZatvNaDevKonta = "D" Then
                bDevZatvDen = Konv.ObjVoStr(sqlRead("DevZatvDen"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the order is usable. With BrNalog 0 it first proposes a number from
    ''' BazaBrNal, falling back to 1, and passes it back through the ByRef argument. A missing order
    ''' zeroes the number and returns the "otvorinal" text. A booked order (Sts_kniz "D") shows a
    ''' message and returns the "proknal" text. Otherwise it stores the order date in bDatNal.
    ''' </summary>
    Public Function VidiNalog(ByVal SifNal As String, ByRef BrNalog As Integer) As String
        Dim MojNalog As New BazaNalozi
        Dim MojBroj As BazaBrNal
        Dim NevKniz() As String
        Dim NovGreska As Greski

        MojBroj = New BazaBrNal
        If BrNalog = 0 Then
            With MojBroj
                .Sifra_Nal = SifNal
                If Not .Podigni(True, PodigniOpcii.Postoecki, NovGreska) Then
                    bBrNal = 1
                Else
                    bBrNal = Convert.ToInt32(.Broj_nal)
                End If
                BrNalog = bBrNal
            End With
        End If

        ' Da, ova treba da go napravi do kraj, ama sepak...
        NovGreska.Poraka = ""
        With MojNalog
            .Sifra_Nal = SifNal
            .Broj_Nal = BrNalog
            If Not .Podigni(True, PodigniOpcii.Postoecki, NovGreska) Then
                bBrNal = 0
                BrNalog = 0
                Return resTek.GetStrRob("otvorinal")
            Else
                If .Sts_kniz = "D" Then
                    NevKniz = {SifNal, "/", BrNalog.ToString, ": ", resTek.GetStrRob("proknal")}
                    MessageBox.Show(String.Concat(NevKniz))
                    Return resTek.GetStrRob("proknal")
                Else
                    bDatNal = .Datum_Nal
                End If
            End If
        End With
        Return ""
    End Function

    ''' <summary>
    ''' GledajBroj False ignores Broj_Dok, which lets SledenBroj run before a number exists. TipBlag
    ''' is required only in 4-key mode.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifNal = "" OrElse bPI = "" OrElse (bKasStavSo4Kluca = "D" AndAlso bTipBlag = "") Then
            Return False
        ElseIf GledajBroj AndAlso bBrDok = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Stores the key in the p-fields and loads with SebePodigni False, so ParamKluc_OdParam
    ''' supplies the parameters. DodeliOdObj is raised even when the load fails.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Nal As String, ByVal P_I As String, ByVal Broj_dok As String, ByVal TipBlag As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        'Posebno takov vo nov kod koga se trgat odat i podatoci
        pSifNal = Sifra_Nal
        pPI = P_I
        pBrDok = Broj_dok
        pTipBlag = TipBlag

        Podigni = Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj(sImeKom, sImeKto, sImeVal)
    End Function

    ''' <summary>
    ''' Loads with the current key fields and PodigniOpcii.PostoiNepostoi. The error detail is
    ''' discarded; only the result and the DodeliOdObj event reach the caller.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj(sImeKom, sImeKto, sImeVal)
    End Function

    ''' <summary>
    ''' Clears the number (raising SmenetBroj only if one was set), marks the object Nedefiniran and
    ''' calls MojRaise. The Sifra_Nal and P_I setters use it so a number from another series is not
    ''' kept.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrDok <> "" Then
            bBrDok = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    Public Function SledenBroj() As String
        Dim cmdPom As New SqlClient.SqlCommand

        If Not KompletenKluc(False) Then
            Return ""
        End If

        Dim NovBroj As Integer
        With cmdPom
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajMaxBrDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", bSifNal))
            .Parameters.Add(New SqlClient.SqlParameter("@P_I", bPI))
            If bKasStavSo4Kluca = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipBlag", bTipBlag))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@DoBroj", IIf(bDoBrojSleden > 0, bDoBrojSleden, System.DBNull.Value)))
            'NEma broj_dokument treba da se donese od serverot
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", SqlDbType.Int))
            .Parameters.Item("@Broj_Dok").Direction = ParameterDirection.Output
            .Parameters.Item("@Broj_Dok").Value = 0
            .ExecuteNonQuery()
            NovBroj = Konv.ObjVoInt(.Parameters.Item("@Broj_Dok").Value) + 1
        End With
        Return NovBroj.ToString
    End Function


    ''' <summary>
    ''' Loads the order type for bSifNal into the four cash-book settings. If the type is not found,
    ''' the previous values stay.
    ''' </summary>
    Public Sub OdrediParamSporedTipNal()
        Dim NasaGreska As Greski

        Dim MojTipNal As New BazaTipNal

        If MojTipNal.Podigni(bSifNal, PodigniOpcii.Postoecki, NasaGreska) Then
            bSimeValBlag = MojTipNal.SimeVal_Blag
            bKtoAnalDefBlag = MojTipNal.Kto_Anal_Def_Blag
            bDozvKursBlag = MojTipNal.Dozv_Kurs_Blag
            bForsKurs = MojTipNal.Fors_Kurs
        End If
    End Sub

#Region " Properties"

    ''' <summary>
    ''' Only a changed, trimmed value acts. Order-type settings are loaded first, then SrediBroj
    ''' clears the number and state, then a load is tried if the key is complete.
    ''' </summary>
    Public Property Sifra_Nal() As String
        Get
            Sifra_Nal = bSifNal
        End Get
        Set(ByVal Value As String)
            Dim m_SifNal As String
            m_SifNal = Trim(Value)
            If m_SifNal <> bSifNal Then
                bSifNal = m_SifNal
                OdrediParamSporedTipNal()
                SrediBroj()
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only a changed, trimmed value acts. It clears the number like Sifra_Nal and then sets the
    ''' status panel oForm.staPrv.Panels(1) to sMsg, which is empty here.
    ''' </summary>
    Public Property P_I() As String
        Get
            P_I = bPI
        End Get
        Set(ByVal Value As String)
            Dim sMsg As String = ""
            Dim m_PI As String
            m_PI = Trim(Value)
            If m_PI <> bPI Then
                bPI = m_PI
                If sMsg = "" Then
                    SrediBroj()
                    If KompletenKluc(True) Then
                        SebePodigni()
                    End If
                End If
                oForm.staPrv.Panels(1).Text = sMsg
            End If
        End Set
    End Property

    ''' <summary>
    ''' A new number triggers a load only when the rest of the key is present. Otherwise it is
    ''' stored without resetting state.
    ''' </summary>
    Public Property Broj_dok() As String
        Get
            Broj_dok = bBrDok
        End Get
        Set(ByVal Value As String)
            Dim m_BrDok As String
            m_BrDok = Trim(Value)
            If m_BrDok <> bBrDok Then
                bBrDok = m_BrDok
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compares against the trimmed stored value, so bTipBlag must not be Nothing; KlucReset sets
    ''' it to "".
    ''' </summary>
    Public Property TipBlag() As String
        Get
            TipBlag = bTipBlag
        End Get
        Set(ByVal Value As String)
            Dim m_TipBlag As String
            m_TipBlag = Value.Trim

            If m_TipBlag <> bTipBlag.Trim Then
                bTipBlag = m_TipBlag
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Lice, SMesto, Opis and similar setters trim, store and call ObrabCepnat(True) only when the
    ''' value actually changes.
    ''' </summary>
    Public Property Lice() As String
        Get
            Lice = bLice
        End Get
        Set(ByVal Value As String)
            Dim m_Lice As String
            m_Lice = Trim(Value)
            If m_Lice <> bLice Then
                bLice = m_Lice
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Not trimmed or range-checked. Any change is stored and reported through ObrabCepnat(True).
    ''' </summary>
    Public Property POsn() As Decimal
        Get
            POsn = bPosn
        End Get
        Set(ByVal Value As Decimal)
            Dim wPosn As Decimal
            wPosn = Value
            If wPosn <> bPosn Then
                bPosn = wPosn
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Positive numbers must pass VidiNalog. On success the number is stored and also given to
    ''' MojFinDok when it is defined. On failure the number becomes 0. Zero or negative values are
    ''' stored without any check.
    ''' </summary>
    Public Property Broj_Nal() As Integer
        Get
            Broj_Nal = bBrNal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrNal Then
                If Value > 0 Then
                    ' Value is passed ByRef. Because it is nonzero, VidiNalog skips proposing a
                    ' number and only checks the order, setting bDatNal on success.
                    If VidiNalog(bSifNal, Value) = "" Then
                        'ova ke se izvrsi samo tamo kade sto ne ima greska
                        'inaku to e fail
                        bBrNal = Value
                        If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                            'ako vo istoto vreme go promenam sifraNal!!!!
                            MojFinDok.Broj_Nal = Value
                        End If

                    Else
                        bBrNal = 0
                        Broj_Nal = 0
                    End If
                Else
                    bBrNal = Value
                End If
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the order number with no VidiNalog check and without updating MojFinDok.
    ''' </summary>
    Public Property Broj_Nal_BezProv() As Integer
        Get
            Broj_Nal_BezProv = bBrNal
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrNal Then
                bBrNal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A changed account looks up its BazaAnal record. bDaliKup becomes its DaliKupuv, or "" when
    ''' the account is not found. bDevZatvDen is cleared and refilled only when the parameter is "D"
    ''' and the account is non-empty. MojFinDok gets the new account when it is defined.
    ''' </summary>
    Public Property Kto() As String
        Get
            Kto = bKto
        End Get
        Set(ByVal Value As String)

            Dim m_Kto As String
            m_Kto = Trim(Value)

            Dim NasaGreska As Greski

            If m_Kto <> bKto Then
                Dim m_DaliKup As String = ""
                bDevZatvDen = ""
                Dim MojAnal As New BazaAnal
                With MojAnal
                    If .Podigni(m_Kto, PodigniOpcii.Postoecki, NasaGreska) Then
                        m_DaliKup = .DaliKupuv
                        If TekParam.ImaDenZatvNaDevKonta = "D" AndAlso m_Kto <> "" Then
                            bDevZatvDen = MojAnal.DevZatvDen
                        End If
                    End If
                End With

                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    MojFinDok.Kto = m_Kto
                End If

                bDaliKup = m_DaliKup
                bKto = m_Kto
                'Ova mozebi treba da se razmisli spored design
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property SMesto() As String
        Get
            SMesto = bSMesto
        End Get
        Set(ByVal Value As String)
            Dim m_SMesto As String
            m_SMesto = Trim(Value)
            If m_SMesto <> bSMesto Then
                bSMesto = m_SMesto
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A changed komintent is forwarded to MojFinDok when defined. Open items are not reloaded
    ''' here; PodigniOtvStavki does that.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifKom
        End Get
        Set(ByVal Value As String)

            Dim m_SifKup As String
            m_SifKup = Trim(Value)
            If m_SifKup <> bSifKom Then
                bSifKom = m_SifKup
                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    MojFinDok.Sifra_Kup = Value
                End If
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Oe_Opc() As String
        Get
            Sifra_Oe_Opc = bOpcOe
        End Get
        Set(ByVal Value As String)
            Dim m_OpcOe As String
            m_OpcOe = Trim(Value)
            If m_OpcOe <> bOpcOe Then
                bOpcOe = m_OpcOe
                'Ova mozebi treba da se razmisli spored design
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raw setters: Dolzi and Pobaruva neither notify ObrabCepnat nor update MojFinDok. Iznos and
    ''' DenIznosOdDev do the side selection.
    ''' </summary>
    Public Property Dolzi() As Decimal
        Get
            Dolzi = bDolzi
        End Get
        Set(ByVal Value As Decimal)
            bDolzi = Value
        End Set
    End Property

    Public Property Pobaruva() As Decimal
        Get
            Pobaruva = bPobar
        End Get
        Set(ByVal Value As Decimal)
            bPobar = Value
        End Set
    End Property

    Public Property Iznos() As Decimal
        Get
        End Get
        Set(ByVal Value As Decimal)
            ' The amount goes to Dolzi for "P" and to Pobaruva otherwise. The other side and both
            ' foreign amounts become 0, so set Iznos before IznosDev. The change check runs before
            ' assignment, and MojFinDok gets Value as Iznos when defined.
            If bPI = "P" Then
                If bDolzi <> Value Then
                    ObrabCepnat(True)
                End If
                bDolzi = Value
                bPobar = 0
                bDevPobar = 0
                bDevDolzi = 0
            Else
                If bPobar <> Value Then
                    ObrabCepnat(True)
                End If
                bDolzi = 0
                bPobar = Value
                bDevPobar = 0
                bDevDolzi = 0
            End If
            If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                MojFinDok.Iznos = Value
            End If
        End Set
    End Property

    'Vo osnova ne treba da go cuvam vo objektot Kasa - zatoa sto ima iznos vo penezi
    Public WriteOnly Property IznosDev() As Decimal
        Set(ByVal Value As Decimal)
            ' Only the foreign side chosen by P_I is set and the other foreign side zeroed.
            ' Domestic amounts stay, so DenIznosOdDev must be set separately. MojFinDok gets Value
            ' as IznosPoNovo when defined.
            If bPI = "P" Then
                If bDevDolzi <> Value Then
                    ObrabCepnat(True)
                End If
                bDevDolzi = Value
                bDevPobar = 0
            Else
                If bDevPobar <> Value Then
                    ObrabCepnat(True)
                End If
                bDevPobar = Value
                bDevDolzi = 0
            End If
            If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                MojFinDok.IznosPoNovo = Value
            End If
        End Set
    End Property

    'Vo osnova ne treba da go cuvam vo objektot Kasa - zatoa sto ima iznos vo penezi
    Public WriteOnly Property DenIznosOdDev() As Decimal
        Set(ByVal Value As Decimal)
            ' Sets the domestic side by P_I without zeroing foreign amounts and without
            ' ObrabCepnat. MojFinDok gets Value as DenIznosOdDev when defined.
            If bPI = "P" Then
                bDolzi = Value
                bPobar = 0
            Else
                bDolzi = 0
                bPobar = Value
            End If
            If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                MojFinDok.DenIznosOdDev = Value
            End If
        End Set
    End Property

    Public ReadOnly Property IznFisc() As Decimal
        Get
            'Ovde mora da razmisle za iznos za fiskalizacija
            If bDolzi <> 0 Then
                ' Example: Dolzi 0 and Pobaruva 250 give 250; Dolzi 100 gives 100 regardless of
                ' Pobaruva.
                IznFisc = bDolzi
            Else
                IznFisc = bPobar
            End If
        End Get
    End Property

    Public ReadOnly Property Dev_Dolzi() As Decimal
        Get
            Dev_Dolzi = bDevDolzi
        End Get
    End Property

    Public ReadOnly Property Dev_Pobaruva() As Decimal
        Get
            Dev_Pobaruva = bDevPobar
        End Get
    End Property

    ''' <summary>
    ''' A changed rate goes to MojFinDok as KursPoNovo when defined, not as Kurs.
    ''' </summary>
    Public Property Kurs() As Decimal
        Get
            Kurs = bKurs
        End Get
        Set(ByVal Value As Decimal)
            Dim wKurs As Decimal
            wKurs = Value
            If wKurs <> bKurs Then
                bKurs = wKurs

                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    MojFinDok.KursPoNovo = Value
                End If


                'Ova mozebi treba da se razmisli spored design
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' A changed, trimmed currency is forwarded untrimmed to MojFinDok when defined.
    ''' PopolniMojFinDok uses bKojaVal when building.
    ''' </summary>
    Public Property KojaVal() As String
        Get
            KojaVal = bKojaVal
        End Get
        Set(ByVal Value As String)
            Dim m_KojaVal As String
            m_KojaVal = Trim(Value)
            If m_KojaVal <> bKojaVal Then
                bKojaVal = m_KojaVal
                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    MojFinDok.KojaVal = Value
                End If
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike most text setters, KasaGrupa and USG are compared and stored without trimming.
    ''' </summary>
    Public Property KasaGrupa() As String
        Get
            KasaGrupa = bKasaGrupa
        End Get
        Set(ByVal Value As String)
            If Value <> bKasaGrupa Then
                bKasaGrupa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A changed date is forwarded to MojFinDok as Datum_Dok when defined.
    ''' </summary>
    Public Property Datum_Dok() As DateTime
        Get
            Datum_Dok = bDatDok
        End Get
        Set(ByVal Value As DateTime)
            If Value <> bDatDok Then
                bDatDok = Value
                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    MojFinDok.Datum_Dok = Value
                End If
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Datum_Nal() As DateTime
        Get
            Datum_Nal = bDatNal
        End Get
    End Property

    Public Property Opis() As String
        Get
            Opis = bOpis
        End Get
        Set(ByVal Value As String)
            Dim m_Opis As String
            m_Opis = Trim(Value)
            If m_Opis <> bOpis Then
                bOpis = m_Opis
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A changed Opis2 rebuilds MojFinDok.Brojdok with the same 25-character rule as
    ''' PopolniMojFinDok, so the two stay consistent.
    ''' </summary>
    Public Property Opis2() As String
        Get
            Opis2 = bOpis2
        End Get
        Set(ByVal Value As String)
            Dim m_Opis2 As String
            m_Opis2 = Trim(Value)
            If m_Opis2 <> bOpis2 Then
                bOpis2 = m_Opis2
                ObrabCepnat(True)
                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    Dim ProbBroj As String = bPI & bBrDok & " "
                    'namesto ovaa sostavka go zema vo konstrukcija brojdok i datumdok
                    If bOpis2.Length > (25 - ProbBroj.Length) Then
                        ProbBroj += bOpis2.Substring(0, 25 - ProbBroj.Length)
                    Else
                        ProbBroj += bOpis2
                    End If
                    MojFinDok.Brojdok = ProbBroj
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Datum_Vnes() As DateTime
        Get
            Datum_Vnes = bDatVnes
        End Get
    End Property

    Public ReadOnly Property Datum_Izm() As DateTime
        Get
            Datum_Izm = bDatIzm
        End Get
    End Property

    Public ReadOnly Property Sifra_Oper() As String
        Get
            Sifra_Oper = bSifOper
        End Get
    End Property

    Public ReadOnly Property Sifra_OpIz() As String
        Get
            Sifra_OpIz = bSifOpiz
        End Get
    End Property

    Public Property USG() As String
        Get
            USG = bUSG
        End Get
        Set(ByVal Value As String)
            If Value <> bUSG Then
                bUSG = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' A changed, trimmed division is reported and then forwarded to MojFinDok when defined.
    ''' </summary>
    Public Property Sifra_Div() As String
        Get
            Sifra_Div = bSifra_Div
        End Get
        Set(ByVal Value As String)
            Dim wSifra_Div As String
            wSifra_Div = Value.Trim
            If wSifra_Div <> bSifra_Div Then
                bSifra_Div = wSifra_Div
                ObrabCepnat(True)
                If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                    MojFinDok.Sifra_Div = Value.Trim
                End If
            End If
        End Set
    End Property
    Public Property DokrId() As Integer
        Get
            DokrId = bDokrId
        End Get
        Set(ByVal Value As Integer)
            bDokrId = Value
        End Set
    End Property

    Public ReadOnly Property KStaID() As Integer
        Get
            KStaID = bKStaID
        End Get
    End Property

    Public Property MaxObidi() As Integer
        Get
            MaxObidi = bMaxObidi
        End Get
        Set(ByVal Value As Integer)
            bMaxObidi = Value
        End Set
    End Property

    ' Ke treba da vidam dali treba da go napravam property
    'tuka moze da se napravi ova
    Public ReadOnly Property Dali_Kupuv() As String
        Get
            Return bDaliKup
        End Get
    End Property

    ' Ke treba da vidam dali treba da go napravam property
    Public Property Dali_Dev() As String
        Get
            Return bDaliDev
        End Get
        Set(ByVal Value As String)
            bDaliDev = Value
        End Set
    End Property
    'ne zemaj go predvid ova
    Public Property AnFinDok() As BazaFinDok
        Get
            ' Returns the live instance, so changes made through it are what DodatnoNov saves or
            ' deletes.
            AnFinDok = MojFinDok
        End Get
        Set(ByVal Value As BazaFinDok)
            'Ako go meniv ovaa osoba oti bila moguce pred setiranje na sifnal
            'da se menuva sostojbata na objektov
        End Set
    End Property

    Public Property Sifra_Pat() As String
        Get
            Sifra_Pat = bSifPat
        End Get
        Set(ByVal Value As String)
            ' Unlike other setters, this stores and calls ObrabCepnat(True) even when the value is
            ' unchanged, and forwards it to MojFinDok when defined.
            bSifPat = Value
            If MojFinDok.SostObj <> SostDataObj.Nedefiniran Then
                MojFinDok.Sifra_pat = bSifPat
            End If
            ObrabCepnat(True)
        End Set
    End Property

    Public WriteOnly Property StaviPatVoDokKup() As String
        Set(ByVal Value As String)
            bStaviPatVoDokKup = Value
        End Set
    End Property

    ' Ova go so ]italka inaku go pu[tam publik - vo posebna osoba staviAnid
    Public WriteOnly Property AnIDOdPostFinDok() As Integer
        Set(ByVal Value As Integer)
            ' Sets the AnID link directly. PodigniDodatno uses a nonzero value to load that
            ' document when MojFinDok is undefined, and DodatnoNov replaces it on save.
            bAnID = Value
        End Set
    End Property

    Public Property ProveriFinDok() As Boolean
        Get
            ProveriFinDok = bProveriFinDok
        End Get
        Set(ByVal Value As Boolean)
            ' DrugoReset sets this back to True, so a False value must be set after each reset to
            ' skip the VoRed document check.
            bProveriFinDok = Value

        End Set
    End Property

    Public ReadOnly Property SimeVal_Blag() As String
        Get
            Return bSimeValBlag
        End Get
    End Property

    Public ReadOnly Property Kto_Anal_Def_Blag() As String
        Get
            Return bKtoAnalDefBlag
        End Get
    End Property

    Public ReadOnly Property Dozv_Kurs_Blag() As String
        Get
            Return bDozvKursBlag
        End Get
    End Property

    Public ReadOnly Property Fors_Kurs() As Decimal
        Get
            Return bForsKurs
        End Get
    End Property

    Public WriteOnly Property ProveriKonto() As Boolean
        Set(ByVal Value As Boolean)
            ' Feeds the VoRed rule that a komintent account needs a komintent; DrugoReset sets it
            ' back to True.
            bProvFin = Value
        End Set
    End Property

    Public Property Proknizen() As String
        Get
            Return bProknizen
        End Get
        Set(ByVal Value As String)
            bProknizen = Value
        End Set
    End Property


    Public Property DevZatvDen() As String
        Get
            Return bDevZatvDen
        End Get
        Set(ByVal Value As String)
            bDevZatvDen = Value
        End Set
    End Property

    Public Property DoBrojSleden() As Integer
        Get
            Return bDoBrojSleden
        End Get
        Set(ByVal Value As Integer)
            ' Only SledenBroj reads this, as an upper limit for the next number when positive.
            bDoBrojSleden = Value
        End Set
    End Property

#End Region

    Public Shared Function PosnVoTar(ByVal wPosn As Decimal) As String

        ' Above 12 gives "1", above 0 gives "2", anything else gives "0". Example: 18 gives "1", 5
        ' gives "2", 0 or negative gives "0"; 10 gives "2", which TarVoPosn turns into 5.
        If wPosn > 12 Then Return "1"
        If wPosn > 0 Then Return "2"
        Return "0"
    End Function

    Public Shared Function TarVoPosn(ByVal wTar As String) As Decimal

        ' "1" gives 18, "2" gives 5, and any other code, including "", gives 0.
        If wTar = "1" Then Return 18
        If wTar = "2" Then Return 5
        Return 0
    End Function

    ''' <summary>
    ''' A nonpositive id returns True without any database call. Otherwise it deletes every entry
    ''' with that DokrId on the shared cn connection, outside any transaction, and on error shows
    ''' the message and returns False.
    ''' </summary>
    Public Shared Function BrisiKasStavPoDokrId(ByVal DokrId As Integer) As Boolean
        Dim DodVal As Boolean = False

        If DokrId <= 0 Then
            Return True
        End If
        Try
            Dim cmdp As New SqlClient.SqlCommand
            With cmdp
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiKasStav_DokrID"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrId))
                .ExecuteNonQuery()
                DodVal = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return DodVal
    End Function


    Public WriteOnly Property Ima0DDV() As String
        Set(ByVal Value As String)
            ' DrugoReset reads this to choose the default 0 rate, so it must be set before the
            ' reset that should use it.
            bIma0DDV = Value
        End Set
    End Property

    Public Property Sifra_Nac() As String
        Get
            Sifra_Nac = bSifra_Nac
        End Get
        Set(ByVal Value As String)
            Dim wSifra_Nac As String
            wSifra_Nac = Value.Trim
            If wSifra_Nac <> bSifra_Nac Then
                bSifra_Nac = wSifra_Nac
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public WriteOnly Property KasStavSo4Kluca() As String
        Set(ByVal Value As String)
            ' Set this before the key properties, since it changes KompletenKluc, the key
            ' parameters and the procedure names.
            bKasStavSo4Kluca = Value
        End Set
    End Property

    Public Property DDV1() As Decimal
        Get
            DDV1 = bDDV1
        End Get
        Set(ByVal Value As Decimal)
            bDDV1 = Value
        End Set
    End Property

    Public Property DDV2() As Decimal
        Get
            DDV2 = bDDV2
        End Get
        Set(ByVal Value As Decimal)
            bDDV2 = Value
        End Set
    End Property


    Public Property KtoOsnov() As String
        Get
            KtoOsnov = bKtoOsnov
        End Get
        Set(ByVal Value As String)
            bKtoOsnov = Value
        End Set
    End Property


    Public Property StavkiKSDetal() As BazaKasStav.StKSDetal()
        Get
            ' Returns the internal array itself, not a copy.
            Return bStKSDetal
        End Get
        Set(ByVal Value() As BazaKasStav.StKSDetal)
            ' Nothing clears the list. Otherwise the internal array is reallocated only when the
            ' lengths differ, and each structure is then copied by value. Equal lengths reuse the
            ' existing array, which a caller may also hold from the getter.
            If Value Is Nothing Then
                bStKSDetal = Nothing
                Exit Property
            End If

            Dim M As Integer, DodNiv As Integer
            M = UBound(Value)
            If bStKSDetal Is Nothing OrElse Value.Length <> bStKSDetal.Length Then
                ReDim bStKSDetal(M)
            End If
            For DodNiv = 0 To M
                bStKSDetal(DodNiv) = Value(DodNiv)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Marks entries through sp_OznProknizenKasStav on the shared connection. Any exception is
    ''' swallowed and reported only as False.
    ''' </summary>
    Public Shared Function OznaciPrateniFinDok(ByVal Broj_Dok As Integer, ByVal Sifra_Nal As Integer, ByVal P_I As String) As Boolean
        Dim Vrat As Boolean = True
        Dim cmdPom As New SqlClient.SqlCommand

        Try
            With cmdPom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_OznProknizenKasStav"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.ObjVoInt(Broj_Dok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(Sifra_Nal)))
                .Parameters.Add(New SqlClient.SqlParameter("@P_I", P_I))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            Vrat = False
        End Try
        Return Vrat
    End Function

    Public Shared Function SaldoBlag(ByVal wSifNal As String, ByVal wBrNal As String, ByRef wSaldoBlag As Decimal) As Boolean
        Dim Vrat As Boolean = True
        Dim cmdPom As New SqlClient.SqlCommand
        Try
            With cmdPom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Najdi_Saldo_Blag"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(wSifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", Konv.ObjVoInt(wBrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@SaldoDat", SqlDbType.Decimal))
                .Parameters.Item("@SaldoDat").Direction = ParameterDirection.Output
                .Parameters.Item("@SaldoDat").Scale = 4
                .ExecuteNonQuery()
                wSaldoBlag = Konv.ObjVoDec(.Parameters.Item("@SaldoDat").Value)
                Vrat = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Vrat = False
        End Try
        Return Vrat
    End Function
End Class
