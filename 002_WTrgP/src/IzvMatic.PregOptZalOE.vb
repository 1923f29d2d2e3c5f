' Builds and launches the report of optimal stock by organizational unit. The enum options become
' single-letter codes, and looked-up names become two header text lines. A stored-procedure
' SqlCommand gets one parameter per filter, with DBNull for each empty filter. IzvPreglMatic then
' receives the command and runs the report. The allowed-only and not-allowed-only modes change the
' report, the title and the table code.
Imports System.Data.SqlClient

Partial Public Class IzvMatic
  Public Shared Sub PregOptZalOE(ByVal EkranPrinter As String, _
           ByVal ArtOd As String, ByVal ArtDo As String, ByVal OrgEd As String, _
           ByVal Podr As PodreduvanjeArtikli, ByVal PoKatArt As DaNe, ByVal SamoDozv As DaNe, _
           ByVal KoiOE As String, ByVal Dob As String, ByVal SamoNedoz As DaNe, ByVal ArtOdSifr As DaNe)
    ' Pom collects the unit and supplier header text, and Pom1 collects the article range and
    ' source note. Both are passed to the report constructor.
    Dim Pom As String = ""
    Dim Pom1 As String = ""
    Dim cmd As New SqlCommand
    Dim Izv As IzvPreglMatic
    Dim ImeReport As String = "crPrOptZalOE"
    Dim ImeSP As String = "sp_PregledOptZalPoOe"
    Dim Naslov As String = "PREGLED NA OPTIMALNA ZALIHA PO ORGANIZACIONI EDINICI"
    Dim Podred As String = "S"
    ' These defaults match the default choice of each option, and each If below overrides only its
    ' own code.
    Dim OdKojaTab As String = "K"
    Dim SamoDozv1 As String = "N"
    Dim SamoNedoz1 As String = "N"
    Dim Orientac As String = "P"
    Dim ArtZal As String = "N"

    If Podr = PodreduvanjeArtikli.PoIme Then
      Podred = "A"
    End If

    If PoKatArt = DaNe.Ne Then
      OdKojaTab = "O"
    End If

    If ArtOdSifr = DaNe.Da Then
      ArtZal = "D"
    End If

    If SamoNedoz = DaNe.Da Then
      SamoNedoz1 = "D"
      OdKojaTab = "O"
      ImeReport = "crZalPoOeDozv"
      Naslov = "PREGLED NA NEDOZVOLENI ARTIKLI PO ORGANIZACIONI EDINICI"
    End If

    ' If both SamoNedoz and SamoDozv are Da, this block runs last, so its title and landscape
    ' orientation win, while both flags still reach the procedure as "D".
    If SamoDozv = DaNe.Da Then
      OdKojaTab = "O"
      SamoDozv1 = "D"
      ImeReport = "crZalPoOeDozv"
      Orientac = "L"
      Naslov = "PREGLED NA DOZVOLENI ARTIKLI PO ORGANIZACIONI EDINICI"
    End If

    Dim Greska As Greski
    Dim BazaOr As BazaOrgEd
    If OrgEd <> "" Then
      BazaOr = New BazaOrgEd
      If BazaOr.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) = True Then
        Pom = "Org. ed.: " & OrgEd & " " & BazaOr.ImeOE
      End If
    End If

    Dim BazaGrOE As BazaGrOrg
    ' If both OrgEd and KoiOE are given and found, the group name replaces the single-unit text in
    ' Pom, though both values are still sent as parameters.
    If KoiOE <> "" Then
      BazaGrOE = New BazaGrOrg
      If BazaGrOE.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) = True Then
        Pom = "Org. ed.: " & KoiOE & " " & BazaGrOE.ImeGrOrg
      End If
    End If

    ' For example, ArtOd "100" with an empty ArtDo gives "Artikal od: 100 do " and a line break.
    If ArtOd <> "" OrElse ArtDo <> "" Then
      Pom1 = "Artikal od: " & ArtOd & " do " & ArtDo & vbCrLf
    End If

    ' The source note appears only in the plain report, because both special modes force OdKojaTab
    ' to "O".
    If SamoDozv = DaNe.Ne AndAlso SamoNedoz = DaNe.Ne Then
      If PoKatArt = DaNe.Da Then
        Pom1 = Pom1 + "spored {ifrovnik na artikli"
      Else
        Pom1 = Pom1 + "spored optimalna zaliha po org. edinica"
      End If
    End If

    Dim BazaKup As BazaKomint
    If Dob <> "" Then
      BazaKup = New BazaKomint
      If BazaKup.Podigni(Dob, PodigniOpcii.Postoecki, Greska) = True Then
        ' The supplier text follows a line break, so it comes after any unit text.
        Pom = Pom & vbCrLf & "Dob.: " & Dob & " " & BazaKup.ImeKup
      End If
    End If

    With cmd
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .CommandText = ImeSP

      If OrgEd <> "" Then
        ' The unit code is converted to an integer, while the group, article and supplier codes
        ' are sent as strings.
        .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Oe", System.DBNull.Value))
      End If

      If KoiOE <> "" Then
        .Parameters.Add(New SqlParameter("@Sif_GrOrg", KoiOE))
      Else
        .Parameters.Add(New SqlParameter("@Sif_GrOrg", System.DBNull.Value))
      End If

      If ArtOd <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
      End If

      If ArtDo <> "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
      End If

      If Dob <> "" Then
        .Parameters.Add(New SqlParameter("@Kto", Dob))
      Else
        .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
      End If

      .Parameters.Add(New SqlParameter("@Podred", Podred))
      .Parameters.Add(New SqlParameter("@OdKojaTab", OdKojaTab))
      .Parameters.Add(New SqlParameter("@SamoDozv", SamoDozv1))
      .Parameters.Add(New SqlParameter("@SamoNeDozv", SamoNedoz1))
      .Parameters.Add(New SqlParameter("@VkluciArtZal", ArtZal))
    End With

    Izv = New IzvPreglMatic(ImeReport, ImeSP, Naslov, Pom, Pom1)
    Izv.Text = Naslov
    Izv.OutPutNa = EkranPrinter
    Izv.Orientacija = Orientac

    Izv.PostTekRep(cmd)
    ' Subgroup setup with the sort code happens only in the special modes, after the command is
    ' handed over and before Startuvaj.
    If SamoDozv = DaNe.Da OrElse SamoNedoz = DaNe.Da Then
      Izv.AvtoCenPodgr(Podred)
    End If
    Izv.Startuvaj()

    ' Only the "E" and "G" outputs show the form.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      Izv.Show()
    End If
  End Sub

End Class
