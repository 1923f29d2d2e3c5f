' Runs a report as a stored procedure and hands the result to a report form. The method turns its
' many filter arguments into named SqlParameter values on one command, sending DBNull for each
' filter whose string is empty. It also turns three enum choices into one-letter flags. DajKoment
' and PolniKoment run before sInfo is read, and the ten sInfo entries become the heading texts. An
' IzvPreglKomerc form then gets the command, the flags and the texts, and Startuvaj is called
' before the form is shown for outputs "E" and "G".
Imports System.Data.SqlClient
Imports WTAls.FunkcPomosni
Imports WTAls.WFind
Imports System.Data
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvKomerc
  Public Shared Sub ProdPoNabC(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, _
                             ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, ByVal Brand As String, _
                             ByVal Pod1 As String, ByVal Pod2 As String, ByVal KoiGradovi As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, _
                             ByVal Regioni As String, ByVal PoKojDatum As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                             ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Kto As String, ByVal KojaNabavna As String, ByVal Stavki As DaNe, ByVal Pat As String, ByVal TekIst As String, ByVal GrpPoPatn As DaNe, ByVal TipDokProd As String)

    ' The report name and the procedure name both go to the form constructor, and sqlIzv is also
    ' the command text.
    Dim sgRpt As String = "crProdPoNabC"
    Dim sqlIzv As String = "sp_ProdazbaPodNabCena"
    Dim cmd As New System.Data.SqlClient.SqlCommand
    Dim Forma As IzvPreglKomerc
    Dim OrgEd As String = "PREGLED NA PRODA@BA POD NABAVNI CENI"
    Dim Parametri1 As String = ""
    Dim Parametri2 As String = ""
    Dim Opis3 As String = ""
    Dim Opis4 As String = ""
    Dim Opis5 As String = ""
    Dim Opis6 As String = ""
    Dim Opis7 As String = ""
    Dim Opis8 As String = ""
    Dim Opis9 As String = ""
    Dim Opis10 As String = ""

    ' These flags start at their defaults here and only the three checks below can change them.
    ' For example, KomObj = Objekt, Stavki = Ne and GrpPoPatn = Da give "O", "N" and "P", and all
    ' other inputs keep "K", "D" and "N".
    Dim KomIntKObjekt As String
    Dim PrPoNot As String
    Dim GrupiraPoPato As String
    Dim Orientacija As String = "L"
    KomIntKObjekt = "K"
    PrPoNot = "D"
    GrupiraPoPato = "N"

    If KomObj = KomintObjekt.Objekt Then KomIntKObjekt = "O"
    If Stavki = DaNe.Ne Then PrPoNot = "N"
    If GrpPoPatn = DaNe.Da Then GrupiraPoPato = "P"


    ' The same filter values that go to the procedure also go here, with several fixed empty or
    ' single-space arguments in between. Because sInfo is read straight after this and
    ' PolniKoment, these calls must come first.
    DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, Kto, Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, "", "", Pat, " ", Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, KomIntKObjekt, TipDokProd, "", "", PoKojDatum, TekIst, "", " ")
    PolniKoment(Koment)

    ' The first two entries go to the form constructor, and entries 2 to 9 go to the Opis setters.
    Parametri1 = sInfo(0)
    Parametri2 = sInfo(1)

    Opis3 = sInfo(2)
    Opis4 = sInfo(3)
    Opis5 = sInfo(4)
    Opis6 = sInfo(5)
    Opis7 = sInfo(6)
    Opis8 = sInfo(7)
    Opis9 = sInfo(8)
    Opis10 = sInfo(9)

    ' Any value other than "D", including an empty string, appends the second text. The same
    ' KojaNabavna value is also sent unchanged as @KojaNabavna.
    If KojaNabavna = "D" Then
      Opis10 &= "PROSE^NA CENA PO DOKUMENT"
    Else
      Opis10 &= "POSLEDNA NABAVNA CENA"
    End If
    With cmd
      .Connection = cn
      ' CommandTimeout counts in seconds, and the value comes from the shared TekOpc options.
      .CommandTimeout = TekOpc.TimeOutGolem
      ' With StoredProcedure, SqlClient binds the parameters by name, so the order in which they
      ' are added does not matter to the procedure.
      .CommandType = CommandType.StoredProcedure
      .Parameters.Clear()
      .CommandText = sqlIzv
      ' Each block below follows the same rule: an empty string sends DBNull and any other value
      ' is sent. The numeric codes go through ObjVoInt, and text codes are sent as they are.
      If SifOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(SifOrgEd)))
      End If

      If KoiOrgEd = "" Then
        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
      End If

      If Pod1 = "" Then
        .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Pod1", ObjVoInt(Pod1)))
      End If
      If Pod2 = "" Then
        .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Pod2", ObjVoInt(Pod2)))
      End If

      If Pod3 = "" Then
        .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Pod3", ObjVoInt(Pod3)))
      End If
      If Pod4 = "" Then
        .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Pod4", ObjVoInt(Pod4)))
      End If
      If Pod5 = "" Then
        .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Pod5", ObjVoInt(Pod5)))
      End If

      If Drugo1 = "" Then
        .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
      End If

      If Drugo2 = "" Then
        .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
      End If

      If Drugo3 = "" Then
        .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
      End If

      If Drugo4 = "" Then
        .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
      End If

      If Drugo5 = "" Then
        .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
      End If

      If SifTip = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Tip", ObjVoInt(SifTip)))
      End If

      ' Convert.ToDateTime parses a non-empty date string with the current culture and throws
      ' FormatException if the text is not a date. The command is never run in that case.
      If DatOd = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatOd)))
      End If

      If DatDo = "" Then
        .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDo)))
      End If

      ' PoKojDatum, KojaNabavna and TekIst are sent even when empty, and they are never changed to
      ' DBNull.
      .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))

      ' The article and customer bounds are sent as text, so any range comparison is done in the
      ' procedure.
      If ArtOd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
      End If

      If ArtDo = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
      End If
      If KupOd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
      End If

      If KupDo = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
      End If

      If Kto = "" Then
        .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Kto", Kto))
      End If

      If Grupa = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
      End If
      If Podgr = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
      End If
      If Lokac = "" Then
        .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
      End If

      If TipKup = "" Then
        .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
      End If


      If KomIntKObjekt = "" Then
        .Parameters.Add(New SqlParameter("@Komint_Kobj", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Komint_Kobj", KomIntKObjekt))
      End If

      If Regioni = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
      End If

      If Brand = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Brand", ObjVoInt(Brand)))
      End If
      If KoiGradovi = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
      End If
      .Parameters.Add(New SqlParameter("@KojaNabavna", KojaNabavna))
      ' IIf returns Object, so the parameter gets either DBNull or the Pat string, with the same
      ' empty-means-null rule written inline.
      .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Pat)))
      .Parameters.Add(New SqlParameter("@KomercKako", TekIst))
      If TipDokProd = "" Then
        .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
      End If
    End With
    ' The title string is both a constructor argument and the form caption, and Parametri1 and
    ' Parametri2 go only to the constructor.
    Forma = New IzvPreglKomerc(sgRpt, sqlIzv, OrgEd, Parametri1, Parametri2)
    ' The unit code goes to the form as the raw string, while the procedure got it after ObjVoInt.
    Forma.gSifraOe = SifOrgEd
    Forma.Text = OrgEd
    Forma.OutPutNa = EkranPrinter
    ' "L" is the only orientation this method ever sets.
    Forma.Orientacija = Orientacija
    ' The prepared command is passed in before Startuvaj, so every parameter must already be added
    ' at this point.
    Forma.PostTekRep(cmd)
    ' The one-letter flags worked out at the top are passed in here: "D"/"N" from Stavki and
    ' "N"/"P" from GrpPoPatn.
    Forma.PrPoNabC(PrPoNot)
    Forma.GrpBy(GrupiraPoPato)
    Forma.Opis3456(Opis3, Opis4, Opis5, Opis6)
    Forma.Opis78910(Opis7, Opis8, Opis9, Opis10)
    ' Every setter above runs before this call, so any new form setting belongs above it.
    Forma.Startuvaj()

    ' Only "E" and "G" show the form from here. Any other EkranPrinter value leaves the output to
    ' what Startuvaj does with OutPutNa.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then
      Forma.Show()
    End If
  End Sub
End Class
