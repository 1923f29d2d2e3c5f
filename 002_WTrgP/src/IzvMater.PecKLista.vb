' Builds report preview windows. Each shared method fills one SqlCommand on the shared connection
' cn with a stored procedure name and its filter parameters, then hands that command to a preview
' form (IzvPreglFin or IzvPreglMater) through PostTekRep. Every method sets the form's output mode
' and the command before calling Startuvaj. Only "E" or "G" in EkranPrinter also call Show.
' PecKLista is the only method that runs a procedure itself: it reads customer and date data from
' output parameters, then passes the same command object on to the form.
Imports System.Data.SqlClient

Partial Public Class IzvMater


    Public Shared Sub PecKLista(ByVal EkranPrinter As String, ByVal BrKLista As Integer, ByVal Zgol As Decimal, Optional ByVal BrQualerexLista As String = "")

        Dim NazivFirma As String
        Dim DDVBr As String
        Dim BankaDef As String
        Dim cmdTmp As SqlCommand = New SqlCommand
        Dim DatumKLista As String
        Dim DDvB As String

        Dim FontFirma As System.Drawing.Font
        Dim FontAdresa As System.Drawing.Font
        Dim FontNaslov As System.Drawing.Font
        Dim FontKomp As System.Drawing.Font
        Dim FontKol As System.Drawing.Font
        Dim FontInfoKup As System.Drawing.Font
        Dim FontBroevi As System.Drawing.Font
        Dim FontOpis As System.Drawing.Font
        Dim FrmPrv As IzvPreglFin
        Dim HedRep As String
        Dim ImePecKuDok As String
        Dim KoordFirma As Koordinati
        Dim KoordAdresa As Koordinati
        Dim KoordNaslov As Koordinati
        Dim KoordKomp As Koordinati
        Dim KoordKol As Koordinati
        Dim KoordInfoKup As Koordinati
        Dim KoordBroevi As Koordinati
        Dim KoordOpis As Koordinati
        Dim Kor As String
        Dim NazivKL As String
        Dim OpisPlakj As String
        Dim ImeKup As String
        Dim AdrKup As String
        Dim ZiroKup As String
        Dim ZaklBroj As String
        Dim Posta1 As String
        Dim spNabavkieProdaj As String
        Dim spNamenetoCM As String
        ' CrKLCM and spNamenetoCM are given to the preview form. spNabavkieProdaj is the procedure
        ' this method executes itself.
        Dim CrKLCM As String = "crQualerexLista"
        spNabavkieProdaj = "sp_PresmKamataKomb"
        spNamenetoCM = "sp_PresmKamata"


        ' The title starts as, for example, "KAMATNA LISTA BR. 15" for BrKLista 15. The list date
        ' is appended further down, once the procedure has returned it.
        NazivKL = "KAMATNA LISTA BR. " & BrKLista

        Dim TipObr As String = "LK"
        Dim DatBr As Integer = 0
        Dim DatG As Integer = 0
        Dim Telef As String
        Dim TipOrgE As String
        Dim ZirokupDef As String
        Dim cmd As SqlCommand

        ' Called for document type "LK" with the header, font and coordinate variables. After the
        ' call this method reads only TipOrgE, Telef, ZirokupDef, BankaDef and DDvB. The fonts and
        ' coordinates are not used again here.
        NajdiPodZaDok(TipObr, DatBr, DatG, HedRep, NazivFirma, Kor, ZirokupDef, BankaDef, DDvB, Telef, "", Kor, "", "", "", "", "", FontKol, FontBroevi, FontKomp, FontOpis, FontInfoKup, FontNaslov, FontFirma, FontAdresa, KoordBroevi, KoordInfoKup, KoordOpis, 0, "", "", "", "", "", "", 0, 0, "", KoordFirma, KoordAdresa, KoordNaslov, KoordKomp, "", "", 0, 0, "", KoordKol, "", "", "", TipOrgE, "", "")
        ' For any TipOrgE other than "LK", phone, account, bank and tax number are replaced with
        ' the values from Zemi. Posta1 is assigned only in this branch. When TipOrgE is "LK" it
        ' stays Nothing, which VB string concatenation treats as empty, so ImePecKuDok then begins
        ' with the line break.
        If TipOrgE <> "LK" Then
            Telef = Zemi.Telefon
            ZirokupDef = Zemi.Ziro
            BankaDef = Zemi.Banka
            DDvB = Zemi.DDVBroj
            Posta1 = Zemi.Posta
        End If

        '"" vo dolu
        OpisPlakj = ""
        ImeKup = ""
        AdrKup = ""
        ZiroKup = ""
        ZaklBroj = ""
        DatumKLista = ""

        ' These two strings become the form's header lines. DDVBr is "account  bank", a line
        ' break, then the tax number.
        ImePecKuDok = Posta1 + vbNewLine + Telef
        DDVBr = ZirokupDef + "  " + BankaDef + vbNewLine + DDvB

        '--- Kupuvac          
        cmd = cmdTmp
        cmd.Connection = cn
        cmd.CommandTimeout = TimeOutOgromen()
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Clear()

        cmd.CommandText = spNabavkieProdaj
        ' A list number of 0 is sent as NULL rather than as the number 0.
        If BrKLista = 0 Then
            cmd.Parameters.Add(New SqlParameter("@Broj_KLista", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Broj_KLista", BrKLista))
        End If
        cmd.Parameters.Add(New SqlParameter("@Zgolemuvanje", Zgol))
        ' All text outputs are VarChar with Size 50. SqlClient needs an explicit size on a
        ' variable-length output parameter, and longer values come back cut to 50 characters.
        cmd.Parameters.Add(New SqlParameter("@Sifra_Kup", SqlDbType.VarChar))
        cmd.Parameters("@Sifra_Kup").Size = 50
        cmd.Parameters("@Sifra_Kup").Direction = ParameterDirection.Output
        cmd.Parameters.Add(New SqlParameter("@ImeKup", SqlDbType.VarChar))
        cmd.Parameters("@ImeKup").Size = 50
        cmd.Parameters("@ImeKup").Direction = ParameterDirection.Output

        cmd.Parameters.Add(New SqlParameter("@Adresa", SqlDbType.VarChar))
        cmd.Parameters("@Adresa").Size = 50
        cmd.Parameters("@Adresa").Direction = ParameterDirection.Output
        cmd.Parameters.Add(New SqlParameter("@SMesto", SqlDbType.VarChar))
        cmd.Parameters("@SMesto").Size = 50
        cmd.Parameters("@SMesto").Direction = ParameterDirection.Output

        cmd.Parameters.Add(New SqlParameter("@Posta", SqlDbType.VarChar))
        cmd.Parameters("@Posta").Size = 50
        cmd.Parameters("@Posta").Direction = ParameterDirection.Output
        cmd.Parameters.Add(New SqlParameter("@Ziro", SqlDbType.VarChar))
        cmd.Parameters("@Ziro").Size = 50
        cmd.Parameters("@Ziro").Direction = ParameterDirection.Output
        cmd.Parameters.Add(New SqlParameter("@Banka", SqlDbType.VarChar))
        cmd.Parameters("@Banka").Size = 50
        cmd.Parameters("@Banka").Direction = ParameterDirection.Output
        cmd.Parameters.Add(New SqlParameter("@Danocen", SqlDbType.VarChar))
        cmd.Parameters("@Danocen").Size = 50
        cmd.Parameters("@Danocen").Direction = ParameterDirection.Output
        cmd.Parameters.Add(New SqlParameter("@Telefon", SqlDbType.VarChar))
        cmd.Parameters("@Telefon").Size = 50
        cmd.Parameters("@Telefon").Direction = ParameterDirection.Output

        ' The direction is Output, not InputOutput, so the procedure does not receive Date.Today.
        ' After execution this holds whatever the procedure set, which may be DBNull.
        cmd.Parameters.Add(New SqlParameter("@Datum_Kli", SqlDbType.DateTime))
        cmd.Parameters("@Datum_Kli").Value = Date.Today
        cmd.Parameters("@Datum_Kli").Direction = ParameterDirection.Output
        'treba da vrakjame broj na kamaten list
        cmd.Parameters.Add(New SqlParameter("@BrQualerexLista", IIf(BrQualerexLista = "", DBNull.Value, BrQualerexLista)))
        ' The procedure is run once, only to fill the output parameters; any rows it returns are
        ' not read.
        cmd.ExecuteNonQuery()
        ImeKup = ObjVoStr(cmd.Parameters("@ImeKup").Value)
        ' The address block has three lines: address, then post code and place separated by two
        ' spaces, then phone. With every output empty it is just two line breaks, because ObjVoStr
        ' is applied to each value.
        AdrKup = ObjVoStr(cmd.Parameters("@Adresa").Value) & vbNewLine & ObjVoStr(cmd.Parameters("@Posta").Value) & "  " & ObjVoStr(cmd.Parameters("@SMesto").Value) & vbNewLine & ObjVoStr(cmd.Parameters("@Telefon").Value)
        ZiroKup = ObjVoStr(cmd.Parameters("@Ziro").Value) & vbNewLine & ObjVoStr(cmd.Parameters("@Banka").Value) & vbNewLine & ObjVoStr(cmd.Parameters("@Danocen").Value)
        ' The date is formatted only when the procedure returned one. Otherwise DatumKLista stays
        ' "" and the title ends in four spaces.
        If Not cmd.Parameters("@Datum_Kli").Value Is System.DBNull.Value Then DatumKLista = Format(cmd.Parameters("@Datum_Kli").Value, "dd.MM.yyyy")
        ' This clears only the local alias. cmdTmp still holds the connection, the parameters with
        ' their returned values and CommandText spNabavkieProdaj, and that object is what
        ' PostTekRep receives below.
        cmd = Nothing

        ' The title becomes, for example, "KAMATNA LISTA BR. 15    dd.MM.yyyy".
        NazivKL += "    " & DatumKLista


        FrmPrv = New IzvPreglFin(CrKLCM, spNamenetoCM, NazivKL, ImePecKuDok, DDVBr)
        FrmPrv.Text = NazivKL

        FrmPrv.OutPutNa = EkranPrinter
        FrmPrv.PostTekRep(cmdTmp)

        ' PecKomp receives the customer block built above. OpisPlakj and ZaklBroj are always empty
        ' here, and DDvB is whichever tax number won in the branch above.
        FrmPrv.PecKomp(OpisPlakj, ImeKup, AdrKup, ZiroKup, ZaklBroj, DDvB, String.Empty)
        FrmPrv.Startuvaj()


        ' The window is shown only for "E" or "G". For any other value this method does not call
        ' Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then FrmPrv.Show()
    End Sub

    ''' <summary>
    ''' Builds an analytics report over interest lists, filtered by date range, customer code and
    ''' list-number range. An empty filter string is sent as NULL. Unlike PecKLista, this method
    ''' never executes the command; it only configures it for the form.
    ''' </summary>
    Public Shared Sub AnalKListi(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Kom As String, ByVal BrOd As String, ByVal BrDo As String)
        Dim cmdTmp As SqlCommand = New SqlCommand
        Dim FrmPrv As IzvPreglFin
        Dim HedRep As String
        Dim PodRep As String
        Dim Greska As Greski
        Dim CrKL As String = "crAKListi"
        Dim spNamenetoCM As String
        spNamenetoCM = "sp_Analitika_QualerexListi"


        HedRep = "ANALITIKA NA KAMATNI LISTI"

        ' DateTimeVoDat formats both dates for the subtitle. The number line is added when at
        ' least one bound is given. For example, BrOd "5" and BrDo "" give "broj na kamatna lista
        ' od 5 do ".
        PodRep = "od " & DateTimeVoDat(DatOd) & " do " & DateTimeVoDat(DatDo)
        If BrOd <> "" OrElse BrDo <> "" Then
            PodRep += vbNewLine & "broj na kamatna lista od " + BrOd + " do " + BrDo
        End If
        Dim PodRegP As String

        ' PodRegP gets "code name" only when Kom is not empty and Podigni succeeds. Otherwise it
        ' stays Nothing and is passed to the form like that. Greska is not read afterwards.
        If Kom <> "" Then
            Dim TKup As BazaKomint = New BazaKomint
            If TKup.Podigni(Kom, PodigniOpcii.Postoecki, Greska) Then PodRegP = Kom + " " + TKup.ImeKup
        End If

        Dim cmd As SqlCommand = cmdTmp
        cmd.Connection = cn
        cmd.CommandTimeout = TimeOutOgromen()
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.Clear()

        '--- Uslovi

        cmd.CommandText = spNamenetoCM

        ' Convert.ToDateTime parses with the current culture and throws a FormatException on text
        ' it cannot read, before the form is created.
        If DatOd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Datum_Kli_Od", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Datum_Kli_Od", Convert.ToDateTime(DatOd)))
        End If
        If DatDo = "" Then
            cmd.Parameters.Add(New SqlParameter("@Datum_Kli_Do", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Datum_Kli_Do", Convert.ToDateTime(DatDo)))
        End If
        If Kom = "" Then
            cmd.Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
        End If

        If BrOd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Broj_Od", DBNull.Value))
        Else
            ' The list-number bounds are converted by ObjVoInt, while the dates use
            ' Convert.ToDateTime.
            cmd.Parameters.Add(New SqlParameter("@Broj_Od", ObjVoInt(BrOd)))
        End If

        If BrDo = "" Then
            cmd.Parameters.Add(New SqlParameter("@Broj_Do", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Broj_Do", ObjVoInt(BrDo)))
        End If

        ' Only the alias is dropped. The filled cmdTmp is passed to the form unexecuted.
        cmd = Nothing


        FrmPrv = New IzvPreglFin(CrKL, spNamenetoCM, HedRep, PodRep, PodRegP)
        FrmPrv.Text = HedRep

        FrmPrv.OutPutNa = EkranPrinter
        FrmPrv.PostTekRep(cmdTmp)

        FrmPrv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then FrmPrv.Show()
    End Sub
    ''' <summary>
    ''' Builds an article-level document analysis for Excel output. A document type, organisational
    ''' unit or document-number value must be numeric when given, because Convert.ToInt32 throws
    ''' otherwise. TekstKol, PodRep and PodRegP are never assigned, so the form receives Nothing for
    ''' them.
    ''' </summary>
    Public Shared Sub AnalFakt(ByVal EkranPrinter As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Kom As String)
        Dim cmdTmp As SqlCommand = New SqlCommand
        Dim FrmPrv As IzvPreglMater
        Dim PodRep As String
        Dim PodRegP As String
        Dim TekstKol As String

        Dim CrAFER As String = "crFaktXLS"
        Dim spAnalizaFER As String
        spAnalizaFER = "sp_Anal_MatDok_Art"


        Dim cmd As SqlCommand = cmdTmp
        cmd.Connection = cn
        cmd.CommandTimeout = TimeOutGolem()
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = spAnalizaFER
        ' This is a freshly created command, so no Parameters.Clear is needed before adding.
        If TipDok = "" Then
            cmd.Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
        End If

        If OrgEd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
        End If

        If BrDokOd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
        End If

        If BrDokDo = "" Then
            cmd.Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
        End If

        If DatDokOd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
        End If

        If DatDokDo = "" Then
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
        End If

        If Kom = "" Then
            cmd.Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
        End If

        ' The procedure expects the full parameter list, so every filter this report does not
        ' expose is sent explicitly as NULL. Only @PoKojDatum and @VlIzl get fixed codes.
        cmd.Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Broj_Nal_Od", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Broj_Nal_Do", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@PoKojDatum", "D"))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@VlIzl", "I"))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@MatUsl", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@PecFisc", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Mest", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@NemaKomint", DBNull.Value))
        cmd.Parameters.Add(New SqlParameter("@NemaPatnik", DBNull.Value))
        cmd = Nothing

        FrmPrv = New IzvPreglMater(CrAFER, spAnalizaFER, TekstKol, PodRep, PodRegP)
        FrmPrv.OutPutNa = EkranPrinter
        FrmPrv.PostTekRep(cmdTmp)
        ' The Excel column setting is applied before Startuvaj, in the same order used for the
        ' other form properties.
        FrmPrv.FixniColVoExcel = True
        FrmPrv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then FrmPrv.Show()
    End Sub
    ''' <summary>
    ''' Builds a report per document type over a period, for Excel output. The unit, article range
    ''' and document type are passed as text without conversion. Only the two dates are parsed, and
    ''' a bad date throws a FormatException. Empty strings are sent as NULL.
    ''' </summary>
    Public Shared Sub ProdVoPer(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal DatOd As String, ByVal DatDo As String, ByVal TipDokProd As String)
        Dim cmdTmp As SqlCommand = New SqlCommand
        Dim FrmPrv As IzvPreglMater
        Dim PodRep As String
        Dim PodRegP As String
        Dim TekstKol As String

        Dim CrAFER As String = "crProdPerXLS"
        Dim spAnalizaFER As String
        spAnalizaFER = "sp_Anal_MatDok_PoTipDok"
        ' The three header strings are set to "" so the form gets empty text rather than Nothing.
        ' TekstKol is also used as the window caption.
        TekstKol = ""
        PodRep = ""
        PodRegP = ""

        Dim cmd As SqlCommand = cmdTmp
        cmd.Connection = cn
        cmd.CommandTimeout = TimeOutGolem()
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = spAnalizaFER
        If KoiOE = "" Then
            cmd.Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
        End If

        If ArtikalOd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
        End If

        If ArtikalDo = "" Then
            cmd.Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
        End If

        If DatOd = "" Then
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
        End If

        If DatDo = "" Then
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
        End If

        If TipDokProd = "" Then
            cmd.Parameters.Add(New SqlParameter("@TipDok", DBNull.Value))
        Else
            cmd.Parameters.Add(New SqlParameter("@TipDok", TipDokProd))
        End If

        cmd = Nothing

        FrmPrv = New IzvPreglMater(CrAFER, spAnalizaFER, TekstKol, PodRep, PodRegP)
        FrmPrv.Text = TekstKol
        FrmPrv.OutPutNa = EkranPrinter
        FrmPrv.PostTekRep(cmdTmp)
        FrmPrv.FixniColVoExcel = True
        ' Both Excel settings are set before Startuvaj, alongside the fixed-column flag used by
        ' AnalFakt.
        FrmPrv.FixSirKolExcel = 2500
        FrmPrv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then FrmPrv.Show()
    End Sub

End Class
