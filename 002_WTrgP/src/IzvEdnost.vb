' Builds two reports. Each shared method turns the caller's filter values into a stored-procedure
' SqlCommand on the connection cn, collects heading and description text, and hands both to a new
' IzvPreglEdnost form. Empty string filters become DBNull parameters, and codes stored as numbers
' are converted before they are added. Both methods drive the form in the same order: build it
' with the texts, set Text and OutPutNa, pass the command through PostTekRep, set the grouping,
' call Startuvaj, and only then Show it for the "E" or "G" output targets. Nothing is kept between
' calls, since all state is local.
Imports System.Data.SqlClient

Partial Public Class IzvEdnost

  Public Sub New()
    MyBase.New()
  End Sub

  Public Shared Sub NaplEdnost(ByVal EkranPrinter As String, ByVal VlIz As VlezIzlez, ByVal PlNe As PlatNeplat, ByVal DatDokOd As Date, ByVal DatDokDo As Date, ByVal SiteDatDok As Boolean, _
                                ByVal DatNalOd As Date, ByVal DatNalDo As Date, ByVal SiteDatNal As Boolean, ByVal SifOrgEd As String, ByVal TipNal As String, ByVal KomOd As String, ByVal KontraKomOd As DaNe, _
                                ByVal KomDo As String, ByVal Kto As String, ByVal Komerc As String, ByVal TipKup As String, ByVal KontraTipKup As DaNe, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal Pod2 As String, _
                                ByVal KontraPod2 As DaNe, ByVal Pod3 As String, ByVal Pod4 As String, _
                                ByVal Pod5 As String, ByVal KomercKako As String, ByVal PoDatNal As DaNe, ByVal Stavki As DaNe, ByVal KoiGradovi As String, _
                                ByVal KoiRegioni As String, ByVal SifDiv As String, ByVal PoOrgPat As String)

    Dim TekstNaFormaRaspIzv, TekstGlaveniVoRep, TekstOpisi, sVlIz As String
    Dim Rep1, TekPod1, TekPod2, TekTipKup, TekSifraKupOd As String
    Dim BazaO As BazaOrgEd, BazaA As BazaAnal, BazaK As BazaPatnici
    Dim BazaDiv As BazaDivizii
    Dim Greska As Greski
    Dim Rekap As String

    Dim _vv As New System.Data.SqlClient.SqlCommand
    Dim FormaRaspIzv As IzvPreglEdnost
    Dim SubReportName As String = "crNemaTakov"
    Rep1 = "sp_IzvZaNaplata_Ednost"

    TekstNaFormaRaspIzv = "NAPLATA PO KOMERCIJALISTI - "
    TekstGlaveniVoRep = ""
    TekstOpisi = ""
    TekTipKup = ""
    TekPod1 = ""
    TekPod2 = ""
    TekSifraKupOd = ""

    ' Worked cases: PoOrgPat "O" with Stavki Da gives "org" and Rekap "N". PoOrgPat "O" with
    ' Stavki Ne gives "org_rekap" and "O". Any other PoOrgPat with Stavki Ne gives "rekap" and
    ' "P". Otherwise Grupiraj stays "" and Rekap stays "N". Rekap goes to @RekapPo and Grupiraj
    ' goes to Startuvaj, so the two must change together.
    Dim Grupiraj As String = ""
    Rekap = "N"
    If ((PoOrgPat = "O") And (Stavki = DaNe.Da)) Then
      Grupiraj = "org"
    ElseIf (PoOrgPat = "O") Then
      Grupiraj = "org_rekap"
      Rekap = "O"
    ElseIf (Stavki = DaNe.Ne) Then
      Grupiraj = "rekap"
      Rekap = "P"
    End If

    ' Every value other than Vlez, Izlez included, takes the "1" branch.
    If VlIz = VlezIzlez.Vlez Then
      sVlIz = "2"
      TekstNaFormaRaspIzv = TekstNaFormaRaspIzv & "DOBAVUVA~I"
    Else
      sVlIz = "1"
      TekstNaFormaRaspIzv = TekstNaFormaRaspIzv & "KUPUVA^I"
    End If

    ' A flag that is not Da leaves its marker "", and that marker is later sent as DBNull rather
    ' than as an empty string.
    If KontraKomOd = DaNe.Da Then TekSifraKupOd = "D"
    If KontraPod1 = DaNe.Da Then TekPod1 = "D"
    If KontraPod2 = DaNe.Da Then TekPod2 = "D"
    If KontraTipKup = DaNe.Da Then TekTipKup = "D"

    ' Each heading line ends in vbCrLf. The Trim at the form constructor removes the last one.
    If SiteDatDok = False Then TekstGlaveniVoRep = TekstGlaveniVoRep & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd.ToString) & " do " & Konv.DateTimeVoDat(DatDokDo.ToString) & vbCrLf
    If SiteDatNal = False Then TekstGlaveniVoRep = TekstGlaveniVoRep & "nalozi od " & Konv.DateTimeVoDat(DatNalOd.ToString) & " do " & Konv.DateTimeVoDat(DatNalDo.ToString) & vbCrLf

    ' A lookup that returns False simply leaves that code out of the description, because Greska
    ' is never read here. The order of these four blocks sets the order of the description lines.
    If SifOrgEd <> "" Then 'ORGANIZACIONI EDINICI
      BazaO = New BazaOrgEd
      If BazaO.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
        TekstOpisi = TekstOpisi & SifOrgEd & " " & BazaO.ImeOE & vbCrLf
      End If
    End If
    If Kto <> "" Then           'ANALITICKA KONTA     
      BazaA = New BazaAnal
      If BazaA.Podigni(Kto, PodigniOpcii.Postoecki, Greska) = True Then
        TekstOpisi = TekstOpisi & Kto & " " & BazaA.ImeAnal & vbCrLf
      End If
    End If
    If Komerc <> "" Then
      BazaK = New BazaPatnici
      If BazaK.Podigni(Komerc, PodigniOpcii.Postoecki, Greska) = True Then
        TekstOpisi = TekstOpisi & Komerc & " " & BazaK.Ime & vbCrLf
      End If
    End If
    If SifDiv <> "" Then
      BazaDiv = New BazaDivizii
      If BazaDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, Greska) = True Then
        TekstOpisi = TekstOpisi & SifDiv & " " & BazaDiv.Ime & vbCrLf
      End If
    End If

    With _vv
      .Connection = cn
      .CommandTimeout = TimeOutOgromen()
      .CommandType = CommandType.StoredProcedure
      .Parameters.Clear()
      .CommandText = Rep1
      .Parameters.Add(New SqlParameter("@Sifra_Za", sVlIz))
      .Parameters.Add(New SqlParameter("@RekapPo", Rekap))
      ' When SiteDatDok or SiteDatNal is True, its two date parameters are left out of the call
      ' entirely instead of being sent as DBNull.
      If SiteDatDok = False Then
        .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.Convert.ToDateTime(DatDokOd)))
        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.Convert.ToDateTime(DatDokDo)))
      End If
      If SiteDatNal = False Then
        .Parameters.Add(New SqlParameter("@Datum_Nal_Od", System.Convert.ToDateTime(DatNalOd)))
        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", System.Convert.ToDateTime(DatNalDo)))
      End If
      ' TipNal, SifOrgEd and Komerc go through Convert.ToInt32, so non-numeric text throws a
      ' FormatException before the form is created. Kto, KomOd and KomDo are sent as text.
      If TipNal = "" Then .Parameters.Add(New SqlParameter("@Sifra_Nal", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Nal", System.Convert.ToInt32(TipNal)))
      If SifOrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", System.Convert.ToInt32(SifOrgEd)))
      If Kto = "" Then .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kto", Kto))
      If Komerc = "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Pat", System.Convert.ToInt32(Komerc)))
      If KomOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomOd))
      If KomDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomDo))
      ' The five Pod filters are converted with Konv.TxtVoInt16, unlike the Int32 conversions
      ' above.
      If Pod1 = "" Then .Parameters.Add(New SqlParameter("@Pod1", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
      If Pod2 = "" Then .Parameters.Add(New SqlParameter("@Pod2", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
      If Pod3 = "" Then .Parameters.Add(New SqlParameter("@Pod3", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
      If Pod4 = "" Then .Parameters.Add(New SqlParameter("@Pod4", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
      If Pod5 = "" Then .Parameters.Add(New SqlParameter("@Pod5", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
      If TipKup = "" Then .Parameters.Add(New SqlParameter("@Tipkup", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
      ' These receive either "D" or DBNull, taken from the Kontra markers set earlier.
      If TekPod1 = "" Then .Parameters.Add(New SqlParameter("@KFPod1", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod1", TekPod1))
      If TekPod2 = "" Then .Parameters.Add(New SqlParameter("@KFPod2", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFPod2", TekPod2))
      If TekTipKup = "" Then .Parameters.Add(New SqlParameter("@KFTipkup", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFTipkup", TekTipKup))
      If TekSifraKupOd = "" Then .Parameters.Add(New SqlParameter("@KFSifra_Kup_Od", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFSifra_Kup_Od", TekSifraKupOd))
      If KoiGradovi = "" Then .Parameters.Add(New SqlParameter("@KoiGradovi", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiGradovi", KoiGradovi))
      If KoiRegioni = "" Then .Parameters.Add(New SqlParameter("@KoiRegioni", System.DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiRegioni", KoiRegioni))
      ' KomercKako has no empty check, so an empty string is sent as it is.
      .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
      ' IIf evaluates both branches, so Konv.ObjVoInt(SifDiv) runs even when SifDiv is "". The
      ' result is an Object, and that is what the parameter receives.
      .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", System.DBNull.Value, Konv.ObjVoInt(SifDiv))))
    End With


    ' The texts are fixed at construction. Text repeats the title for the window caption.
    FormaRaspIzv = New IzvPreglEdnost(SubReportName, Rep1, TekstNaFormaRaspIzv, TekstGlaveniVoRep.Trim, TekstOpisi.Trim)
    FormaRaspIzv.Text = TekstNaFormaRaspIzv
    FormaRaspIzv.OutPutNa = EkranPrinter
    ' The command must be handed over before Startuvaj, which receives the Grupiraj value chosen
    ' above.
    FormaRaspIzv.PostTekRep(_vv)
    FormaRaspIzv.Startuvaj(Grupiraj)
    ' For any other EkranPrinter value the form is started but not shown here.
    If EkranPrinter = "E" OrElse EkranPrinter = "G" Then FormaRaspIzv.Show()

  End Sub

  ''' <summary>
  ''' Runs sp_AMD_BRZ. Every filter arrives as a string, and every parameter is always added, with
  ''' "" becoming DBNull. Dates go through Konv.ObjVoDate and numeric codes through Konv.ObjVoInt.
  ''' The description array comes from IzvPreglOpisi.PopolniOpisi.
  ''' </summary>
  Public Shared Sub AMDBrz(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal BrNalOd As String, _
                               ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
                               ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komint As String, ByVal wKomerc As String, ByVal VI As VlezIzlez, ByVal SifMest As String, ByVal PecFisc As DaNe, _
                               ByVal Nivo As String, ByVal Pat As String, ByVal Oper As String, _
                               ByVal PoKojDatum As String, ByVal GrpBy As GrupirajPo)

    Dim TekstNaFormaRaspIzv, TekstOpisi, TekstGlaveniVoRep, sPecFisc, sVlIz As String
    Dim PoDatum, Rep1 As String
    Dim FlaOpisi() As String
    Dim BazaKup As BazaKomint, BazaObj As BazaKObj
    Dim Greska As Greski

    Dim _vv As New System.Data.SqlClient.SqlCommand
    Dim FormaRaspIzv As IzvPreglEdnost
    Dim SubReportName As String = "crNemaTakov"
    Rep1 = "sp_AMD_BRZ"

    TekstNaFormaRaspIzv = "PREGLED NA MATERIJALNI DOKUMENTI"
    TekstOpisi = ""
    TekstGlaveniVoRep = ""
    ' PoDatum is only "T" or "D" and is passed to FormaRaspIzv.GrpBy. The stored procedure instead
    ' gets PoKojDatum unchanged.
    PoDatum = "T"
    ' If VI is neither Vlez nor Izlez, sVlIz stays Nothing. In VB, Nothing = "" is True, so @VlIzl
    ' is then sent as DBNull. sPecFisc behaves the same way for @PecFisc.
    If VI = VlezIzlez.Vlez Then sVlIz = "V" : TekstNaFormaRaspIzv = TekstNaFormaRaspIzv & " - VLEZNI" Else If VI = VlezIzlez.Izlez Then sVlIz = "I" : TekstNaFormaRaspIzv = TekstNaFormaRaspIzv & " - IZLEZNI"
    ' This assignment replaces the heading. Oper is later appended after a vbCrLf, so with PecFisc
    ' Ne and an Oper value the heading begins with an empty line.
    If PecFisc = DaNe.Da Then sPecFisc = "D" : TekstGlaveniVoRep = "pe~ateni na fiskalen"
    If GrpBy = GrupirajPo.PoDatum Then PoDatum = "D"

    If Komint <> "" Then
      BazaKup = New BazaKomint
      If BazaKup.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then TekstOpisi = Komint & " " & BazaKup.ImeKup & vbCrLf
    End If

    ' The object is looked up by Komint and wKomerc together, so its name depends on the customer
    ' code as well. It is appended without a trailing vbCrLf.
    If wKomerc <> "" Then
      BazaObj = New BazaKObj
      If BazaObj.Podigni(Komint, wKomerc, PodigniOpcii.Postoecki, Greska) Then TekstOpisi = TekstOpisi & wKomerc & " " & BazaObj.ImeObj
    End If

    If Oper.Trim <> "" Then TekstGlaveniVoRep = TekstGlaveniVoRep & vbCrLf & Oper

    With _vv
      .Connection = cn
      .CommandTimeout = TimeOutGolem()
      .CommandType = CommandType.StoredProcedure
      .CommandText = Rep1
      .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", System.DBNull.Value, KoiOE)))
      .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", System.DBNull.Value, Konv.ObjVoInt(OrgEd))))
      .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(TipNal = "", System.DBNull.Value, Konv.ObjVoInt(TipNal))))
      .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(TipDok = "", System.DBNull.Value, Konv.ObjVoInt(TipDok))))
      .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(BrDokOd = "", System.DBNull.Value, Konv.ObjVoInt(BrDokOd))))
      .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(BrDokDo = "", System.DBNull.Value, Konv.ObjVoInt(BrDokDo))))
      .Parameters.Add(New SqlParameter("@Broj_Nal_Od", IIf(BrNalOd = "", System.DBNull.Value, Konv.ObjVoInt(BrNalOd))))
      .Parameters.Add(New SqlParameter("@Broj_Nal_Do", IIf(BrNalDo = "", System.DBNull.Value, Konv.ObjVoInt(BrNalDo))))
      .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatDokOd = "", System.DBNull.Value, Konv.ObjVoDate(DatDokOd))))
      .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDokDo = "", System.DBNull.Value, Konv.ObjVoDate(DatDokDo))))
      .Parameters.Add(New SqlParameter("@Datum_Nal_Od", IIf(DatNalOd = "", System.DBNull.Value, Konv.ObjVoDate(DatNalOd))))
      .Parameters.Add(New SqlParameter("@Datum_Nal_Do", IIf(DatNalDo = "", System.DBNull.Value, Konv.ObjVoDate(DatNalDo))))
      .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Komint = "", System.DBNull.Value, Komint)))
      .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(wKomerc = "", System.DBNull.Value, Konv.ObjVoInt(wKomerc))))
      .Parameters.Add(New SqlParameter("@Sifra_Mest", IIf(SifMest = "", System.DBNull.Value, Konv.ObjVoInt(SifMest))))
      .Parameters.Add(New SqlParameter("@VlIzl", IIf(sVlIz = "", System.DBNull.Value, sVlIz)))
      .Parameters.Add(New SqlParameter("@PecFisc", IIf(sPecFisc = "", System.DBNull.Value, sPecFisc)))
      .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", System.DBNull.Value, Nivo)))
      .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", System.DBNull.Value, Konv.ObjVoInt(Pat))))
      ' The empty test uses Oper untrimmed, but the value sent is trimmed.
      .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", System.DBNull.Value, Oper.Trim)))
      .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
    End With

    FormaRaspIzv = New IzvPreglEdnost(SubReportName, Rep1, TekstNaFormaRaspIzv, TekstGlaveniVoRep, TekstOpisi)
    ' ImaFlaOpisi is set here, while FlaOpisi itself is assigned only after PopolniOpisi has run
    ' with the array.
    FormaRaspIzv.ImaFlaOpisi = True

    Dim BazaO As New IzvPreglOpisi
    ' The call is positional: this report's filters (OrgEd, KoiOE, the date and number ranges,
    ' TipDok, TipNal, Pat, Nivo, PoKojDatum) sit in fixed slots, and the unused slots get "" or
    ' DaNe.Ne. Changing the argument order misplaces descriptions.
    IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDo, BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, "", "", "", _
                  DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipDok, "", "", "", TipNal, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
                  DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, "", _
                  "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", _
                  "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")

    FormaRaspIzv.FlaOpisi = FlaOpisi
    FormaRaspIzv.Text = TekstNaFormaRaspIzv
    FormaRaspIzv.OutPutNa = EkranPrinter
    FormaRaspIzv.PostTekRep(_vv)
    ' The grouping is set before Startuvaj, which is called here without an argument, unlike in
    ' NaplEdnost.
    FormaRaspIzv.GrpBy(PoDatum)
    FormaRaspIzv.Startuvaj()
    If EkranPrinter = "E" Or EkranPrinter = "G" Then FormaRaspIzv.Show()

  End Sub

End Class
