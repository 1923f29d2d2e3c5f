' Builds three financial reports, each in the same order of steps. It turns the caller's filter
' strings into header text, then fills a stored-procedure SqlCommand on the shared connection cn
' with one parameter per filter, sending DBNull for empty filters. It then creates an IzvPreglFin
' form, gives it the command through PostTekRep, calls one setup method specific to that report,
' and calls Startuvaj. Names of org units, partners, levels, divisions and org groups come from
' Podigni with PodigniOpcii.Postoecki, and when a lookup fails its header line is simply left out.
' Parameter names must match the procedure signatures copied into the comments.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Partial Public Class IzvFin
	
    'Prikaz na analiza za kompenzacija
    Public Shared Sub AnalZaKompenz(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatKup As String, ByVal DatDob As String, ByVal KomOd As String, ByVal KomDo As String, ByVal Nivo As String, ByVal Gradovi As String, ByVal Regioni As String, ByVal KtaKup As String, ByVal KtaDob As String, ByVal Podr As Podreduvanje, ByVal DatDokKupOd As String, ByVal DatDokKupDo As String, ByVal SoSaldoKupDob As DaNe)
        ' Puts the org-unit, partner-range and level filters in Uslov, the cutoff dates and
        ' city/region lists in Podnaslov, and the buyer and supplier account texts in KtaKupTxt
        ' and KtaDobTxt. It then prepares sp_AnalZaKompez with the standard timeout. Empty string
        ' filters become DBNull, so the procedure's own null defaults apply to them.
        Dim Uslov As String
        Dim Cmd As New SqlClient.SqlCommand
        Dim CmdBrKom As New SqlClient.SqlCommand
        Dim frm As IzvPreglFin
        Dim Podnaslov, Naslov As String
        Dim KtaKupTxt, KtaDobTxt As String
        Dim Msg As Greski
        Dim ProcProc As String
        ' Rpt names the report layout, and ProcProc is used both as the command text and as a
        ' constructor argument of the form.
        Dim Rpt As String = "crAnalZaKompenz"
        ProcProc = "sp_AnalZaKompez"
        Naslov = "DOSPEANI POBARUVAWA I OBVRSKI ZA KOMPENZACIJA"
        Podnaslov = ""
        Uslov = ""
        ''''''''''''''''''''''''''''''''''''''''''''''
        'OrgEd => Sifra od org.ed. za 1 komintent
        'KomOd => Sifra od komintent 
        'KomDo => Sifra do komintent
        'Nivo => Bilansna smetka
        ''''''''''''''''''''''''''''''''''''''''''''''
        Dim Pod As String = "S"
        ' SoSaldoKupDobStr starts as "D", the same default the procedure declares, and becomes "N"
        ' only when SoSaldoKupDob is DaNe.Ne.
        Dim SoSaldoKupDobStr As String = "D"
        ' Pod is the sort code handed to AZKompenz: PoIme gives "A", PoGrad gives "G", PoLokacija
        ' gives "R", and any other Podreduvanje value keeps the initial "S".
        If Podr = Podreduvanje.PoIme Then
            Pod = "A"
        ElseIf Podr = Podreduvanje.PoGrad Then
            Pod = "G"
        ElseIf Podr = Podreduvanje.PoLokacija Then
            Pod = "R"
        End If
        If SoSaldoKupDob = DaNe.Ne Then SoSaldoKupDobStr = "N"
        ''''''''''''''''''''''''''''''''''''''''''''''''
        'formiranje podnaslov za prehodni i tekovni rep
        Podnaslov = "Datum na dospevawe do (kupuva~i): " & Konv.TxtVoDate(DatKup) & Chr(13) & Chr(10)
        Podnaslov = Podnaslov & "Datum na dokument do (dobavuva~i): " & Konv.TxtVoDate(DatDob) & Chr(13) & Chr(10)
        ' When TekParam.Drzava is "BH", both date lines are rebuilt from the start in the other
        ' wording, so they replace the earlier text instead of being added to it.
        If TekParam.Drzava = "BH" Then
            Podnaslov = "Datum dospjela do (kupca): " & Konv.TxtVoDate(DatKup) & Chr(13) & Chr(10)
            Podnaslov = Podnaslov & "Datum dokument do (dobavlja~a): " & Konv.TxtVoDate(DatDob) & Chr(13) & Chr(10)
        End If

        ' Cities and regions are added only when non-empty. The regions line gets no line break
        ' because it is the last line of the subtitle.
        If Not Gradovi = "" Then Podnaslov = Podnaslov & "Gradovi: " & Gradovi & Chr(13) & Chr(10)
        If Not Regioni = "" Then Podnaslov = Podnaslov & "Regioni: " & Regioni

        ' The buyer document-date range line is built only when the start date is given, and in
        ' that case the end date is formatted alongside it. The buyer account list follows it in
        ' the same text.
        If Not DatDokKupOd = "" Then KtaKupTxt = "Datum na dokument od (kupuva~i): " & Konv.TxtVoDate(DatDokKupOd) & " do " & Konv.TxtVoDate(DatDokKupDo) & Chr(13) & Chr(10)
        If Not KtaKup.Trim = "" Then KtaKupTxt = KtaKupTxt & "Konta kupuva~: " & KtaKup

        ' Both account filters are checked after Trim here, so whitespace-only input adds no
        ' header text. The parameter checks further down compare the untrimmed values.
        If Not KtaDob.Trim = "" Then KtaDobTxt = "Konta dobavuva~: " & KtaDob


        ' Uslov collects the org unit, the partner range and the level in that order. For example,
        ' KomOd "000123" and KomDo "000456" give "Kominent od: 000123 <name> do: 000456 <name>" on
        ' one line, followed by CR LF.
        If Not OrgEd = "" Then
            Dim org As New BazaOrgEd
            If org.Podigni(OrgEd, PodigniOpcii.Postoecki, Msg) Then
                Uslov = "Org. ed.: " & OrgEd & " " & org.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        If Not KomOd = "" Then
            Dim kom As New BazaKomint
            If kom.Podigni(KomOd, PodigniOpcii.Postoecki, Msg) Then
                Uslov = Uslov & "Kominent od: " & KomOd & " " & kom.ImeKup
            End If
        End If

        If Not KomDo = "" Then
            Dim kom As New BazaKomint
            If kom.Podigni(KomDo, PodigniOpcii.Postoecki, Msg) Then
                Uslov = Uslov & " do: " & KomDo & " " & kom.ImeKup & Chr(13) & Chr(10)
            End If
        End If

        ' The level code and its name are added without a line break, because this is the last
        ' item in Uslov.
        If Not Nivo = "" Then
            Dim niv As New BazaNivo
            If niv.Podigni(Nivo, PodigniOpcii.Postoecki, Msg) Then
                Uslov = Uslov & Nivo & " " & niv.ImeNivo
            End If
        End If
        'Proverka na TimeOut-ot
        With Cmd
            ' Uses the shared connection cn and the standard timeout, while the other two reports
            ' in this class use TekOpc.TimeOutGolem.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcProc
            '@Sifra_OE as char(5),@Datum_DoKup as datetime,@Datum_DoDob as datetime,
            '@Dat_Dok_Kup_Od as datetime=null,@Dat_Dok_Kup_Do  as datetime=null,
            '@Sifra_Kup_Od as char(6)=null,@Sifra_Kup_Do  as char(6)=null,
            '@Sifra_Nivo as char(7)=null,@Koi_Gradovi as varchar(255)=null,@Koi_Regioni as varchar(255)=null,
            '@KoiKtaKup as varchar(255)=null,@KoiKtaDob as varchar(255)=null,@SoSaldoKupDob varchar(1)="D"
            If OrgEd = "" Then
                ' The org-unit code is sent as a number through Konv.ObjVoInt, and only when it is
                ' non-empty.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            ' Both cutoff dates are always sent without a check for empty, so the caller must
            ' supply them.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_DoKup", Konv.ObjVoDate(DatKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_DoDob", Konv.ObjVoDate(DatDob)))
            If DatDokKupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Kup_Od", Konv.ObjVoDate(DatDokKupOd)))
            End If
            If DatDokKupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Kup_Do", Konv.ObjVoDate(DatDokKupDo)))
            End If
            If KomOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KomOd))
            End If
            If KomDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomDo))
            End If
            If Nivo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            End If
            If Gradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", Gradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If
            ' Each list filter is passed as the raw comma-free or delimited string the caller
            ' built; the procedure does the splitting and matching.
            If KtaKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKtaKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKtaKup", KtaKup))
            End If
            If KtaDob = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKtaDob", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKtaDob", KtaDob))
            End If
            ' This flag is always sent, so the procedure's default for it never applies.
            .Parameters.Add(New SqlClient.SqlParameter("@SoSaldoKupDob", SoSaldoKupDobStr))
        End With
        'kreiranje na formata
        frm = New IzvPreglFin(Rpt, ProcProc, Naslov, Podnaslov, Uslov)
        ' The form gets the prepared command through PostTekRep and the two account texts plus the
        ' sort code through AZKompenz, and only then is Startuvaj called. This method never
        ' executes the command itself.
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        frm.PostTekRep(Cmd)
        frm.AZKompenz(KtaKupTxt, KtaDobTxt, Pod)
        frm.Startuvaj()
        ' For output targets other than "E" or "G", the form is created and started but not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frm.Show()


    End Sub

    Public Shared Sub IzvNaplata(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Proc As String, ByVal Divizija As String, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, ByVal KontraPod2 As DaNe, ByVal Pod3 As String, ByVal KontraPod3 As DaNe, ByVal Pod4 As String, ByVal KontraPod4 As DaNe, ByVal Pod5 As String, ByVal KontraPod5 As DaNe, ByVal Pod6 As String, ByVal KontraPod6 As DaNe, ByVal Pod7 As String, ByVal KontraPod7 As DaNe, ByVal GrKup As String, ByVal GrArt As String)
        ' Builds the collection report from sp_IzvZaTrosPatnik with the long timeout. Seven
        ' partner-code slots, Pod1 to Pod7, are each paired with a Da/Ne flag, and a percentage
        ' value goes to the form separately.
        Dim Uslov As String
        Dim Cmd As New SqlClient.SqlCommand
        Dim frm As IzvPreglFin
        Dim StrKF1, StrKF2, StrKF3, StrKF4, StrKF5, StrKF6, StrKF7, Podnaslov, Naslov As String
        Dim Msg As Greski
        Dim ProcName As String
        Dim Rpt As String = "crIzvNaplata"
        ProcName = "sp_IzvZaTrosPatnik"
        Naslov = "IZVE[TAJ ZA NAPLATA"
        Uslov = ""
        Podnaslov = ""
        ' Each flag string starts empty and becomes "D" only for DaNe.Da. A DaNe.Ne flag therefore
        ' reaches the procedure as DBNull rather than "N".
        StrKF1 = ""
        StrKF2 = ""
        StrKF3 = ""
        StrKF4 = ""
        StrKF5 = ""
        StrKF6 = ""
        StrKF7 = ""

        If KontraPod1 = DaNe.Da Then StrKF1 = "D"
        If KontraPod2 = DaNe.Da Then StrKF2 = "D"
        If KontraPod3 = DaNe.Da Then StrKF3 = "D"
        If KontraPod4 = DaNe.Da Then StrKF4 = "D"
        If KontraPod5 = DaNe.Da Then StrKF5 = "D"
        If KontraPod6 = DaNe.Da Then StrKF6 = "D"
        If KontraPod7 = DaNe.Da Then StrKF7 = "D"

        ''''''''''''''''''''''''''''''''''''''''''''''''
        If Not SifOrgEd = "" Then
            Dim org As New BazaOrgEd
            If org.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Msg) Then
                Podnaslov = "Org.ed.: " & SifOrgEd & " " & org.ImeOE
            End If
        End If
        If Not KoiOE = "" Then
            Podnaslov = "Org. ed.: " & KoiOE
        End If
        If Not Divizija = "" Then
            Dim div As New BazaDivizii
            If div.Podigni(Divizija, PodigniOpcii.Postoecki, Msg) Then
                Podnaslov = Podnaslov & Chr(13) & Chr(10) & Divizija & " " & div.Ime

            End If
        End If
        ' The date line is built when either bound is present. The other bound still goes through
        ' Konv.DateTimeVoDat even when it is empty.
        If Not DatOd = "" OrElse Not DatDo = "" Then Uslov = "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & Chr(13) & Chr(10)
        If Not Proc = "" Then Uslov = Uslov & "procent " & Proc & " %"

        ' Each group list is added with a leading CR LF. When it is the first item in Uslov, for
        ' example when only GrKup is set, the Trim at the form constructor removes that leading
        ' break.
        If Not GrKup = "" Then Uslov = Uslov & Chr(13) & Chr(10) & "Grupi na Komintenti-Objekti: " & GrKup
        If Not GrArt = "" Then Uslov = Uslov & Chr(13) & Chr(10) & "Grupi na Artikli: " & GrArt
        'Proverka na TimeOut-ot
        With Cmd
            .Connection = cn
            ' Uses the long timeout, because this report is run with the larger TimeOutGolem
            ' setting rather than TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            '	(@Datum_Dok_Od  as datetime=NULL,@Datum_Dok_Do  as datetime=NULL,
            '	@Sifra_OE as Smallint=NULL,@Koi_OE varchar(255)=NULL, @Sifra_Div smallint=Null,
            '	@Sifra_1K varchar(6)=null, @Sifra_2K varchar(6)=null,
            '	@Sifra_3K varchar(6)=null, @Sifra_4K varchar(6)=null,
            '	@Sifra_5K varchar(6)=null, @Sifra_6K varchar(6)=null,
            '	@Sifra_7K varchar(6)=null,
            '	@KFPod1 varchar(1)=Null, @KFPod2 varchar(1)=Null, @KFPod3 varchar(1)=Null,
            '	@KFPod4 varchar(1)=Null, @KFPod5 varchar(1)=Null, @KFPod6 varchar(1)=Null,
            '	@KFPod7 varchar(1)=Null, @GrKup nvarchar(50)=null,@GrArt varchar(50)=Null)
            If DatOd = "" Then
                ' Dates here are parsed with Convert.ToDateTime, which uses the current culture
                ' and throws FormatException on text it cannot parse, instead of the Konv helpers
                ' used in AnalZaKompenz.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' A non-numeric SifOrgEd makes Convert.ToInt32 throw before the form is created.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If

            ' The list of org units in KoiOE is sent independently of @Sifra_OE, so both may reach
            ' the procedure together.
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
            End If
            ' The division and all seven partner codes are converted through Konv.ObjVoInt, so
            ' they are sent as numbers and not as the original text.
            If Not Divizija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
            End If
            If Not Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_1K", Konv.ObjVoInt(Pod1)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_1K", DBNull.Value))
            End If
            If Not Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_2K", Konv.ObjVoInt(Pod2)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_2K", DBNull.Value))
            End If
            If Not Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_3K", Konv.ObjVoInt(Pod3)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_3K", DBNull.Value))
            End If
            If Not Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_4K", Konv.ObjVoInt(Pod4)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_4K", DBNull.Value))
            End If
            If Not Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_5K", Konv.ObjVoInt(Pod5)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_5K", DBNull.Value))
            End If
            If Not Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_6K", Konv.ObjVoInt(Pod6)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_6K", DBNull.Value))
            End If
            If Not Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_7K", Konv.ObjVoInt(Pod7)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_7K", DBNull.Value))
            End If
            ' The seven flag parameters follow the same pattern in the same slot order as the
            ' codes, so flag N belongs to @Sifra_NK.
            If StrKF1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", StrKF1))
            End If
            If StrKF2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", StrKF2))
            End If
            If StrKF3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", StrKF3))
            End If
            If StrKF4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", StrKF4))
            End If
            If StrKF5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", StrKF5))
            End If
            If StrKF6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", StrKF6))
            End If
            If StrKF7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", StrKF7))
            End If

            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If

            If GrArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If
        End With
        'kreiranje na formata
        frm = New IzvPreglFin(Rpt, ProcName, Naslov, Podnaslov.Trim, Uslov.Trim)
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        frm.PostTekRep(Cmd)
        ' The percentage is handed to the form as an integer through IzvZaNaplata, before
        ' Startuvaj, and is not a procedure parameter.
        frm.IzvZaNaplata(Konv.ObjVoInt(Proc))
        frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frm.Show()


    End Sub

    Public Shared Sub PregDokTros(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Tros As String, ByVal KoiOE As String, ByVal GrpBy As GrupirajPo)
        ' Lists cost documents. It uses sp_PodigniTrosPatn for a single org unit, or
        ' sp_PodigniTrosPatn_GrupaOe with the crPrDokTrosGrOrg layout for an org-unit group. The
        ' dates and the cost code are optional filters.
        Dim Uslov As String
        Dim Cmd As New SqlClient.SqlCommand
        Dim frm As IzvPreglFin
        Dim OeTekst, Naslov As String
        Dim Greska As Greski
        Dim GrupBy, ProcName, ProcName2 As String
        Dim Rpt As String = "crPrDokTros"
        ProcName = "sp_PodigniTrosPatn"
        ProcName2 = "sp_PodigniTrosPatn"
        ' The title is read from the resource key "rt-doktros" and shown in upper case.
        Naslov = UCase(resOpisi.GetStrRob("rt-doktros"))
        GrupBy = "D"
        ' Either SifOrgEd or KoiOE is required. Without both, the "VnOrgEd" message is shown and
        ' the method returns before any command or form is built. Otherwise the grouping code
        ' stays "D", or becomes "O" for GrupirajPo.PoLokacija.
        If SifOrgEd = "" AndAlso KoiOE = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        ElseIf GrpBy = GrupirajPo.PoLokacija Then
            GrupBy = "O"
        End If
        ' The group procedure and layout are chosen only when SifOrgEd is empty. For example,
        ' SifOrgEd "" with a group code in KoiOE selects them, and the header shows the group name
        ' from BazaGrOrg.
        If SifOrgEd = "" Then
            ProcName = "sp_PodigniTrosPatn_GrupaOe"
            Rpt = "crPrDokTrosGrOrg"
            Dim grup As New BazaGrOrg
            If grup.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                OeTekst = "Org.ed.: " & KoiOE & " " & grup.ImeGrOrg & Chr(13) & Chr(10)
            End If
        Else
            Dim org As New BazaOrgEd
            If org.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                OeTekst = "Org.ed.: " & SifOrgEd & " " & org.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        ' The date range is always added to the header, even when one or both bounds are empty.
        OeTekst = OeTekst & "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        'Proverka na TimeOut-ot
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            'create procedure sp_PodigniTrosPatn(@koioe char(6)=null,@Sifra_OE as smallint=null,@Datum_Od as datetime=null,@Datum_Do as datetime=null,@Sif_Tros smallint=null,@Br_Dok int=Null,@Broj int=Null,		@Sif_Kup varchar(6)=Null,@Sif_Kup_Imen varchar(1)='N')
            If Not KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                ' The upper bound is sent as DatDo plus one day, while DatOd is sent unchanged. A
                ' DatDo of day D therefore reaches the procedure as midnight at the start of day
                ' D+1.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DateAdd(DateInterval.Day, 1, Convert.ToDateTime(DatDo))))
            End If
            If Tros = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_Tros", DBNull.Value))
            Else
                ' The cost code is sent as an integer, so a non-numeric Tros makes Convert.ToInt32
                ' throw.
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_Tros", Convert.ToInt32(Tros)))
            End If
        End With
        'kreiranje na formata
        frm = New IzvPreglFin(Rpt, ProcName2, Naslov, OeTekst, Uslov)
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter
        frm.PostTekRep(Cmd)
        frm.GrpBy(GrupBy)
        frm.Startuvaj()

        ' As in the other reports, the form is shown only for the "E" or "G" output targets.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frm.Show()
    End Sub
End Class
