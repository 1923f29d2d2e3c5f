' Produces a turnover report grouped by tariff for one organisational unit (OrgEd) or a set of
' units (KoiOE), either for inputs or for outputs. The option arguments are turned into "D"/"N"
' flag strings. Two header texts are built from code lookups. Two stored-procedure commands are
' then filled with the same filters: sp_PrometTarifi feeds the main report and
' sp_Anal_MatDok_PoTarifi feeds the subreport. Both commands use the shared connection cn and hand
' their work to one IzvPreglMater in a fixed order: PostTekRep, PromTar, PostSubReport, Startuvaj,
' then Show for screen output.
Imports System.Data.SqlClient
Partial Public Class IzvMater


#Region "promet po tarifni broevi"
  ''' <summary>
  ''' Date and code filters come in as text, and an empty string means no filter. Each DaNe option
  ''' ends up as a "D" or "N" string parameter.
  ''' </summary>
  Public Shared Sub PromTarPoOrgEd(ByVal EkranPrinter As String, ByVal VlIzl As VlezIzlez _
      , ByVal DatOd As String, ByVal DatDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String _
      , ByVal TipDok As String, ByVal Danok As DaNe, ByVal Datum As DaNe, ByVal OrgEd As String _
      , ByVal KoiOE As String, ByVal TipNal As String _
      , ByVal KF_TipNal As DaNe, ByVal Stavki As DaNe, ByVal PromCeni As DaNe)

    Dim PostojnaOE As String
    Dim TekstOd As String, TekstBNal As String

    ' The defaults set below stay in place unless the matching option changes them. The procedures
    ' receive these values as flags.
    Dim VlIzlP As String, KasaF As String, KF_TPriR As String, KF_TNal As String _
        , LokStavki As String, SoRazlCeni As String

#Region "Definicija na adaptei,komandi,ds..."
    Dim cm As New SqlCommand
    Dim cmNab As New SqlCommand
    Dim Rep As IzvPreglMater
    Dim HelpTekst As String, TekOE As String
    Dim gl As Greski

    ' ProcNaziv never changes. RepNaziv is reassigned from VlIzl further down.
    Dim RepNaziv As String = "crPromTarPoOrg", ProcNaziv As String = "sp_PrometTarifi"
    Dim RepSlovo As String
#End Region

#Region "Vo slucaj da se primeni poseben snimen izgled, ponesto se razlikuva"

    RepSlovo = "PROMET PO TARIFI NA VLEZ"

#End Region

    PostojnaOE = ""
    TekstOd = ""
    TekstBNal = ""
    TekOE = ""
    ' KasaF starts at "D" and becomes "N" only when Danok is Ne. The other flags start at "N", and
    ' VlIzlP starts at "V".
    KasaF = "D"
    KF_TPriR = "N"
    KF_TNal = "N"
    LokStavki = "N"
    VlIzlP = "V"
    SoRazlCeni = "N"


    ' At least one unit filter is required, otherwise a message is shown and nothing is queried.
    ' KoiOE is not trimmed here, so a value of only spaces gets past this check.
    If OrgEd = "" AndAlso KoiOE = "" Then
      Msg.Por("VnOrgEd")
      Exit Sub
    End If

#Region "Ako e izlez promenet naziv, kako i pojedini kriterumi"
    ' Only Izlez switches the direction to "I" and picks crPromTarPoOrg. Every other value keeps
    ' "V" and picks crPromTarPoOrgV.
    If VlIzl = VlezIzlez.Izlez Then
      VlIzlP = "I"
      RepSlovo = "PROMET PO TARIFI NA IZLEZ"
      RepNaziv = "crPromTarPoOrg"
    Else
      RepNaziv = "crPromTarPoOrgV"

    End If
#End Region

    ' The @SoNabavna flag is "D" only for output reports, and only when the PrikNabCIzl setting is
    ' "D".
    If TekParam.PrikNabCIzl = "D" AndAlso VlIzlP = "I" Then KF_TPriR = "D"

    If PromCeni = DaNe.Da Then
      SoRazlCeni = "D"
    End If



    If Danok = DaNe.Ne Then KasaF = "N"

    If KF_TipNal = DaNe.Da Then KF_TNal = "D"
    If Stavki = DaNe.Da Then LokStavki = "D"

    ' If the BazaOrgEd lookup fails, no unit line is added. KoiOE text is shown as given, with no
    ' lookup.
    If OrgEd <> "" Then
      With New BazaOrgEd
        If .Podigni(OrgEd, PodigniOpcii.Postoecki, gl) Then
          PostojnaOE = "Org.ed.: " & OrgEd & " " & .ImeOE & Chr(13) + Chr(10)
        End If
      End With
    Else
      If KoiOE.Trim <> "" Then
        PostojnaOE = "Org.ed.: " & KoiOE & Chr(13) + Chr(10)
      End If
    End If

    ' A range line is added only when both bounds are given. Convert.ToDateTime throws on text it
    ' cannot parse. The order-date line is not followed by a line break.
    If DatOd <> "" And DatDo <> "" Then
      PostojnaOE = PostojnaOE & "dokument od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & Chr(13) + Chr(10)
    End If

    If DatNalOd <> "" And DatNalDo <> "" Then
      PostojnaOE = PostojnaOE & "nalog od " & Convert.ToString(Format(Convert.ToDateTime(DatNalOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatNalDo), "dd/MM/yyyy"))
    End If
    ' TekstBNal collects the type captions separately from PostojnaOE. The "Bez" wording matches
    ' @KFSifra_Nal being "D", which is set from the same KF_TipNal option.
    If TipDok <> "" Then
      With New BazaTipDok
        If .Podigni(TipDok, PodigniOpcii.Postoecki, gl) Then
          TekstBNal = TekstBNal & "Tip na dok.: " & TipDok & " " & .ImeDok & Chr(13) + Chr(10)
        End If
      End With
    End If

    If TipNal <> "" Then
      With New BazaTipNal
        If .Podigni(TipNal, PodigniOpcii.Postoecki, gl) Then
          If KF_TipNal = DaNe.Da Then
            TekstBNal = TekstBNal & "Bez tip na nal.: " & TipNal & " " & .ImeNal
          Else
            TekstBNal = TekstBNal & "Tip na nal.: " & TipNal & " " & .ImeNal
          End If

        End If
      End With
    End If

#Region "Definicija na parametri"

    ' Each empty filter is sent as DBNull so that the procedure can treat it as unset. The timeout
    ' comes from TekOpc.TimeOutGolem.
    With cm
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .CommandText = ProcNaziv

      .Parameters.Add(New SqlParameter("@VlIzl", VlIzlP))
      .Parameters.Add(New SqlParameter("@SoNabavna", KF_TPriR))
      .Parameters.Add(New SqlParameter("@SoRazlCeni", SoRazlCeni))

      If DatNalOd <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
      End If

      If DatNalDo <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
      End If
      If DatOd <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
      End If
      If DatDo <> "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
      End If
      If TipDok <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(TipDok)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
      End If

      If TipNal <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
      End If

      If OrgEd <> "" Then
        ' This command sends the unit code as an Int16 via Konv.TxtVoInt16. The subreport command
        ' below converts it with Convert.ToInt32.
        .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(OrgEd)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
      End If
      If KoiOE <> "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
      End If
      .Parameters.Add(New SqlParameter("@KFSifra_Nal", KF_TNal))


    End With
#End Region

    ' The report receives its layout name, procedure name, title and both header texts. The main
    ' command is attached before PromTar gets the KasaF, SoRazlCeni and LokStavki flags.
    Rep = New IzvPreglMater(RepNaziv, ProcNaziv, RepSlovo, PostojnaOE, TekstBNal)
    Rep.Text = RepSlovo
    Rep.OutPutNa = EkranPrinter

    Rep.PostTekRep(cm)
    Rep.PromTar(KasaF, SoRazlCeni, LokStavki)

#Region "Potreben nov command object za subreport"
    ' The subreport needs its own command because its procedure takes a wider parameter set.
    ' Filters this form does not offer (customer, Za, document and order number ranges) go as
    ' DBNull. @PoOrgEd, @PoTarifi and @PoKojDatum are fixed at "D".
    Dim cmTar As New SqlCommand
    With cmTar
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .Parameters.Clear()
      .CommandText = "sp_Anal_MatDok_PoTarifi"
      .Parameters.Add(New SqlParameter("@PoOrgEd", "D"))
      If TipNal <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
      End If
      If TipDok = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(TipDok)))
      End If
      If OrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        ' Convert.ToInt32 throws on a non-numeric OrgEd, and that happens before the report is
        ' started.
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
      End If
      If KoiOE <> "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
      End If
      .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
      .Parameters.Add(New SqlParameter("@Broj_Nal_Od", DBNull.Value))
      .Parameters.Add(New SqlParameter("@Broj_Nal_Do", DBNull.Value))
      .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
      .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
      If DatOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
      End If
      If DatDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
      End If
      If DatNalOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
      End If
      If DatNalDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
      End If
      .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
      .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
      If VlIzlP = "" Then
        .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@VlIzl", VlIzlP))
      End If
      .Parameters.Add(New SqlParameter("@PoTarifi", "D"))
      .Parameters.Add(New SqlParameter("@PoKojDatum", "D"))
      .Parameters.Add(New SqlParameter("@KFSifra_Nal", KF_TNal))
      .Parameters.Add(New SqlParameter("@SoRazlCeni", SoRazlCeni))
    End With
#End Region


    ' The subreport command must be registered before Startuvaj runs. Show is called only for "E"
    ' or "G"; any other EkranPrinter value leaves the form unshown here.
    Rep.PostSubReport(cmTar, "sp_Anal_MatDok_PoTarifi")
    Rep.Startuvaj()


    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      Rep.Show()
    End If

  End Sub
#End Region


End Class
