' Each shared method here turns a report screen's filter values into a stored-procedure call and a
' report window. It builds a SqlCommand on the connection cn with the timeout TekOpc.TimeOutStd
' and writes caption strings that describe the filters. It then constructs an IzvPreglMatic,
' IzvPreglMater or IzvPreglOpst from the report name, procedure name, title and captions, and sets
' Text, OutPutNa and sometimes Orientacija. The command is handed over with PostTekRep before
' Startuvaj runs, and the window is shown only when EkranPrinter is "E" or "G". Empty filters are
' handled per method, either by leaving the parameter out or by sending DBNull.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Runs sp_SporedbaArtPOsn under the title in Forma. Every filter parameter is always sent,
    ''' with DBNull for empty codes and dates. The code lookups below only shape the caption text,
    ''' never the parameters.
    ''' </summary>
    Public Shared Sub SporedbaArtPOsn(ByVal EkranPrinter As String, _
                                  ByVal Tip As String, _
                                  ByVal OrgEd As String, _
                                  ByVal GrOrg As String, _
                                  ByVal DatumOd As String, _
                                  ByVal DatumDo As String)

        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMatic
        Dim Forma, Opis As String
        Dim Greska As Greski
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crNemaTakov"
        nazivSP = "sp_SporedbaArtPOsn"
        Forma = "PREGLED NA ARTIKLI PRODADENI SO DRUG DDV%"

        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        ' Only the exact value "R" picks the restaurant caption. Any other Tip, including an empty
        ' one, gets the shop caption, and Tip itself is passed unchanged to @Tip.
        If Tip = "R" Then
            OpisTipRestOdp = "Artikli vo restoran"
        Else
            OpisTipRestOdp = "Artikli vo prodavnica"
        End If

        ' The org unit's name is appended only when Podigni returns True. A code that is not found
        ' still reaches the procedure through @Sifra_Oe but adds no caption line. Example: Tip "P"
        ' with OrgEd "12" found gives "Artikli vo prodavnica", a line break, then "Org.ed.: 12"
        ' followed by the loaded ImeOE.
        If OrgEd <> "" Then
            Dim BazOrgEd As New BazaOrgEd
            If BazOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                OpisTipRestOdp &= vbCrLf & "Org.ed.: " & OrgEd & " " & BazOrgEd.ImeOE
            End If
        End If

        ' Same pattern for the org-unit group. Each successful lookup appends its own CrLf line,
        ' so two found filters give a three-line caption.
        If GrOrg <> "" Then
            Dim BazGrOrg As New BazaGrOrg
            If BazGrOrg.Podigni(GrOrg, PodigniOpcii.Postoecki, Greska) Then
                OpisTipRestOdp &= vbCrLf & "Grupa org.ed.: " & GrOrg & " " & BazGrOrg.ImeGrOrg
            End If
        End If

        Dim SelDatumOdp As String = ""

        ' The date caption is built only when DatumOd is non-empty, but it also converts DatumDo,
        ' so both are read whenever a start date is given.
        If DatumOd <> "" Then
            SelDatumOdp = "Datum od " & Konv.TxtVoDate(DatumOd).ToString("dd.MM.yyy") & " do " & _
                          Konv.TxtVoDate(DatumDo).ToString("dd.MM.yyy")
        End If

        With SqlCmd
            ' cn is the connection every command in this class uses. It is not opened or disposed
            ' here; the report object receives the whole command through PostTekRep.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Tip", Tip))
            ' IIf returns Object, so the parameter gets a boxed value and SqlClient infers its
            ' type from it. An empty code becomes an explicit NULL rather than an empty string.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, OrgEd)))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(GrOrg = "", DBNull.Value, GrOrg)))
            ' IIf evaluates both branches, so Konv.ObjVoDate is called even when the text is
            ' empty; only the chosen result is sent.
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatumOd = "", DBNull.Value, Konv.ObjVoDate(DatumOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatumDo = "", DBNull.Value, Konv.ObjVoDate(DatumDo))))

        End With

        ' Here the date caption SelDatumOdp is the fifth constructor argument, and the
        ' restaurant/shop and lookup text is the fourth.
        Rep = New IzvPreglMatic(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelDatumOdp)

        Rep.Text = Forma
        Rep.OutPutNa = EkranPrinter

        ' PostTekRep comes before Startuvaj so that the report already holds the command when it
        ' starts. Every method below keeps the same order.
        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        ' For any other EkranPrinter value, Startuvaj still runs but the window is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub
    Public Shared Sub PreglZalPoNarac(ByVal EkranPrinter As String, _
                                      ByVal Sifra_OE As String, _
                                      ByVal Naracki As String)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMatic
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crZalPoNarac"
        nazivSP = "sp_ZalihaOEPoNaracki"
        Forma = "IZVE[TAJ ZA ZALIHA PO NARA^KI"

        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        OpisTipRestOdp = "Zaliha vo Org.Ed. " & Sifra_OE

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
            .Parameters.Add(New SqlParameter("@Naracki", Naracki))

        End With

        ' SelRestOdp is still empty here, so this report gets a blank fifth caption.
        Rep = New IzvPreglMatic(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    Public Shared Sub KnigaNaRestoran(ByVal EkranPrinter As String, _
                                   ByVal OrgEd As String, _
                                   ByVal datumOd As Date, _
                                   ByVal datumDo As Date)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMatic
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crKnigaNaRestoran"
        nazivSP = "sp_KnigaRestoran_BH"
        Forma = "KNIGA NA RESTORAN"

        Dim Orientacija As String = "P"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        SelRestOdp = "Datum od " & datumOd.ToString("dd.MM.yyyy") & " do " & datumDo.ToString("dd.MM.yyyy")

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            If OrgEd <> String.Empty Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            .Parameters.Add(New SqlParameter("@Datum_Od", datumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", datumDo))
        End With

        Rep = New IzvPreglMatic(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        ' Orientacija is set before the command is posted. "P" is used here and in most methods
        ' below; only PreglSSCC passes "L".
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Same parameter shape as KnigaNaRestoran, but it runs sp_AnalizaLOT through IzvPreglMater.
    ''' The date range goes to the fifth caption and the fourth stays empty.
    ''' </summary>
    Public Shared Sub PodgAnalizaLot(ByVal EkranPrinter As String, _
                                     ByVal OrgEd As String, _
                                     ByVal datumOd As Date, _
                                     ByVal datumDo As Date)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crNemaTakov"
        nazivSP = "sp_AnalizaLOT"
        Forma = "Analiza na lot"

        Dim Orientacija As String = "P"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        SelRestOdp = "Datum od " & datumOd.ToString("dd.MM.yyyy") & " do " & datumDo.ToString("dd.MM.yyyy")

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            If OrgEd <> String.Empty Then .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            .Parameters.Add(New SqlParameter("@Datum_Od", datumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", datumDo))
        End With

        Rep = New IzvPreglMater(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub


    ''' <summary>
    ''' Four conditions decide which parameters exist at all. An empty Sifra_OE, SiteDatumi set to
    ''' True, Upotreben set to True or an empty Korisnik each leave their parameter out of the call
    ''' instead of sending NULL.
    ''' </summary>
    Public Shared Sub PreglSSCC(ByVal EkranPrinter As String, _
                                ByVal Sifra_OE As String, _
                                ByVal Datum_Od As Date, _
                                ByVal Datum_Do As Date, _
                                ByVal SiteDatumi As Boolean, _
                                ByVal Upotreben As Boolean, _
                                ByVal Korisnik As String)

        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crPreglSSCC"
        nazivSP = "sp_PreglSSCC"
        Forma = "PREGLED NA SSCC"

        Dim Orientacija As String = "L"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        ' The caption always shows the date range, including when SiteDatumi is True and the dates
        ' are not sent to the procedure.
        SelRestOdp = "Datum od " & Datum_Od.ToString("dd.MM.yyyy") & " do " & Datum_Do.ToString("dd.MM.yyyy")
        If Sifra_OE <> "" Then
            OpisTipRestOdp = "Za Org.Ed: " & Sifra_OE
        End If

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP

            If Sifra_OE <> String.Empty Then .Parameters.Add(New SqlParameter("@Sifra_Oe", Sifra_OE))
            ' Both dates are dropped or sent together; one is never sent without the other.
            If Not SiteDatumi Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
                .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            End If
            ' Only the False case sends a value, the literal "N"; True sends nothing for
            ' @Upotreben. Example: Upotreben False with Korisnik empty gives @Upotreben = "N" and
            ' no @DodadenOd.
            If Not Upotreben Then .Parameters.Add(New SqlParameter("@Upotreben", "N"))
            If Korisnik <> String.Empty Then .Parameters.Add(New SqlParameter("@DodadenOd", Korisnik))
        End With

        Rep = New IzvPreglMater(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' All five parameters are always present. OrgEd is converted to an integer when given,
    ''' KoiOrgEd and KoiTipDok go as text, and any empty one becomes DBNull.
    ''' </summary>
    Public Shared Sub IzvProdKomLorraTro(ByVal EkranPrinter As String, _
                                    ByVal OrgEd As String, _
                                    ByVal datumOd As Date, _
                                    ByVal datumDo As Date, _
                                    ByVal KoiOrgEd As String, _
                                    ByVal KoiTipDok As String)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crNemaTakov"
        nazivSP = "sp_ProdPo_Komint_LorraTro"
        Forma = "Prodazba po komintenti"

        Dim Orientacija As String = "P"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        SelRestOdp = "Datum od " & datumOd.ToString("dd.MM.yyyy") & " do " & datumDo.ToString("dd.MM.yyyy")

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            ' IIf evaluates both branches, so Konv.ObjVoInt runs on OrgEd even when it is empty;
            ' its result is used only for non-empty input.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = String.Empty, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOrgEd = String.Empty, DBNull.Value, KoiOrgEd)))
            .Parameters.Add(New SqlParameter("@Datum_Od", datumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", datumDo))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(KoiTipDok = String.Empty, DBNull.Value, KoiTipDok)))
        End With

        Rep = New IzvPreglMater(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    Public Shared Sub IzvAnalPoRabNal(ByVal EkranPrinter As String, _
                                      ByVal Sifra_OE_Tros As String, _
                                      ByVal Sifra_OE_Pvo As String, _
                                      ByVal Sifra_Dok_Tros As String, _
                                      ByVal Sifra_Dok_Pvo As String, _
                                      ByVal Datum_Od As Date, _
                                      ByVal Datum_Do As Date, _
                                      ByVal Sifra_art As String, _
                                      ByVal BrojRabN_Od As String, _
                                      ByVal BrojRabN_Do As String, _
                                      ByVal KolicKg As String)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crNemaTakov"
        nazivSP = "sp_PreglRabNaloziRand"
        Forma = "ANALITIKA NA PROIZVODSTVO PO RABOTEN NALOG"

        Dim Orientacija As String = "P"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        ' Unlike most methods here, the date range goes into the fourth constructor argument and
        ' the org-unit labels into the fifth.
        OpisTipRestOdp = "Datum od " & Datum_Od.ToString("dd.MM.yyyy") & " do " & Datum_Do.ToString("dd.MM.yyyy")

        ' Both labels are looked up in modPrv.resTek by key. The caption reads "label: code", six
        ' spaces, then "label: code".
        SelRestOdp = modPrv.resTek.GetStrRob("p-orged_tros") & ": " & Sifra_OE_Tros & _
                     "      " & modPrv.resTek.GetStrRob("p-orged_proiz") & ": " & Sifra_OE_Pvo

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            .Parameters.Add(New SqlParameter("@Sifra_OE_Tros", Konv.ObjVoInt(Sifra_OE_Tros)))
            .Parameters.Add(New SqlParameter("@Sifra_OE_Pvo", Konv.ObjVoInt(Sifra_OE_Pvo)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Tros", Sifra_Dok_Tros))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Pvo", Sifra_Dok_Pvo))
            .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            ' The From number is trimmed only for the test; the untrimmed text is what gets sent.
            If BrojRabN_Od.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@BrojRabN_Od", BrojRabN_Od))
            Else
                .Parameters.Add(New SqlParameter("@BrojRabN_Od", System.DBNull.Value))
            End If
            ' An empty To copies the From value, so a single number selects one order. Example:
            ' From "15" with To "" sends 15 and 15, both empty send NULL and NULL, and From empty
            ' with To "20" sends NULL and "20".
            If BrojRabN_Do.Trim = "" Then
                If BrojRabN_Od.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@BrojRabN_Do", BrojRabN_Od))
                Else
                    .Parameters.Add(New SqlParameter("@BrojRabN_Do", System.DBNull.Value))
                End If
            Else
                .Parameters.Add(New SqlParameter("@BrojRabN_Do", BrojRabN_Do))
            End If
            ' A blank article code is left out of the call rather than sent as NULL.
            If Sifra_art.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art", Sifra_art))

            ' Only KolicKg = "D" omits @EdMera. Any other value, including an empty one, sends an
            ' empty string for it.
            If KolicKg <> "D" Then .Parameters.Add(New SqlParameter("@EdMera", ""))

        End With

        Rep = New IzvPreglMater(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' The two group values, the dates and ProizSur are always sent. The org-unit code goes only
    ''' when non-blank, and document type and subgroup are sent as NULL when empty.
    ''' </summary>
    Public Shared Sub IzvPredProizv(ByVal EkranPrinter As String, _
                                    ByVal GrupaZal As String, _
                                    ByVal GrupaProd As String, _
                                    ByVal Datum_Od As Date, _
                                    ByVal Datum_Do As Date, _
                                    ByVal ProizSur As String, _
                                    ByVal Sifra_OeSur As String, _
                                    ByVal TipDokProd As String, _
                                    ByVal Podgr As String)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crPredProizv"
        nazivSP = "sp_PredProiz"
        Forma = "PREDLOG ARTIKLI ZA PROIZVEDUVAWE"

        Dim Orientacija As String = "P"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        OpisTipRestOdp = "Datum od " & Datum_Od.ToString("dd.MM.yyyy") & " do " & Datum_Do.ToString("dd.MM.yyyy")

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@GrupaZal", GrupaZal))
            .Parameters.Add(New SqlParameter("@GrupaProd", GrupaProd))
            .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            .Parameters.Add(New SqlParameter("@ProizSur", ProizSur))
            ' Blank is tested after trimming here, but TipDokProd and Podgr below are compared
            ' without Trim, so a value made of spaces is sent as is.
            If Sifra_OeSur.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OeSur", Konv.ObjVoInt(Sifra_OeSur)))
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If
        End With

        Rep = New IzvPreglMater(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(SqlCmd)
        ' This is the only method that calls Stavki. It receives the same ProizSur that was sent
        ' to @ProizSur, and it runs after PostTekRep and before Startuvaj.
        Rep.Stavki(ProizSur)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Both inputs go raw into the two captions and as integers into the procedure, with no
    ''' empty-value handling.
    ''' </summary>
    Public Shared Sub IzvRabNalPoFazi(ByVal EkranPrinter As String, _
                                      ByVal Sifra_OE As String, _
                                      ByVal BrojRabN As String)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater
        Dim Forma, Opis As String
        Dim nazivCrRP, nazivSP As String
        nazivCrRP = "crRabNalPoFazi"
        nazivSP = "sp_PreglRabNalPoFazi"
        Forma = "PREGLED NA RABOTEN NALOG PO FAZI"

        Dim Orientacija As String = "P"
        Dim OpisTipRestOdp As String = ""
        Dim SelRestOdp As String = ""

        OpisTipRestOdp = Sifra_OE
        SelRestOdp = BrojRabN

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
            .Parameters.Add(New SqlParameter("@BrojRabN", Konv.ObjVoInt(BrojRabN)))

        End With

        Rep = New IzvPreglMater(nazivCrRP, nazivSP, Forma, OpisTipRestOdp, SelRestOdp)

        Rep.Text = Forma
        Rep.Orientacija = Orientacija
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub
    ''' <summary>
    ''' Uses the IzvPreglOpst viewer with blank captions and no orientation. Every filter is sent,
    ''' with NULL for each empty one.
    ''' </summary>
    Public Shared Sub PreglRabNalPPFazi(ByVal EkranPrinter As String, ByVal Orged As String, ByVal BrRabNal As String, ByVal Proces As String, ByVal Faza As String, ByVal Artikal As String)

        Dim SqlCmd As New SqlCommand
        Dim Rep As IzvPreglOpst
        Dim nazivCrRP, nazivSP, naslovRep As String
        nazivCrRP = "crNemaTakov"
        nazivSP = "sp_Pregl_RabNalPPFazi"
        naslovRep = "PREGLED PROIZ. FAZI PO RABOTEN NALOG"

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = nazivSP
            ' Each Add call takes a name and the Object returned by IIf as the parameter's value.
            .Parameters.Add("@Sifra_OE", IIf(Orged = String.Empty, DBNull.Value, Orged))
            ' The work order number is tested through Konv.ObjVoInt, but the original string is
            ' what gets sent. Any value that converts to 0 sends NULL; otherwise, for example,
            ' "125" is sent as the text "125".
            .Parameters.Add("@Broj_rabN", IIf(Konv.ObjVoInt(BrRabNal) = 0, DBNull.Value, BrRabNal))
            .Parameters.Add("@Sifra_PProces", IIf(Proces = String.Empty, DBNull.Value, Proces))
            .Parameters.Add("@Sifra_PFaza", IIf(Faza = String.Empty, DBNull.Value, Faza))
            .Parameters.Add("@Sifra_art", IIf(Artikal = String.Empty, DBNull.Value, Artikal))
        End With


        Rep = New IzvPreglOpst(nazivCrRP, nazivSP, naslovRep, "", "")
        Rep.Text = naslovRep
        Rep.OutPutNa = EkranPrinter

        Rep.PostTekRep(SqlCmd)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub

End Class
