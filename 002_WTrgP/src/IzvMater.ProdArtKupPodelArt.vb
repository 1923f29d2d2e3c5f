' These are four shared report launchers in IzvMater. Each one builds a SqlCommand for a stored
' procedure on the shared connection cn and creates an IzvPreglMater report window from a report
' definition name, the procedure name, a title and two header texts. It hands the command to the
' window with PostTekRep, calls Startuvaj, and shows the window only when the output mode is "E"
' or "G". The sales report sends each blank filter as DBNull and looks up names for two extra
' article attributes and two extra customer attributes to put in its headers. The work-order print
' and the shift report first call NajdiPodZaDok for document header data, then attach a Logo
' subreport chosen by the LogID that call returns.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports WTrgP.Baza
Imports WTrgP.TipOwner
Imports WTrgP.Utils
Imports WTrgP.BaznaKomponenta
Imports WTrgP.Sifrarnici
Imports WTrgP.BazStr
Imports WTrgP.DataGridBoolColumn
Imports WTrgP.DBBaza
Imports WTrgP.Konverzija

Partial Public Class IzvMater

    ''' <summary>
    ''' Sales report by article and customer. Every filter arrives as a string, and an empty string
    ''' means the filter is not used, so it becomes DBNull in the procedure call. Numeric codes go
    ''' through ObjVoInt and dates through ObjVoDate before they are sent.
    ''' </summary>
    Public Shared Sub ProdArtKupPodelArt(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, _
                                    ByVal ArtDo As String, ByVal Kup As String, ByVal Grupa As String, _
                                    ByVal Podgr As String, ByVal Lokac As String, _
                                    ByVal TipDokProd As String, ByVal Brand As String, ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, _
                                    ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, ByVal Gradovi As String, _
                                    ByVal Regioni As String, ByVal SifTip As String, _
                                    ByVal Tipkup As String, ByVal SifPat As String, ByVal KomercKako As String, ByVal Nivo As String, _
                                    ByVal APod6 As String, ByVal APod7 As String, _
                                    ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, _
                                    ByVal KPod6 As String, ByVal KPod7 As String)

        Dim MasterCmd As New SqlClient.SqlCommand
        Dim ReportDefinition As String = "crProdArtKupPodArt"
        Dim StorProcName As String = "sp_ProdPoArtKupPodelArt"
        Dim PregledDefinicija As String = "PRODA@BA PO DILERI ZA PERIOD"
        Dim FormulaFields As String = ""
        Dim FormulaFields1 As String = ""
        ' Gre collects any error from each Podigni lookup below. The code only acts on the Boolean
        ' result of each lookup.
        Dim Gre As Greski

        Dim Orientacija As String = "L"

        ' The header text FormulaFields is built as "code, two spaces, name" for attribute 6, then
        ' a CRLF and the same for attribute 7. If only attribute 7 resolves, the text starts with
        ' the CRLF. KoeDrugo selects which attribute list the shared BazaDrugoX class searches.
        If APod6 <> "" Then
            Dim BazaDrugoX1 As New BazaDrugoX
            BazaDrugoX1.KoeDrugo = "6"
            ' When the lookup fails, the code is left out of the header, but it is still sent as a
            ' filter further down as @APod6.
            If BazaDrugoX1.Podigni(APod6, PodigniOpcii.Postoecki, Gre) = True Then
                FormulaFields = APod6 & "  " & BazaDrugoX1.Ime
            End If
        End If
        If APod7 <> "" Then
            Dim BazaDrugoX1 As New BazaDrugoX
            BazaDrugoX1.KoeDrugo = "7"
            If BazaDrugoX1.Podigni(APod7, PodigniOpcii.Postoecki, Gre) = True Then
                FormulaFields = FormulaFields & vbCrLf & APod7 & "  " & BazaDrugoX1.Ime
            End If
        End If
        ' Customer attributes 6 and 7 use two separate lookup classes rather than a selector.
        ' Their text goes into FormulaFields1, the report's second header text.
        If KPod6 <> "" Then
            Dim BazaKDrugo As New BazaKDrugo6
            If BazaKDrugo.Podigni(KPod6, PodigniOpcii.Postoecki, Gre) = True Then
                FormulaFields1 = KPod6 & "  " & BazaKDrugo.Ime
            End If
        End If
        If KPod7 <> "" Then
            Dim BazaKDrugo As New BazaKDrugo7
            If BazaKDrugo.Podigni(KPod7, PodigniOpcii.Postoecki, Gre) = True Then
                FormulaFields1 = FormulaFields1 & vbCrLf & KPod7 & "  " & BazaKDrugo.Ime
            End If
        End If

        ' This report uses TekOpc.TimeOutGolem as its command timeout, while the other three
        ' reports use TekOpc.TimeOutStd.
        With MasterCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StorProcName

            ' IIf is an ordinary function, so both branches are evaluated. ObjVoInt or ObjVoDate
            ' runs even when the input is empty, and its result is then discarded in favour of
            ' DBNull. Each SqlParameter takes its type from whichever value IIf returns.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            ' Text filters such as the organisational-unit list, document type and customer code
            ' are passed through unchanged. Only the code fields further down are converted to
            ' integers.
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))

            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))

            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, ObjVoInt(SifTip))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(Tipkup = "", DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, SifPat)))
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))

            ' Each article bound is checked on its own, so one bound can be DBNull while the other
            ' carries a value.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, ObjVoInt(APod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, ObjVoInt(APod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, ObjVoInt(APod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, ObjVoInt(APod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, ObjVoInt(APod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, ObjVoInt(APod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, ObjVoInt(APod7))))
            ' The Brand filter maps to @Sifra_Drg and ZBrand maps to @Sifra_Drg1. The parameter
            ' names do not follow the argument names, so keep this pairing when editing.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", DBNull.Value, ObjVoInt(ZBrand))))
            ' Group and subgroup are passed as strings, while attribute filters APod and KPod are
            ' converted to integers.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, ObjVoInt(KPod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, ObjVoInt(KPod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, ObjVoInt(KPod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, ObjVoInt(KPod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, ObjVoInt(KPod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod6", IIf(KPod6 = "", DBNull.Value, ObjVoInt(KPod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod7", IIf(KPod7 = "", DBNull.Value, ObjVoInt(KPod7))))


        End With
        ' The two header texts built from the attribute 6 and 7 lookups are passed to the report
        ' constructor here.
        Dim Izvestaj As New IzvPreglMater(ReportDefinition, StorProcName, PregledDefinicija, FormulaFields, FormulaFields1)
        ' Setting ImaFlaOpisi to True makes the report use the filter descriptions, which are
        ' assigned from Opisi after PopolniOpisi runs.
        Izvestaj.ImaFlaOpisi = True
        Dim x As New IzvPreglOpisi
        Dim Opisi() As String
        ' PopolniOpisi takes positional arguments. The empty strings and DaNe.Ne fill slots for
        ' filters this report does not offer, so every value must stay at the position its
        ' signature expects. Opisi is declared without a value and read afterwards, so it relies
        ' on this call to fill it. Attributes 6 and 7 are not passed here because their
        ' descriptions already go through the header texts.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", "", _
        "", ArtOd, ArtDo, Kup, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, _
        "", DaNe.Ne, "", _
        "", DaNe.Ne, Grupa, "", DaNe.Ne, Podgr, Tipkup, DaNe.Ne, "", "", _
        "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, _
        "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, _
        "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", Lokac, DaNe.Ne, _
        Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, Regioni, DaNe.Ne, "", APod1, DaNe.Ne, _
        "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, _
        "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
       "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", Opisi, "", "")


        Izvestaj.FlaOpisi = Opisi
        Izvestaj.Text = PregledDefinicija
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = Orientacija
        ' The command is handed over only after the title, output mode and orientation are set,
        ' and Startuvaj follows. The report therefore starts with all of its settings and its data
        ' command in place.
        Izvestaj.PostTekRep(MasterCmd)

        Izvestaj.Startuvaj()

        ' Only the output modes "E" and "G" open the report window. Any other mode relies on what
        ' Startuvaj does with OutPutNa.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub

    ''' <summary>
    ''' Prints a work order from Sp_RabNal_SuroviniPoSostav with a logo subreport. The header fields
    ''' come from NajdiPodZaDok for document type "RS".
    ''' </summary>
    Public Shared Sub PecRabNOdStaRabNLogo(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal OznakaObr As String, ByVal DaliZatv As String)

        Dim MasterCmd As New SqlClient.SqlCommand
        Dim subcmd As New SqlClient.SqlCommand

        Dim ReportDefinition As String = "crRabN_StaRabN"
        Dim StorProcName As String = "Sp_RabNal_SuroviniPoSostav"

        Dim PregledDefinicija As String = "RABOTEN NALOG BR"
        Dim FormulaFields As String = ""
        Dim PoslednaLinija As String = ""


        Dim Orientacija As String = "P"

        Dim AltKolicDali As String = ""
        Dim BandarolaNazivTest As String = ""
        Dim OznObrRNSur As String
        ' The default designation comes from the TekParam setting "OznObr_RabNSur". It is used
        ' only when the caller passes an empty OznakaObr.
        OznObrRNSur = TekParam.ZemiStr("OznObr_RabNSur").Trim

        Dim OrgEdSer As New BazaOrgEd
        Dim GreskaOrgEd As Greski
        ' BandarolaNazivTest becomes "A" only when the organisational unit is found and its
        ' AltKolicDali is "D". In every other case Prikazi receives an empty string.
        If OrgEdSer.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaOrgEd) = True Then
            AltKolicDali = OrgEdSer.AltKolicDali
            If AltKolicDali = "D" Then BandarolaNazivTest = "A"
        End If
        If OznakaObr = "" Then
            OznakaObr = OznObrRNSur
        End If

        ' NajdiPodZaDok receives type "RS", the organisational unit as an integer and NosilecVal
        ' 0.
        Dim TipNal As String = "RS"
        Dim OrgKomp As Integer = ObjVoInt(OrgEd)
        Dim NosilecVal As Integer = 0


        ' These locals have no initial value, so they depend on NajdiPodZaDok to set them. The
        ' values used afterwards are LogID for the Logo query, FotoLog for FormatSlika, and the RN
        ' names plus NazivRabLice for RNLogo.
        Dim RNImeOE As String
        Dim RNAdresaOE As String
        Dim RNNazivOrgED As String
        Dim RNNazivMestoOrgEd As String
        Dim RNNazivDrg As String
        Dim NazivDrg As String
        Dim RNDatumDok As String
        Dim RNNazivVel As String
        Dim VaucerRN As String
        Dim RNDatOd As String
        Dim RNDatDo As String
        Dim RNShifOrg As String
        Dim RNNazivOrg As String
        Dim RNNazivObj As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim FotoLog, Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7 As Koordinati
        Dim LogID As Integer
        Dim RNShifObj As String
        Dim RNNazivObl As String
        Dim RNNazivRab As String
        Dim BrNaloziZaP As String
        Dim ShifLok As String
        Dim Kolic As String
        Dim TelatID As Integer
        Dim ShemaID As Integer
        Dim NazivRabLice As String
        Dim CenovnikVal1 As String
        Dim Napomena As String
        Dim RepOrgEd As Integer
        Dim DrugID As Integer
        Dim WhereUslovTez As String

        Dim NazivKup As String = ""
        Dim NazivTrgKup As String = ""
        Dim NazivBuyer As String = ""
        Dim MestoKup As String = ""
        Dim MestoTrgKup As String = ""


        Call NajdiPodZaDok(TipNal, OrgKomp, NosilecVal, _
                    RNImeOE, RNAdresaOE, RNNazivOrgED, RNNazivMestoOrgEd, RNNazivDrg, NazivDrg, RNDatumDok, RNNazivVel, _
                    VaucerRN, RNDatOd, RNDatDo, RNShifOrg, RNNazivOrg, RNNazivObj, _
                    Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                    FotoLog, Koord1, Koord2, LogID, _
                    RNShifObj, RNNazivObl, RNNazivRab, BrNaloziZaP, ShifLok, Kolic, TelatID, ShemaID, NazivRabLice, _
                    Koord3, Koord4, Koord5, Koord6, CenovnikVal1, Napomena, RepOrgEd, DrugID, WhereUslovTez, Koord7, _
                    NazivKup, NazivTrgKup, NazivBuyer, MestoKup, MestoTrgKup, "")

        With MasterCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName


            ' All four parameters are always sent, with no DBNull path. @Grupiran is fixed at "N",
            ' and DaliZatv is passed exactly as given.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Grupiran", "N"))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliZatv", DaliZatv))

        End With
        Dim Izvestaj As New IzvPreglMater(ReportDefinition, StorProcName, PregledDefinicija, FormulaFields, PoslednaLinija)
        Izvestaj.Text = PregledDefinicija
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = Orientacija

        ' The data command goes first, then the designation, then Prikazi with the flag worked out
        ' from AltKolicDali.
        Izvestaj.PostTekRep(MasterCmd)
        Izvestaj.OznObr(OznakaObr)
        Izvestaj.Prikazi(BandarolaNazivTest)

        With subcmd
            .Connection = cn
            .CommandTimeout = 50
            ' The Logo query is built by concatenating LogID. Because LogID is an Integer, only
            ' its digits reach the SQL text. If NajdiPodZaDok leaves LogID at 0, the query asks
            ' for LogoID=0. This query uses a fixed 50-second timeout rather than a TekOpc
            ' setting.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, " & _
            "DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina " & _
            "from Logo where LogoID=" & LogID
        End With
        ' The name "Logo" links this command to the subreport of that name in the report
        ' definition.
        Izvestaj.PostSubReport(subcmd, "Logo")


        ' RNLogo receives the order number, the fixed code "S", the header fields from
        ' NajdiPodZaDok, and an empty string in the slot before NazivRabLice.
        Izvestaj.RNLogo(BrNal, "S", RNImeOE, RNAdresaOE, RNNazivOrgED, RNNazivMestoOrgEd, RNNazivDrg, NazivDrg, _
                        RNDatumDok, RNNazivVel, RNDatOd, RNDatDo, RNShifOrg, RNNazivOrg, RNNazivObj, "", NazivRabLice)
        '14 07 2009
        Izvestaj.FormatSlika(FotoLog)
        ' Startuvaj runs after the main command, the subreport and the logo formatting have all
        ' been supplied.
        Izvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub


    ''' <summary>
    ''' Shift report for one work order on one date and shift. It follows the same flow as the
    ''' work-order print, but puts the unit and order text in the first header line and the date and
    ''' shift in the second.
    ''' </summary>
    Public Shared Sub SmenskiIzv(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal OznakaObr As String, ByVal Datum As Date, ByVal Smena As String)

        Dim MasterCmd As New SqlClient.SqlCommand
        Dim subcmd As New SqlClient.SqlCommand

        Dim ReportDefinition As String = "crSmenskiIzv"
        Dim StorProcName As String = "sp_SmenskiIzvestajRNal"

        Dim PregledDefinicija As String = "SMENSKI IZVE[TAJ"
        Dim FormulaFields As String = ""
        Dim PoslednaLinija As String = ""


        Dim Orientacija As String = "L"
        Dim BandarolaNazivTest As String = ""

        Dim ImeOrgED As String = ""


        Dim OznObrSmenski As String

        ' The default designation comes from "OznObr_Smenski" and is used only when OznakaObr is
        ' empty.
        OznObrSmenski = TekParam.ZemiStr("OznObr_Smenski").Trim

        Dim OrgEdSer As New BazaOrgEd
        Dim GreskaOrgEd As Greski
        If OrgEdSer.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaOrgEd) = True Then
            ' If the unit lookup fails, ImeOrgED stays empty, but the order-number part below can
            ' still be appended.
            ImeOrgED = OrgEd & " " & OrgEdSer.ImeOE.Trim
        End If


        ' For example, OrgEd "5" and BrNal "120" add five spaces and "Br.nal: 5/120" after the
        ' unit's code and name.
        If OrgEd <> "" And BrNal <> "" Then
            ImeOrgED = ImeOrgED & "     Br.nal: " & OrgEd & "/" & BrNal
        End If

        ' "Smena: " has seven characters, so PadLeft(15) puts eight spaces before it. This
        ' separates the date returned by ObjVoDate from the shift label.
        PoslednaLinija = "Datum: " & ObjVoDate(Datum) & "Smena: ".PadLeft(15) & Smena

        If OznakaObr = "" Then
            OznakaObr = OznObrSmenski
        End If

        'NAOGANJE NA PODATOCITE ZA DOKUMENTOT
        Dim TipNal As String = "RS"
        Dim OrgKomp As Integer = ObjVoInt(OrgEd)
        Dim NosilecVal As Integer = 0


        Dim RNImeOE As String
        Dim RNAdresaOE As String
        Dim RNNazivOrgED As String
        Dim RNNazivMestoOrgEd As String
        Dim RNNazivDrg As String
        Dim NazivDrg As String
        Dim RNDatumDok As String
        Dim RNNazivVel As String
        Dim VaucerRN As String
        Dim RNDatOd As String
        Dim RNDatDo As String
        Dim RNShifOrg As String
        Dim RNNazivOrg As String
        Dim RNNazivObj As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim FotoLog, Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7 As Koordinati
        Dim LogID As Integer
        Dim RNShifObj As String
        Dim RNNazivObl As String
        Dim RNNazivRab As String
        Dim BrNaloziZaP As String
        Dim ShifLok As String
        Dim Kolic As String
        Dim TelatID As Integer
        Dim ShemaID As Integer
        Dim NazivRabLice As String
        Dim CenovnikVal1 As String
        Dim Napomena As String
        Dim RepOrgEd As Integer
        Dim DrugID As Integer
        Dim WhereUslovTez As String

        Dim NazivKup As String = ""
        Dim NazivTrgKup As String = ""
        Dim NazivBuyer As String = ""
        Dim MestoKup As String = ""
        Dim MestoTrgKup As String = ""

        Call NajdiPodZaDok(TipNal, OrgKomp, NosilecVal, _
                    RNImeOE, RNAdresaOE, RNNazivOrgED, RNNazivMestoOrgEd, RNNazivDrg, NazivDrg, RNDatumDok, RNNazivVel, _
                    VaucerRN, RNDatOd, RNDatDo, RNShifOrg, RNNazivOrg, RNNazivObj, _
                    Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                    FotoLog, Koord1, Koord2, LogID, _
                    RNShifObj, RNNazivObl, RNNazivRab, BrNaloziZaP, ShifLok, Kolic, TelatID, ShemaID, NazivRabLice, _
                    Koord3, Koord4, Koord5, Koord6, CenovnikVal1, Napomena, RepOrgEd, DrugID, WhereUslovTez, Koord7, _
                    NazivKup, NazivTrgKup, NazivBuyer, MestoKup, MestoTrgKup, "")

        With MasterCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName


            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            ' The shift is converted with ObjVoInt, while the date is passed as a Date value
            ' without conversion.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", ObjVoInt(Smena)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum))

        End With
        ' Unlike the work-order print, this report fills both header texts: the unit and order
        ' line, and the date and shift line.
        Dim Izvestaj As New IzvPreglMater(ReportDefinition, StorProcName, PregledDefinicija, ImeOrgED, PoslednaLinija)
        Izvestaj.Text = PregledDefinicija
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = Orientacija

        Izvestaj.PostTekRep(MasterCmd)
        Izvestaj.OznObr(OznakaObr)
        ' BandarolaNazivTest is never changed here, so Prikazi always receives an empty string.
        Izvestaj.Prikazi(BandarolaNazivTest)


        ' This is the same Logo subreport query as in the work-order print, keyed by the LogID
        ' that NajdiPodZaDok returns.
        With subcmd
            .Connection = cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, " & _
            "DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina " & _
            "from Logo where LogoID=" & LogID
        End With
        Izvestaj.PostSubReport(subcmd, "Logo")

        Izvestaj.RNLogo(BrNal, "S", RNImeOE, RNAdresaOE, RNNazivOrgED, RNNazivMestoOrgEd, RNNazivDrg, NazivDrg, _
                        RNDatumDok, RNNazivVel, RNDatOd, RNDatDo, RNShifOrg, RNNazivOrg, RNNazivObj, "", NazivRabLice)
        '14 07 2009
        Izvestaj.FormatSlika(FotoLog)
        ' The report starts only after the command, designation, subreport and logo image are all
        ' set.
        Izvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub

    ''' <summary>
    ''' Production results for one organisational unit over a date range. This report has no
    ''' subreport and no NajdiPodZaDok step, and its headers are the unit name and the period.
    ''' </summary>
    Public Shared Sub OstvVoProizPoBrivalin(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatumOd As Date, ByVal DatumDo As Date)

        Dim MasterCmd As New SqlClient.SqlCommand
        Dim SubCmd As New SqlClient.SqlCommand

        Dim ReportDefinition As String = "crOstvVoProizPoBrivalin"
        Dim StorProcName As String = "sp_OstVoProizPoBrivalin"
        Dim PregledDefinicija As String = "Ostvaruvawe vo Proizvodstvo po Brivalin"
        Dim FormulaFields As String = ""
        Dim PoslednaLinija As String = ""

        Dim StrKomp As String = ""
        Dim ImeOrg As String = ""

        Dim Orientacija As String = "L"

        Dim OrgEdSer As New BazaOrgEd
        Dim GreskaOrgEd As Greski
        If OrgEdSer.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaOrgEd) = True Then
            ImeOrg = OrgEd & " " & OrgEdSer.ImeOE.Trim
        End If

        ' Both dates use dd.MM.yyyy, so the 5th day of month 3 appears as 05.03 followed by the
        ' four-digit year.
        PoslednaLinija = "Datum od " & DatumOd.ToString("dd.MM.yyyy") & " do " & DatumDo.ToString("dd.MM.yyyy")

        With MasterCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StorProcName
            ' The organisational unit is always converted with ObjVoInt and has no DBNull path.
            ' The two dates are passed as Date values.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatumDo))
        End With

        Dim Izvestaj As New IzvPreglMater(ReportDefinition, StorProcName, PregledDefinicija, ImeOrg, PoslednaLinija)
        Izvestaj.Text = PregledDefinicija
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = Orientacija
        ' The command is handed over before Startuvaj, which is the same order used by the other
        ' reports.
        Izvestaj.PostTekRep(MasterCmd)

        Izvestaj.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If

    End Sub

End Class
