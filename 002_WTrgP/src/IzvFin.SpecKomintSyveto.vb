' Builds and launches a customer or supplier specification report. Each filter argument that is
' not empty does two things: it adds a line to one of several caption strings, and it becomes a
' typed parameter of a stored-procedure command. Each empty filter is sent as DBNull. The command,
' the title and the trimmed captions are then handed to an IzvPreglFin form, which is started and,
' for screen-type output, shown.
Imports System.Data.SqlClient
Imports WTrgP.Baza
Imports WTrgP.Tabeli
Imports WTrgP.KonstantiEnum
Imports WTrgP.izvestai
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvFin

    ''' <summary>
    ''' Every filter arrives as a string where "" means no filter. The caption text is gathered into
    ''' separate buckets before the command is built: moment holds dates, salesperson and groups;
    ''' komint holds the unit and code range; pod holds Pod1–Pod5; tip holds TipKup; val holds the
    ''' currency; divOpis holds Div, Pod6 and Pod7. Code lookups affect only the caption, never
    ''' which parameters are sent.
    ''' </summary>
    Shared Sub SpecKomint_Syveto(ByVal EkranPrinter As String, ByVal KomintOd As String, _
        ByVal KomintDo As String, ByVal SifOrgEd As String, ByVal Konto As String, _
        ByVal KupDob As KupuvacDobavuvac, ByVal DatDokOd As String, ByVal DatDokDo As String, _
        ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal TipKup As String, _
        ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pat As String, _
        ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
        ByVal SifTip As String, ByVal KomercKako As String, _
        ByVal KojaVal As String, ByVal Div As String, _
        ByVal Pod6 As String, ByVal Pod7 As String, _
        ByVal GrKup As String, ByVal PatKomintPat As DaNe, ByVal Zemja As String)

        ' m and Proc are both passed to the form constructor at the end, and Proc is also the
        ' CommandText, so the same procedure name goes to the form and to the command.
        Dim m As String = "crPrSpecKomSyveto"
        Dim Proc As String = "sp_Specif_Komint_Dev_SYVETO"
        Dim Cmd As New SqlCommand
        Dim Opis As String
        Dim Gre As Greski

        Dim moment As String = ""
        Dim komint As String = ""
        ' The orientation is fixed here and copied to the form unchanged; no argument can alter
        ' it.
        Dim Orientacija As String = "P"
        Dim patnik As String = ""
        Dim tipA As String = ""
        Dim pod As String = ""
        Dim tip As String = ""
        Dim val As String = ""
        Dim divOpis As String = ""

        ' This converts the DaNe flag into the one-letter string sent as @PatOdKomintPat: DaNe.Da
        ' gives "D", and any other value keeps "N".
        Dim komintPat As String = "N"
        If PatKomintPat = DaNe.Da Then
            komintPat = "D"
        End If

        Dim SifraZa As String
        Dim frm As IzvPreglFin
        ' KupDob picks both the report title and @Sifra_Za: Kupuvac gives "1", and every other
        ' value gives "2".
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            Opis = UCase(resOpisi.GetStrRob("rt-speckup"))
            SifraZa = "1"
        Else
            Opis = UCase(resOpisi.GetStrRob("rt-specdob"))
            SifraZa = "2"
        End If

        ' Because the test uses Or, a range open on one side still produces caption text; the
        ' missing end is passed to Konv.DateTimeVoDat as an empty string.
        If DatDokOd <> "" Or DatDokDo <> "" Then
            moment = resOpisi.GetStrRob("p-dok_od") + Konv.DateTimeVoDat(DatDokOd) + resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatDokDo)
        End If

        ' This appends to moment. When both date ranges are given, both show in the caption,
        ' and the procedure gets all four dates.
        If DatNalOd <> "" Or DatNalDo <> "" Then
            ' When no document dates were given, moment starts with a bare vbCrLf here; the
            ' moment.Trim at the form constructor removes it.
            moment = moment + vbCrLf + "nalozi od " + Konv.DateTimeVoDat(DatNalOd) + resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatNalDo)
        End If

        '1.Patnici
        Dim Pt As BazaPatnici
        ' The caption line is added only when the Podigni lookup returns True, but @Sifra_Pat is
        ' still sent from Pat even if the lookup fails.
        If Pat <> "" Then
            Dim Zabeleska As String
            Pt = New BazaPatnici
            If Pt.Podigni(Pat, PodigniOpcii.Postoecki, Gre) = True Then
                ' Only "I" gives the " (I)" note. Any other KomercKako, including "", gives "
                ' (T)", while the raw value goes to @KomercKako.
                If KomercKako = "I" Then
                    Zabeleska = " (I)"
                Else
                    Zabeleska = " (T)"
                End If
                moment = moment + vbCrLf + Pat + " " + Pt.Ime + Zabeleska
            End If
        End If

        ' 1.1 Grupi na Komintenti-Objekti
        If GrKup <> "" Then
            ' The group filter is shown as typed, with no lookup, and is sent unchanged as @GrKup.
            moment = moment + vbCrLf + "Grupi na Komintenti-Objekti: " + GrKup
        End If

        '2.Nosiot
        Dim OE As BazaOrgEd
        ' The organisational unit line goes into komint ahead of the code range, so the unit
        ' appears first in that caption.
        If SifOrgEd <> "" Then
            OE = New BazaOrgEd
            If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Gre) = True Then
                komint = komint + SifOrgEd + " " + OE.ImeOE + vbCrLf
            End If
        End If

        '3.
        If KomintOd <> "" Or KomintDo <> "" Then
            ' For example, KomintOd "100" and KomintDo "" still give a line: the resource label,
            ' then "100", then the "p-do" label with nothing after it.
            komint = komint _
                + resOpisi.GetStrRob("sifraod") + KomintOd + resOpisi.GetStrRob("p-do") + KomintDo + vbCrLf
        End If

        '4.
        Dim Odd As BazaKDrugo1
        ' Pod1 through Pod5 follow the same pattern. Each successful lookup appends the "p-bez"
        ' text, the code and the name, in order 1 to 5, and a failed lookup only drops that
        ' caption line.
        If Pod1 <> "" Then
            Odd = New BazaKDrugo1
            If Odd.Podigni(Pod1, PodigniOpcii.Postoecki, Gre) = True Then
                pod = pod + resOpisi.GetStrRob("p-bez") + Pod1 + " " + Odd.Ime + vbCrLf
            End If
        End If

        '5.
        Dim Ott As BazaKDrugo2
        If Pod2 <> "" Then
            Ott = New BazaKDrugo2
            If Ott.Podigni(Pod2, PodigniOpcii.Postoecki, Gre) = True Then
                pod = pod + resOpisi.GetStrRob("p-bez") + Pod2 + " " + Ott.Ime + vbCrLf
            End If
        End If

        '6.
        Dim Oat As BazaKDrugo3
        If Pod3 <> "" Then
            Oat = New BazaKDrugo3
            If Oat.Podigni(Pod3, PodigniOpcii.Postoecki, Gre) = True Then
                pod = pod + resOpisi.GetStrRob("p-bez") + Pod3 + " " + Oat.Ime + vbCrLf
            End If
        End If

        '7.
        Dim Odat As BazaKDrugo4
        If Pod4 <> "" Then
            Odat = New BazaKDrugo4
            If Odat.Podigni(Pod4, PodigniOpcii.Postoecki, Gre) = True Then
                pod = pod + resOpisi.GetStrRob("p-bez") + Pod4 + " " + Odat.Ime + vbCrLf
            End If
        End If

        '8.
        Dim Ooat As BazaKDrugo5
        If Pod5 <> "" Then
            Ooat = New BazaKDrugo5
            If Ooat.Podigni(Pod5, PodigniOpcii.Postoecki, Gre) = True Then
                pod = pod + resOpisi.GetStrRob("p-bez") + Pod5 + " " + Ooat.Ime + vbCrLf
            End If
        End If

        '9.
        If TipKup <> "" Then
            ' tip holds at most this one entry and gets no trailing line break.
            tip = tip + resOpisi.GetStrRob("p-bez") + TipKup
        End If

        '10.
        Dim Vl As BazaValuti
        If KojaVal <> "" Then
            Vl = New BazaValuti
            If Vl.Podigni(KojaVal, PodigniOpcii.Postoecki, Gre) = True Then
                ' val is assigned rather than appended, since only one currency can be chosen.
                val = KojaVal + " " + Vl.ImeVal + vbCrLf
            End If
        End If

        '11.
        Dim Di As BazaDivizii
        If Div <> "" Then
            Di = New BazaDivizii
            If Di.Podigni(Div, PodigniOpcii.Postoecki, Gre) = True Then
                ' This assignment replaces divOpis, so the division must be handled before Pod6
                ' and Pod7 append to it; reversing the order would lose those lines.
                divOpis = Div + " " + Di.Ime + vbCrLf
            End If
        End If

        '12.
        Dim Od As BazaKDrugo6
        If Pod6 <> "" Then
            Od = New BazaKDrugo6
            If Od.Podigni(Pod6, PodigniOpcii.Postoecki, Gre) = True Then
                divOpis = divOpis + resOpisi.GetStrRob("p-bez") + Pod6 + " " + Od.Ime + vbCrLf
            End If
        End If

        '13.
        Dim Oo As BazaKDrugo7
        If Pod7 <> "" Then
            Oo = New BazaKDrugo7
            If Oo.Podigni(Pod7, PodigniOpcii.Postoecki, Gre) = True Then
                divOpis = divOpis + resOpisi.GetStrRob("p-bez") + Pod7 + " " + Oo.Ime + vbCrLf
            End If
        End If

        ' The command uses the shared connection cn and the long timeout from TekOpc. Its
        ' parameters are bound by name because CommandType is StoredProcedure, so the order of the
        ' Add calls below does not matter.
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Proc
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifraZa))

            ' Each non-empty date is converted with Convert.ToDateTime under the current culture.
            ' A string it cannot parse throws FormatException before the form is created.
            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If KomintOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomintOd))
            End If
            If KomintDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                ' The unit code is sent as an integer while the caption uses the text. A
                ' non-numeric SifOrgEd throws here, after the caption lookups have already run.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If


            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", System.DBNull.Value))
            Else
                ' The Pod codes and SifTip are converted with Konv.TxtVoInt16, whereas TipKup,
                ' KojaVal, GrKup, Konto and Zemja are sent as plain strings.
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If


            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If


            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If


            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If


            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            If KojaVal = "" Then
                .Parameters.Add(New SqlParameter("@KojaVal", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
            End If


            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value))
            Else
                ' Pat and Div go through Konv.ObjVoInt rather than the Int16 conversion used for
                ' the Pod codes.
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If


            ' KomercKako has no empty-to-DBNull mapping, so an empty string reaches the procedure
            ' as an empty string.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))


            If Div = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If

            If GrKup = "" Then
                .Parameters.Add(New SqlParameter("@GrKup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            End If

            ' This parameter is always "D" or "N" and is never DBNull.
            .Parameters.Add(New SqlParameter("@PatOdKomintPat", komintPat))


            If Zemja = "" Then
                .Parameters.Add(New SqlParameter("@Zemja", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Zemja", Zemja))
            End If
        End With
        ' Trim removes the trailing vbCrLf left by the last komint or moment line, and any leading
        ' break left in moment.
        frm = New IzvPreglFin(m, Proc, Opis, komint.Trim, moment.Trim)
        frm.gKupuvacDobavuvac = KupDob
        frm.gSifraOe = SifOrgEd
        frm.gKto = Konto

        frm.Text = Opis
        frm.OutPutNa = EkranPrinter
        frm.Orientacija = Orientacija
        ' The form receives the prepared command, then the four remaining captions, and Startuvaj
        ' is called only after output target, orientation, command and captions are all set.
        frm.PostTekRep(Cmd)
        frm.Opis3456(pod.Trim, tip.Trim, val.Trim, divOpis.Trim)
        frm.Startuvaj()

        ' Show is called only for "E" or "G". For any other EkranPrinter value the form is started
        ' but never shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If


    End Sub

End Class
