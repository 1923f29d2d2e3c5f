' Runs a stored-procedure analytics report for a single article and opens it in a report window.
' The method first requires an article code, then turns enum options into single-letter flags and
' looks up master records to build description text for the report header. It fills one SqlCommand
' with a parameter for every filter, sending DBNull wherever a filter string is empty. Finally it
' hands the descriptions and the command to an IzvPreglMater instance, calls Startuvaj and shows
' the window for screen outputs.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class IzvMater
    Public Shared Sub AAnalMatArt(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal PrOrgEd As String, ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komint As String, ByVal VI As VlezIzlez, ByVal Za As String, ByVal ArtOd As String, ByVal Dobav As String, ByVal Grupa As String, ByVal Podg As String, ByVal Lokacija As String, ByVal MU As MaterUsl, ByVal KoiOE As String, ByVal KojaGOrgEd As String, ByVal SamoFisc As DaNe, ByVal Nivo As String, ByVal KFNivo As DaNe, ByVal Pat As String, ByVal SifMest As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal NemaKomint As DaNe, ByVal NemaPatnik As DaNe, ByVal [Operator] As String, ByVal wKomerc As String, ByVal PoKojDatum As String, ByVal KoiGradovi As String, ByVal Spremil As String, ByVal Prevoznik As String, ByVal RabPlak As DaNe, ByVal RabKol As DaNe, ByVal RabAkc As DaNe, ByVal VkRab As Decimal, ByVal PlakRab As Decimal, ByVal KolRab As Decimal, ByVal AkcRab As Decimal, ByVal PlakRabDo As Decimal, ByVal KolRabDo As Decimal, ByVal AkcRabDo As Decimal, ByVal KtoAnal As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String, ByVal Brend As String, ByVal DogBr As String, ByVal SifReg As String)
        ' The article code is mandatory: the message key is reported and the method returns before
        ' any lookup, command or window is created.
        If ArtOd = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If
        Dim Matrica() As String
        Dim IzvestajEtiketaBr As String = "crNemaTakov"
        ' This name is both the CommandText of the stored procedure and an argument to the
        ' IzvPreglMater constructor, so both must change together.
        Dim IzvestajNaziv As String = "sp_Anal_Promet_Art"
        Dim MaticenIzvestaj As IzvPreglMater
        Dim NaslovIzvestaj As String
        ' Passed unchanged to Orientacija before the report starts.
        Dim tOrientation As String = "P"
        Dim tOpis As String = ""
        Dim tOpis0 As String = ""
        Dim tOpis1 As String = ""
        Dim tOpis6 As String = ""
        Dim tVlezIzlez As String = "V"
        Dim tMatUsl As String = "M"
        Dim PecFisc As String = "N"
        Dim KupDob As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
        Dim KojOpis As IzvIfcKom = New IzvIfcKom()
        Dim cmd As SqlCommand = New SqlCommand
        Dim NemaKom As String = "N"
        Dim NemaPat As String = "N"
        Dim SoRab As String = "D"
        Dim SoPlak As String = "N"
        Dim SoKol As String = "N"
        Dim SoAkc As String = "N"
        Dim Err As Greski
        If RabPlak = DaNe.Da Then SoPlak = "D"
        If RabKol = DaNe.Da Then SoKol = "D"
        If RabAkc = DaNe.Da Then SoAkc = "D"

        ' These become @NemaKomint and @NemaPatnik, which are always sent as "D" or "N" and never
        ' as DBNull.
        If NemaKomint = DaNe.Da Then NemaKom = "D"
        If NemaPatnik = DaNe.Da Then NemaPat = "D"
        If VI = VlezIzlez.Izlez Then
            KupDob = KupuvacDobavuvac.Kupuvac
        ElseIf VI = VlezIzlez.Vlez Then
            KupDob = KupuvacDobavuvac.Dobavuvac
        Else
            KupDob = KupuvacDobavuvac.IKupIDob
        End If
        ' Any MaterUsl value other than Materijali or Uslugi gives "X", which is later sent to
        ' @MatUsl as DBNull instead of a letter.
        If MU = MaterUsl.Materijali Then
            tMatUsl = "M"
        ElseIf MU = MaterUsl.Uslugi Then
            tMatUsl = "U"
        Else
            tMatUsl = "X"
        End If
        ' Site clears the flag so @VlIzl is sent as DBNull; a VI value matching none of the three
        ' checks keeps the default "V".
        If VI = VlezIzlez.Vlez Then tVlezIzlez = "V"
        If VI = VlezIzlez.Izlez Then tVlezIzlez = "I"
        If VI = VlezIzlez.Site Then tVlezIzlez = ""
        ' A "D" here goes both to @PecFisc and, as a resource text, into the first description
        ' block.
        If SamoFisc = DaNe.Da Then
            PecFisc = "D"
            tOpis0 = tOpis0 + resOpisi.GetStrRob("rt-samo_pec_fisk")
        End If
        ' Each lookup below uses Podigni with PodigniOpcii.Postoecki and appends code and name
        ' only when it returns True; if a code is not found its description line is silently
        ' omitted, but the same code is still sent to the procedure as a filter.
        If PrOrgEd <> "" Then
            Dim oOrgEd As BazaOrgEd = New BazaOrgEd
            If oOrgEd.Podigni(PrOrgEd, PodigniOpcii.Postoecki, Err) Then
                ' tOpis0 collects the header lines: fiscal-only text, receiving unit and analytic
                ' account.
                tOpis0 = tOpis0 + vbCrLf + resOpisi.GetStrRob("orged-pren") + PrOrgEd + " " + oOrgEd.ImeOE
            End If
        End If
        If KtoAnal <> "" Then
            Dim OAnal As BazaAnal = New BazaAnal
            If OAnal.Podigni(KtoAnal, PodigniOpcii.Postoecki, Err) Then
                tOpis0 = tOpis0 + vbCrLf + KtoAnal + " " + OAnal.ImeAnal
            End If
        End If
        If Dobav <> "" Then
            Dim oKup As BazaKomint = New BazaKomint
            If oKup.Podigni(Dobav, PodigniOpcii.Postoecki, Err) Then
                ' Dobav is described as the supplier here and is also sent to the procedure as
                ' @Kto.
                tOpis1 = tOpis1 + resOpisi.GetStrRob("fa-dob") + Dobav + " " + oKup.ImeKup
            End If
        End If
        If Grupa <> "" Then
            Dim oGrupa As BazaGrupi = New BazaGrupi
            If oGrupa.Podigni(Grupa, PodigniOpcii.Postoecki, Err) Then
                ' The group line ends with a line break and the subgroup line starts with one, so
                ' when both are found a blank line separates them, e.g. "G1 name", empty line, "P1
                ' name".
                tOpis1 = tOpis1 + vbCrLf + Grupa + " " + oGrupa.ImeGrupa + vbCrLf
            End If
        End If
        If Podg <> "" Then
            Dim oPodgrupa As BazaPodgrupi = New BazaPodgrupi
            If oPodgrupa.Podigni(Podg, PodigniOpcii.Postoecki, Err) Then
                tOpis1 = tOpis1 + vbCrLf + Podg + " " + oPodgrupa.ImePodGr
            End If
        End If
        If Prevoznik <> "" Then
            Dim oPrevoz As BazaPrevoznik = New BazaPrevoznik
            If oPrevoz.Podigni(Prevoznik, PodigniOpcii.Postoecki, Err) Then
                ' Carrier and Spremil lines go into tOpis, which is placed between tOpis1 and
                ' tOpis6 in the second description.
                tOpis = tOpis + vbCrLf + Prevoznik + " " + oPrevoz.ImePrev
            End If
        End If
        If Spremil.Trim <> "" Then
            tOpis = tOpis + vbCrLf + resOpisi.GetStrRob("fa-spremil") + Spremil
        End If
        If KDrugo6 <> "" Then
            Dim olok As BazaKDrugo6 = New BazaKDrugo6
            If olok.Podigni(KDrugo6, PodigniOpcii.Postoecki, Err) Then
                ' This assigns rather than appends, so it must run before the KDrugo7, operator
                ' and DogBr lines that add to tOpis6.
                tOpis6 = KDrugo6 + "  " + olok.Ime
            End If
        End If
        If KDrugo7 <> "" Then
            Dim olok As BazaKDrugo7 = New BazaKDrugo7
            If olok.Podigni(KDrugo7, PodigniOpcii.Postoecki, Err) Then
                tOpis6 = tOpis6 + vbCrLf + KDrugo7 + "  " + olok.Ime
            End If
        End If
        If [Operator].Trim <> "" Then
            tOpis6 = tOpis6 + vbCrLf + [Operator].Trim
        End If
        If DogBr <> "" Then
            tOpis6 = tOpis6 + vbCrLf + resOpisi.GetStrRob("fa-dogbr") + " " + DogBr
        End If
        ' The command uses the shared connection cn and the larger timeout from TekOpc, and it
        ' calls the stored procedure named above rather than running SQL text.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = IzvestajNaziv
            ' Each filter follows one rule: an empty string becomes DBNull, otherwise the text is
            ' converted; Convert.ToInt32 and Convert.ToDateTime throw on text they cannot parse,
            ' and nothing here catches that, so the exception leaves AAnalMatArt before the window
            ' is created.
            If TipNal = "" Then .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            If TipDok = "" Then .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            If KoiOE = "" Then .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            If PrOrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
            If BrNalOd = "" Then .Parameters.Add(New SqlParameter("@Broj_Nal_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            If BrNalDo = "" Then .Parameters.Add(New SqlParameter("@Broj_Nal_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            If BrDokOd = "" Then .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            If BrDokDo = "" Then .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            If DatDokOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            If DatDokDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            If DatNalOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            If DatNalDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            If Dobav = "" Then .Parameters.Add(New SqlParameter("@Kto", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kto", Dobav))
            If Komint = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            ' The condition is written the other way round from the other lines but keeps the same
            ' empty-to-DBNull rule, with the value converted by Konv.ObjVoInt.
            If wKomerc <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc))) Else .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            ' PoKojDatum is passed as given, even when empty, unlike the filters around it.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If Za = "" Then .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Za", Za))
            If tVlezIzlez = "" Then .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@VlIzl", tVlezIzlez))
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            ' The same article code is sent as both lower and upper bound, so the procedure sees a
            ' one-article range, e.g. ArtOd "100" gives Od "100" and Do "100".
            If ArtOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtOd))
            If Grupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podg = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            If Lokacija = "" Then .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            If tMatUsl = "X" Then .Parameters.Add(New SqlParameter("@MatUsl", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@MatUsl", tMatUsl))
            If Nivo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            ' Only the Ne choice gives DBNull; any other DaNe value sends "D".
            If KFNivo = DaNe.Ne Then .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
            ' Always "D" or "N", set earlier from SamoFisc.
            .Parameters.Add(New SqlParameter("@PecFisc", PecFisc))
            If Pat = "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            If SifMest = "" Then .Parameters.Add(New SqlParameter("@Sifra_Mest", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Mest", Konv.ObjVoInt(SifMest)))
            If Drugo1 = "" Then .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            If Drugo2 = "" Then .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            If Drugo3 = "" Then .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            If Drugo4 = "" Then .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            If Drugo5 = "" Then .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            If Drugo6 = "" Then .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            If Drugo7 = "" Then .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            If [Operator] = "" Then .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Oper", [Operator]))
            .Parameters.Add(New SqlParameter("@NemaKomint", NemaKom))
            .Parameters.Add(New SqlParameter("@NemaPatnik", NemaPat))
            If KoiGradovi = "" Then .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            If Prevoznik = "" Then .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Prev", Prevoznik))
            ' The trimmed value is sent, matching the trimmed test used for the description line.
            If Spremil.Trim = "" Then .Parameters.Add(New SqlParameter("@Spremil", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Spremil", Spremil.Trim))
            If KtoAnal = "" Then .Parameters.Add(New SqlParameter("@Kto_Anal", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kto_Anal", KtoAnal))
            If KDrugo1 = "" Then .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            If KDrugo2 = "" Then .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            If KDrugo3 = "" Then .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            If KDrugo4 = "" Then .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            If KDrugo5 = "" Then .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            If KDrugo6 = "" Then .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            If KDrugo7 = "" Then .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
            If Brend = "" Then .Parameters.Add(New SqlParameter("@Sifra_drg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_drg", Brend))
            ' IIf returns Object, so either DBNull or the string fits the parameter value.
            .Parameters.Add(New SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
            .Parameters.Add(New SqlParameter("@Sifra_Reg", IIf(SifReg = "", DBNull.Value, Konv.ObjVoInt(SifReg))))
        End With
        ' The article code is part of the window title as well as the filter.
        NaslovIzvestaj = "MATERIJALNA ANALITIKA NA ARTIKL " + ArtOd
        ' The first description is the trimmed header block; the second joins tOpis1, tOpis and
        ' tOpis6 and trims the result, so leading or trailing breaks from empty parts disappear,
        ' e.g. only Spremil set yields just that line.
        MaticenIzvestaj = New IzvPreglMater(IzvestajEtiketaBr, IzvestajNaziv, NaslovIzvestaj, tOpis0.Trim, (tOpis1 + tOpis + vbCrLf + tOpis6.Trim).Trim)
        MaticenIzvestaj.ImaFlaOpisi = True
        Dim PopolniOpis As IzvPreglOpisi = New IzvPreglOpisi()
        ' The remaining filter descriptions come from the shared PopolniOpisi, which takes this
        ' report's filters by position with empty strings and DaNe.Ne for filters the report does
        ' not have; any change to its signature must be matched argument by argument here.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDo, BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, "", "", "", DaNe.Ne, Komint, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipDok, "", "", "", TipNal, "", "", DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, KFNivo, "", DaNe.Ne, KoiGradovi, SifReg, DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, "", "", "", "", wKomerc, "", "", DaNe.Ne, "", Matrica, "", "")
        ' Matrica has been passed to PopolniOpisi in the call above and is then attached as the
        ' report's filter descriptions, which ImaFlaOpisi enables.
        MaticenIzvestaj.FlaOpisi = Matrica
        MaticenIzvestaj.gSifraOe = OrgEd
        MaticenIzvestaj.gGrupaOe = KoiOE
        MaticenIzvestaj.Text = NaslovIzvestaj
        ' EkranPrinter is passed on as the output target and also decides below whether the window
        ' is shown.
        MaticenIzvestaj.OutPutNa = EkranPrinter
        MaticenIzvestaj.Orientacija = tOrientation
        ' The window receives the fully parameterised command through PostTekRep, and only then is
        ' Startuvaj called, after every property above has been set.
        MaticenIzvestaj.PostTekRep(cmd)
        MaticenIzvestaj.Startuvaj()
        ' Only the "E" and "G" outputs show the window here; with any other value the report is
        ' started but the window is not shown by this method.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            MaticenIzvestaj.Show()
        End If

    End Sub

End Class
