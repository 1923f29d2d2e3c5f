' Two shared report launchers turn the filter values from a report form into a stored-procedure
' call and a configured IzvPreglMater window. Both follow the same path. They first look up codes
' to build the caption texts Slog and Nad. They then add one SqlParameter per filter, with a blank
' string mapped to DBNull. Finally they create the report, hand it the command through PostTekRep,
' call Startuvaj and show the window only for "E" or "G" output. The methods share nothing but the
' connection cn and the timeout in TekOpc, so either can be called on its own.
Imports System.Data.SqlClient
Imports WTrgP.Modul
Imports Ctrl = System.Windows.Forms.Control
Imports FunkcieZaBaza

Partial Public Class IzvMater
    Public Shared Sub ListaIsporaka(ByVal EkranPrinter As String, ByVal TipNal As String, ByVal TipDok As String, ByVal OrgEd As String, ByVal PrOrgEd As String, _
    ByVal BrNalOd As String, ByVal BrNalDo As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatDokOd As String, _
    ByVal DatDokDO As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komint As String, ByVal VI As VlezIzlez, _
    ByVal Stavki As DaNe, ByVal Danok As DaNe, ByVal Za As String, ByVal KoiOE As String, ByVal SamoFisc As DaNe, ByVal Nivo As String, _
    ByVal KFNivo As DaNe, ByVal KFPrima As DaNe, ByVal Pat As String, ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal Podr As String, _
    ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, _
     ByVal KDrugo6 As String, ByVal KDrugo7 As String)

        Dim cmd As New SqlCommand
        Dim rpt As IzvPreglMater
        Dim KorisOpis As IzvPreglOpisi
        Dim Kup As KupuvacDobavuvac
        Dim FlaOpisi() As String
        Dim Greska As Greski

        ' These names are fixed for this list. TitlRpt is used both as the report title passed to
        ' the constructor and as the window caption at 290.
        Dim ImeReport As String = "crListaIsporaka", ImeProc As String = "sp_Lista_Isporaka", TitlRpt As String = "LISTA ZA ISPORAKA"
        Dim Slog As String
        Dim Nad As String
        ' OriPejsBi is passed to the report as its orientation at 292 and is not changed anywhere.
        ' VidiAkcija and VidiGodina are handed to AnalMatDok at 295.
        Dim OriPejsBi As String = "P", VidiAkcija As String, VidiGodina As String
        ' These defaults survive whenever the matching argument falls through every branch below.
        Dim KFPecFisc As String = "N"
        Dim SoDDV As String = "D"
        Dim Stav As String = "D"
        Dim Vl As String = "V"

        Kup = KupuvacDobavuvac.Kupuvac
        ' Example: VI = Izlez gives Kupuvac and Vlez gives Dobavuvac. Any other value, Site
        ' included, gives IKupIDob.
        If VI = VlezIzlez.Izlez Then
            Kup = KupuvacDobavuvac.Kupuvac
        ElseIf VI = VlezIzlez.Vlez Then
            Kup = KupuvacDobavuvac.Dobavuvac
        Else
            Kup = KupuvacDobavuvac.IKupIDob
        End If

        ' A DaNe value that is neither Da nor Ne leaves SoDDV and Stav at their "D" defaults.
        If Danok = DaNe.Da Then
            SoDDV = "D"
        ElseIf Danok = DaNe.Ne Then
            SoDDV = "N"
        End If
        If Stavki = DaNe.Da Then
            Stav = "D"
        ElseIf Stavki = DaNe.Ne Then
            Stav = "N"
        End If

        ' Example: Izlez gives "I". Site gives "", which becomes DBNull for @VlIzl at 193. A VI
        ' outside these three keeps "V".
        If VI = VlezIzlez.Vlez Then
            Vl = "V"
        ElseIf VI = VlezIzlez.Izlez Then
            Vl = "I"
        ElseIf VI = VlezIzlez.Site Then
            Vl = ""
        End If

        Slog = ""
        Nad = ""

        ' The SamoFisc choice reaches the procedure as @PecFisc at 216 and also supplies the first
        ' caption line of Slog.
        If SamoFisc = DaNe.Da Then
            KFPecFisc = "D"
            Slog = Slog & "samo pe~ateni na fiskalen"
        End If


        ' The lookup only feeds the caption. If Podigni returns False, the line is skipped
        ' silently, yet @Sifra_Prim is still sent at 127. KFPrima chooses both this caption
        ' wording and the @KFSifra_prim flag at 210.
        If PrOrgEd <> "" Then
            Dim baza As New BazaOrgEd
            If baza.Podigni(PrOrgEd, PodigniOpcii.Postoecki, Greska) Then
                If KFPrima = DaNe.Da Then
                    ' When the SamoFisc line was not added, Slog starts with vbCrLf. Slog.Trim at
                    ' 275 removes that leading break.
                    Slog = Slog & vbCrLf & "bez org.ed. prima: " & PrOrgEd & " " & baza.ImeOE
                Else
                    Slog = Slog & vbCrLf & "Org.ed. prima: " & PrOrgEd & " " & baza.ImeOE
                End If
            End If
        End If


        ' Only KDrugo6 and KDrugo7 get a caption; KDrugo1 to KDrugo5 go to the procedure and
        ' PopolniOpisi only. If only KDrugo7 resolves, Nad begins with vbCrLf, which Nad.Trim at
        ' 275 strips.
        If KDrugo6 <> "" Then
            Dim baza As New BazaKDrugo6
            If baza.Podigni(KDrugo6, PodigniOpcii.Postoecki, Greska) Then
                Nad = KDrugo6 & "  " & baza.Ime
            End If
        End If
        If KDrugo7 <> "" Then
            Dim baza As New BazaKDrugo7
            If baza.Podigni(KDrugo7, PodigniOpcii.Postoecki, Greska) Then
                Nad = Nad & vbCrLf & KDrugo7 & "  " & baza.Ime
            End If
        End If

        ' Parameters of a stored procedure are bound by name, so the order below does not matter.
        ' Each name must, however, match a parameter the procedure declares.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            ' This pattern repeats for every optional filter. An empty string sends DBNull so the
            ' procedure can treat the filter as absent; anything else is converted. Example:
            ' BrNalOd "" and BrNalDo "150" send DBNull and 150.
            If TipNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt32(TipNal)))
            End If

            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt32(TipDok)))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If

            ' KoiOE, Komint, Za, Nivo, KoiRegioni and KoiGradovi are passed as text without
            ' conversion, so their content reaches the procedure unchanged.
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            If PrOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prim", Convert.ToInt32(PrOrgEd)))
            End If


            If BrNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Od", Convert.ToInt32(BrNalOd)))
            End If

            If BrNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Nal_Do", Convert.ToInt32(BrNalDo)))
            End If


            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Convert.ToInt32(BrDokOd)))
            End If

            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Convert.ToInt32(BrDokDo)))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDO = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDO)))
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

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", CStr(Komint)))
            End If

            If Za = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Za", CStr(Za)))
            End If

            If Vl = "" Then
                .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@VlIzl", CStr(Vl)))
            End If

            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", CStr(Nivo)))
            End If
            ' The KF flags are either DBNull or "D". Any DaNe value other than Ne counts as set.
            If KFNivo = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_Nivo", "D"))
            End If

            If KFPrima = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@KFSifra_prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFSifra_prim", "D"))
            End If

            ' This parameter is never DBNull, because KFPecFisc holds only "D" or "N".
            .Parameters.Add(New SqlParameter("@PecFisc", KFPecFisc))


            ' Pat and the KDrugo codes are converted with Konv.ObjVoInt, while the BrNal and BrDok
            ' values above use Convert.ToInt32.
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            If KoiRegioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", KoiRegioni))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If
            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt((KDrugo2))))
            End If

            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt((KDrugo3))))
            End If
            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt((KDrugo4))))
            End If
            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt((KDrugo5))))
            End If
            If KDrugo6 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt((KDrugo6))))
            End If
            If KDrugo7 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt((KDrugo7))))
            End If
        End With

        ' Both captions are trimmed so that a stray leading line break from the builders above
        ' does not reach the report header.
        rpt = New IzvPreglMater(ImeReport, ImeProc, TitlRpt, Slog.Trim, Nad.Trim)
        ' OrgEd, KoiOE and Kup are copied into the report's g-fields, in addition to being sent as
        ' @Sifra_OE and @KoiOE.
        rpt.gSifraOe = OrgEd
        rpt.gGrupaOe = KoiOE
        rpt.gKupuvacDobavuvac = Kup

        rpt.ImaFlaOpisi = True
        KorisOpis = New IzvPreglOpisi
        ' This helper takes the filters in a fixed positional layout; empty strings and DaNe.Ne
        ' fill the slots this list does not use. SoDDV sits near the end. The FlaOpisi variable
        ' goes in through the argument list, and its value afterwards is given to the report at
        ' 289, with ImaFlaOpisi already True.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatDokOd, DatDokDO, BrDokOd, BrDokDo, DatNalOd, DatNalDo, BrNalOd, BrNalDo, _
        "", "", Komint, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", TipDok, "", "", "", TipNal, "", "", DaNe.Ne, "", KDrugo1, DaNe.Ne, _
        "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, _
        "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, KFNivo, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, _
        KoiRegioni, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
        "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", SoDDV, "", DaNe.Ne, "", FlaOpisi, "", "")
        rpt.FlaOpisi = FlaOpisi
        rpt.Text = TitlRpt
        rpt.OutPutNa = EkranPrinter
        rpt.Orientacija = OriPejsBi
        ' The fully built command is handed to the report before AnalMatDok and Startuvaj. PotrSur
        ' follows the same order of construct, configure, PostTekRep and Startuvaj.
        rpt.PostTekRep(cmd)

        rpt.AnalMatDok(SoDDV, Stav, VidiGodina, VidiAkcija, "", "", "", "", KakovReport.Kontrolen, "", "", DaNe.Da, "", Podr, "")

        rpt.Startuvaj()
        ' "E" and "G" open the report window here. Any other EkranPrinter value leaves it unshown
        ' by this method.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpt.Show()
        End If

    End Sub

    ''' <summary>
    ''' Two OrgEd codes (TOrgEd, POrgEd) and two TipDok codes (TTipDok, PTipDok) each go to a
    ''' separate parameter. ZbPoArt chooses the template, and Sifra_Art is sent only when given.
    ''' </summary>
    Public Shared Sub PotrSur(ByVal EkranPrinter As String, ByVal TOrgEd As String, ByVal POrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
    ByVal TTipDok As String, ByVal PTipDok As String, ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal Prikazi As String, _
    ByVal ZbPoArt As DaNe, ByVal BrProekt As String, ByVal Sifra_Art As String)

        Dim cmd As New SqlCommand
        Dim rpt As IzvPreglMater
        Dim Slog As String
        Dim Nad As String
        Dim Greska As Greski

        ' This is the default template. ZbPoArt = Da swaps it for crPotrosSurZb and sets Zb to
        ' "art"; Zb then goes to Startuvaj at 438, and stays "" otherwise.
        Dim ImeReport As String = "crPotrosSur", ImeProc As String = "sp_PotrosSurovini", TitlRpt As String = "DETALEN PREGLED NA RABOTNI NALOZI"

        Slog = ""
        Nad = ""
        Dim Zb As String = ""
        If ZbPoArt = DaNe.Da Then
            ImeReport = "crPotrosSurZb"
            Zb = "art"
        End If

        ' Slog collects the OrgEd and date lines, while Nad collects the TipDok, BrDok and
        ' BrProekt lines. Lines end with vbCrLf, and unlike ListaIsporaka nothing is trimmed
        ' before the report receives them.
        If TOrgEd <> "" Then
            Dim Baza As New BazaOrgEd
            If Baza.Podigni(TOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Slog = Slog & "Org.ed. tro{ok: " & TOrgEd & " " & Baza.ImeOE & vbCrLf
            End If
        End If

        If POrgEd <> "" Then
            Dim Baza As New BazaOrgEd
            If Baza.Podigni(POrgEd, PodigniOpcii.Postoecki, Greska) Then
                Slog = Slog & "Org.ed. proizv.: " & POrgEd & " " & Baza.ImeOE & vbCrLf
            End If
        End If

        If TTipDok <> "" Then
            Dim Baza As New BazaTipDok
            If Baza.Podigni(TTipDok, PodigniOpcii.Postoecki, Greska) Then
                Nad = Nad & "Tip.dok. tro{ok: " & TTipDok & " " & Baza.ImeDok & vbCrLf
            End If
        End If

        If PTipDok <> "" Then
            Dim Baza As New BazaTipDok
            If Baza.Podigni(PTipDok, PodigniOpcii.Postoecki, Greska) Then
                Nad = Nad & "Tip.dok. proizv.: " & PTipDok & " " & Baza.ImeDok & vbCrLf
            End If
        End If

        ' Only DatDokOd is checked, so DatDokDo must also be a valid date whenever DatDokOd is
        ' filled, or Convert.ToDateTime throws here. Both dates are printed as dd/MM/yyyy.
        If DatDokOd <> "" Then
            Slog = Slog & "od " & Convert.ToString(Format(Convert.ToDateTime(DatDokOd), "dd/MM/yyyy")) _
            & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDokDo), "dd/MM/yyyy")) & vbCrLf
        End If

        ' This caption depends on BrDokOd alone, so an empty BrDokDo leaves the part after "do"
        ' blank.
        If BrDokOd <> "" Then
            Nad = Nad & "br. na dokument od " & BrDokOd & " do" & BrDokDo
        End If

        ' The name comes from the shared BazaProekt.ImeDaj rather than a Podigni call like the
        ' lookups above, so it has no success check guarding the caption.
        If BrProekt <> "" Then
            Nad = Nad & vbCrLf & "Proekt:" & BrProekt.ToString & " - " & BazaProekt.ImeDaj(BrProekt)
        End If


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            ' The empty-to-DBNull rule is the same as in ListaIsporaka. Codes go through
            ' Konv.ObjVoInt and BrDok values through Convert.ToInt32.
            If TOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Tros", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Tros", Konv.ObjVoInt(TOrgEd)))
            End If

            If POrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Pvo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Pvo", Konv.ObjVoInt(POrgEd)))
            End If

            If TTipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Tros", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Tros", Konv.ObjVoInt(TTipDok)))
            End If

            If PTipDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Pvo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Pvo", Konv.ObjVoInt(PTipDok)))
            End If

            If BrDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_DokOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_DokOd", Convert.ToInt32(BrDokOd)))
            End If

            If BrDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_DokDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_DokDo", Convert.ToInt32(BrDokDo)))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            ' Prikazi is sent as is, so an empty Prikazi reaches @PvoTros as an empty string, not
            ' DBNull.
            .Parameters.Add(New SqlParameter("@PvoTros", Prikazi))


            If BrProekt = "" Then
                .Parameters.Add(New SqlParameter("@Broj_Proekt", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_Proekt", Konv.ObjVoInt(BrProekt)))
            End If

            ' When empty, Sifra_Art is left out of the call entirely instead of being sent as
            ' DBNull. The procedure then uses whatever default it declares for @Sifra_Art.
            If Sifra_Art <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art", Sifra_Art))
            End If

        End With

        ' The captions are passed untrimmed, so their trailing line breaks reach the report.
        rpt = New IzvPreglMater(ImeReport, ImeProc, TitlRpt, Slog, Nad)
        rpt.Text = TitlRpt
        rpt.OutPutNa = EkranPrinter
        rpt.PostTekRep(cmd)
        ' Startuvaj receives "" with the default template and "art" with crPotrosSurZb, keeping
        ' the template and argument paired as set at 319.
        rpt.Startuvaj(Zb)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpt.Show()
        End If

    End Sub

End Class
