' Two shared report launchers that each turn a set of string filter arguments into a
' stored-procedure SqlCommand and hand it to an IzvPreglKomerc report form. Both follow the same
' order: they map enum options to one-letter flags, build the header description text, and fill
' the command on the shared connection cn with the TekOpc.TimeOutGolem timeout. They then create
' the form, pass it the command through PostTekRep, make a report-specific setup call, and call
' Startuvaj, showing the form only for output "E" or "G". An empty filter string is sent as
' DBNull.Value, so the procedure receives SQL NULL for it.
Imports System.Data.SqlClient
Imports System.Math
Imports WTrgP.Cas
Imports WTrgP.ModDatbirano

Partial Public Class IzvKomerc

#Region "Izvestaj Prodazni ceni"
    ''' <summary>
    ''' Launches the report backed by sp_Prod_PlanProd. Filter codes that the procedure takes as
    ''' numbers go through Konv.ObjVoInt, and dates go through Konv.ObjVoDate; every other filter is
    ''' passed as text. Header lines come from IzvPreglOpisi.PopolniOpisi, plus the supplier line
    ''' built from Konto when that lookup succeeds.
    ''' </summary>
    Public Shared Sub ProdGodPlan(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
                                  ByVal DatOd As String, ByVal DatDo As String, _
                                  ByVal ArtOd As String, ByVal ArtDo As String, _
                                  ByVal KupOd As String, ByVal KupDo As String, _
                                  ByVal Podred As PodreduvanjeKomerc, _
                                  ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
                                  ByVal Lokac As String, ByVal TipKup As String, _
                                  ByVal Brand As String, ByVal KPod1 As String, ByVal KPod2 As String, _
                                  ByVal TipDokProd As String, ByVal KoiPat As String, _
                                  ByVal Gradovi As String, ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, _
                                  ByVal SifTip As String, ByVal Regioni As String, ByVal KomercKako As String, ByVal PoKojDatum As String, _
                                  ByVal Stavki As DaNe, ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, _
                                  ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String)


        ' The command is only filled here; it reaches the form through PostTekRep before Startuvaj
        ' is called.
        Dim cmdNov As New SqlCommand

        Dim frmIzvestaj As IzvPreglKomerc
        ' naziv and sNazSP both go to the form constructor, so the report name and the procedure
        ' name are tied together here.
        Dim naziv As String = "crProdGodPlan"
        Dim sNazSP As String = "sp_Prod_PlanProd"

        ' Used both as the title passed to the constructor and as the form's Text.
        Dim FNaziv As String = "GODI[EN PLAN I OSTVARENA PRODA@BA"
        ' "S" is the default sort code and becomes "A" only for PodreduvanjeKomerc.PoIme; the same
        ' value goes to @Podred and to SamoPodred, so the procedure and the form agree on the
        ' ordering.
        Dim Podreduvanje As String = "S"
        ' Landscape code for this report; NabMarza uses "P".
        Dim Orient As String = "L"
        Dim infoOpis1 As String = ""
        Dim infoOpis2 As String = ""
        ' Detail flag: stays "D" unless Stavki is DaNe.Ne, and it is given to the form through
        ' PrPoNabC.
        Dim sPodDet As String = "D"
        ' Declared without a size and passed into PopolniOpisi; whatever it holds afterwards is
        ' assigned to FlaOpisi.
        Dim FlOpisi() As String
        ' Receives error information from Podigni; this method does not read it afterwards.
        Dim Greska As Greski

        If Stavki = DaNe.Ne Then sPodDet = "N"

        If Podred = PodreduvanjeKomerc.PoIme Then
            Podreduvanje = "A"
        End If

        If Not Konto = "" Then
            Dim oKP As New BazaKomint
            ' The lookup is keyed by Konto, the same code the text shows. infoOpis1 stays empty
            ' unless Konto is set and Podigni returns True.
            Dim Shema As Boolean = oKP.Podigni(Konto, PodigniOpcii.Postoecki, Greska)
            If Shema Then
                infoOpis1 = "Dobavuva~: " & Konto & "  " & oKP.ImeKup
            End If
        End If

        With cmdNov

            ' Uses the shared connection cn rather than opening a connection of its own.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sNazSP
            ' VB's IIf evaluates both branches, so Konv.ObjVoInt(OrgEd) runs even when OrgEd is ""
            ' and its result is discarded. For example, OrgEd "" sends NULL and OrgEd "12" sends
            ' 12.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))

            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' Each date bound is independent, so DatOd "" with DatDo set sends NULL for @Datum_Od
            ' and a date for @Datum_Do.
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            ' KPod1 to KPod5 map to @Pod1 to @Pod5 by position. KPod3 is the third one, even
            ' though it comes later in the argument list than KPod1 and KPod2.
            .Parameters.Add(New SqlParameter("@Pod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@Pod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@Pod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@Pod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@Pod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))

            ' APod1 to APod5 are sent as @Drugo1 to @Drugo5, which is the same parameter set that
            ' NabMarza fills from its Drugo arguments.
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@Drugo5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))

            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))

            .Parameters.Add(New SqlParameter("@KoiPat", IIf(KoiPat = "", DBNull.Value, KoiPat)))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Konto = "", DBNull.Value, Konto)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            ' These three are added without the empty check, so an empty KomercKako or PoKojDatum
            ' reaches the procedure as an empty string rather than NULL.
            .Parameters.Add(New SqlParameter("@Podred", Podreduvanje))
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            ' The starts-with option and its digit count are sent only while the option is ticked.
            If PocnuvaSo = DaNe.Da Then
                ' When the option is unticked, both parameters are left off the command entirely
                ' instead of being sent as NULL.
                .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlParameter("@KolkuMesta", Konv.ObjVoInt(KolkuMesta)))
            End If
        End With
        ' infoOpis2 is always empty in this method, so only the supplier line can reach the
        ' constructor's description text.
        frmIzvestaj = New IzvPreglKomerc(naziv, sNazSP, FNaziv, infoOpis1, infoOpis2)
        ' Tells the form to use the FlaOpisi array for its description lines.
        frmIzvestaj.ImaFlaOpisi = True
        Dim oOpis As New IzvPreglOpisi

        ' Arguments are matched by position only. Adding or moving a filter therefore means
        ' keeping every later "" and DaNe.Ne slot in its place, or the values shift into the wrong
        ' descriptions.
        oOpis.PopolniOpisi(OrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, _
                           KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", _
                           Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", _
                           TipDokProd, "", "", "", Brand, DaNe.Ne, "", _
                           KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", _
                           KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", _
                           KPod5, DaNe.Ne, "", "", DaNe.Ne, "", _
                           "", DaNe.Ne, KoiPat, Lokac, DaNe.Ne, "", _
                           DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, _
                           APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", _
                           APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", _
                           APod5, DaNe.Ne, "", "", DaNe.Ne, "", _
                           "", DaNe.Ne, "", "", "", "", _
                           "", PoKojDatum, KomercKako, "", "", "", _
                           "", "", "", DaNe.Ne, "", FlOpisi, "", "")
        ' Must follow PopolniOpisi so that the form receives the array after that call has run.
        frmIzvestaj.FlaOpisi = FlOpisi
        frmIzvestaj.Text = FNaziv
        frmIzvestaj.Orientacija = Orient

        frmIzvestaj.OutPutNa = EkranPrinter
        ' The command is attached before the sort and detail flags are set and before Startuvaj,
        ' which keeps the order in which the form receives its inputs.
        frmIzvestaj.PostTekRep(cmdNov)
        frmIzvestaj.SamoPodred(Podreduvanje)
        frmIzvestaj.PrPoNabC(sPodDet)
        frmIzvestaj.Startuvaj()
        ' For any other output code, Startuvaj still runs but the form is not shown. The VB Or
        ' evaluates both comparisons, which has no side effects here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmIzvestaj.Show()
    End Sub
#End Region

#Region "Izvestaj Nabavna marza"
    ''' <summary>
    ''' Launches the report backed by sp_Nabavki. Organisational unit, Pod, type and brand codes go
    ''' through Konv.TxtVoInt16, Drugo codes through Konv.ObjVoInt, and dates through
    ''' Convert.ToDateTime. Header text comes from DajKoment and PolniKoment through the shared
    ''' sInfo array rather than from IzvPreglOpisi.
    ''' </summary>
    Public Shared Sub NabMarza(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                   ByVal DatOd As String, ByVal DatDo As String, _
                                   ByVal ArtOd As String, ByVal ArtDo As String, _
                                   ByVal KupOd As String, ByVal KupDo As String, _
                                   ByVal Podred As PodreduvanjeKomerc, _
                                   ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
                                   ByVal Lokac As String, ByVal TipKup As String, _
                                   ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                               ByVal Razbij As DaNe, ByVal KoiGradovi As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                               ByVal SifTip As String, ByVal Regioni As String, ByVal PoKojDatum As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
                         ByVal Stavki As DaNe)


        Dim cmdNov As New SqlCommand
        ' A trimmed string copy of TekParam.Cena1SoDanok, passed to the form as the second
        ' argument of NabMar.
        Dim Cena1Nabavna As String
        Dim frmIzvestaj As IzvPreglKomerc
        Dim naziv As String = "crNabMarza"
        Dim sNazSP As String = "sp_Nabavki"
        Dim FNaziv As String = "NABAVKA SO ZASTAPENOST NA MAR@A"
        Dim Podreduvanje As String = "S"
        ' "D" unless Razbij is DaNe.Ne; it is always sent as @RazbijSostav.
        Dim sRazbivajSostav As String = "D"
        Dim Orient As String = "P"
        Dim infoOpis1 As String = ""
        Dim infoOpis2 As String = ""
        ' Holds the Stavki detail flag ("D" or "N"), not a description line, even though the
        ' infoOpis3 to infoOpis6 lines below carry header text.
        Dim sOpis3 As String = "D"
        Dim infoOpis3 As String = ""
        Dim infoOpis4 As String = ""
        Dim infoOpis5 As String = ""
        Dim infoOpis6 As String = ""

        If Podred = PodreduvanjeKomerc.PoIme Then
            Podreduvanje = "A"
        End If

        If Razbij = DaNe.Ne Then
            sRazbivajSostav = "N"
        End If
        If Stavki = DaNe.Ne Then sOpis3 = "N"
        Cena1Nabavna = TekParam.Cena1SoDanok.ToString.Trim
        ' DajKoment takes the filters by position, with a long tail of "" slots.
        ' PolniKoment(Koment) must run after it and before sInfo is read, because the six header
        ' lines are taken from sInfo(0) to sInfo(5) straight afterwards.
        DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, _
               Konto, Grupa, Podgr, TipKup, Brand, Pod1, Pod2, _
               "", "", "", "", "", "", "", "", "", "", _
               "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)

        infoOpis1 = sInfo(0)
        infoOpis2 = sInfo(1)
        infoOpis3 = sInfo(2)
        infoOpis4 = sInfo(3)
        infoOpis5 = sInfo(4)
        infoOpis6 = sInfo(5)

        With cmdNov
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sNazSP
            ' The NULL test here uses the converted number rather than the text, so the unit is
            ' sent as NULL whenever Konv.TxtVoInt gives 0, not only when SifOrgEd is "".
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            ' Drugo codes use Konv.ObjVoInt, not the Int16 conversion applied to the Pod codes
            ' above.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws a FormatException
                ' for text it cannot read, so a malformed date stops the method before the form is
                ' created.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' Sent unconditionally, so an empty PoKojDatum reaches the procedure as an empty
            ' string.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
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


            If Podreduvanje = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", Podreduvanje))
            End If


            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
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

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            ' Always present, holding either "D" or "N".
            .Parameters.Add(New SqlParameter("@RazbijSostav", sRazbivajSostav))

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

        End With
        ' The first two sInfo lines become the form's description text; the other four are passed
        ' later through Opis3456.
        frmIzvestaj = New IzvPreglKomerc(naziv, sNazSP, FNaziv, infoOpis1, infoOpis2)
        frmIzvestaj.Text = FNaziv
        frmIzvestaj.Orientacija = Orient

        frmIzvestaj.OutPutNa = EkranPrinter
        frmIzvestaj.PostTekRep(cmdNov)
        ' NabMar gets the sort code, the price text and the detail flag, and Opis3456 gets the
        ' remaining header lines. Both calls come after PostTekRep and before Startuvaj.
        frmIzvestaj.NabMar(Podreduvanje, Cena1Nabavna, sOpis3)
        frmIzvestaj.Opis3456(infoOpis3, infoOpis4, infoOpis5, infoOpis6)
        frmIzvestaj.Startuvaj()

        ' As in ProdGodPlan, only output "E" or "G" shows the form, while Startuvaj has already
        ' run for every output code.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frmIzvestaj.Show()
    End Sub
#End Region

End Class
