' Two shared report launchers extend IzvMatic, and both follow the same path. Each one builds a
' stored-procedure SqlCommand on the shared connection cn, using the timeout from TekOpc. Every
' filter parameter is always added, with an empty string becoming DBNull. The finished command
' then goes to a new IzvPreglMatic through PostTekRep, and Startuvaj is called. The form is shown
' only for the output targets "E" or "G". PregObjekti also builds filter descriptions through
' IzvPreglOpisi and passes a display mode through PrikPoSo, while PregKomSifArt does neither.
Imports System.Data.SqlClient
Imports WTrgPGlobalNameSpace.Tekstovi


Partial Public Class IzvMatic


    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means no value. ObjBezPatn and AktKom
    ''' also change the report header text, and not only the query.
    ''' </summary>
    Public Shared Sub PregObjekti(ByVal EkranPrinter As String, ByVal Komint As String, ByVal KomintDo As String, ByVal Grad As String, _
                        ByVal Patnik As String, ByVal TipKup As String, ByVal Pod1 As String, ByVal Pod2 As String, _
                        ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifReg As String, _
                        ByVal SifNivo As String, ByVal AktKom As String, ByVal ObjBezPatn As DaNe)

        Dim SoSel As New SqlCommand
        Dim TekRep As IzvPreglMatic

        Dim TabName As String = "crPreglObjekti"
        Dim SpName As String = "sp_PregledNaObjekti"
        Dim Name As String = "PREGLED NA OBJEKTI"
        Dim m1 As String = "L"
        Dim PoSopstvenici As String = "N"
        Dim Komint3 As String
        Dim FlaOpisi() As String
        Dim Opisi As IzvPreglOpisi
        Dim Vidlivost As String

        Komint3 = ""
        Vidlivost = ""

        ' With ObjBezPatn set to Da, PoSopstvenici changes from "N" to "BP" for PrikPoSo, and
        ' Komint3 becomes the first header note. Otherwise that note stays empty.
        If ObjBezPatn = DaNe.Da Then
            PoSopstvenici = "BP"
            Komint3 = "Objekti bez vnesen patnik"
        End If

        ' Only the exact value "D" sets the visibility note. AktKom is still sent to @Aktiven for
        ' any non-empty value, so "N" filters the query but leaves the header blank.
        If AktKom = "D" Then
            Vidlivost = "Samo aktivni komintenti"
        End If

        ' Each parameter is always added, either with a value or with DBNull, so the procedure
        ' receives the same named set on every call.
        With SoSel
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName

            ' The customer bounds are sent as raw strings. For example, Komint "100" with an empty
            ' KomintDo gives @Sifra_Kup_Od "100" and @Sifra_Kup_Do DBNull.
            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            End If

            If KomintDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            End If

            ' Pod1 and Pod2 go through Konv.ObjVoInt, while Pod3 to Pod5 go through
            ' Konv.TxtVoInt16. Check which converter a filter uses before changing it.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.TxtVoInt16(Pod5)))
            End If

            If Grad = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Grad", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Grad", Konv.ObjVoInt(Grad)))
            End If

            If Patnik = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Patnik)))
            End If

            ' TipKup, SifNivo and AktKom are passed unconverted, unlike Grad, Patnik and SifReg.
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If

            If SifReg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_reg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Reg", Konv.ObjVoInt(SifReg)))
            End If

            If SifNivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", SifNivo))
            End If

            If AktKom = "" Then
                .Parameters.Add(New SqlParameter("@Aktiven", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Aktiven", AktKom))
            End If
        End With

        ' Komint3 and Vidlivost fill the last two constructor arguments, so the header carries
        ' whichever notes were set above.
        TekRep = New IzvPreglMatic(TabName, _
                                 SpName, _
                                 Name, _
                                 Komint3, _
                                 Vidlivost)
        TekRep.ImaFlaOpisi = True

        ' PopolniOpisi takes a long positional list. Only the customer range, TipKup, Pod1 to
        ' Pod5, Patnik, SifNivo, Grad and SifReg are filled, and everything else is empty or
        ' DaNe.Ne. Adding a filter means finding its exact position. FlaOpisi is handed in without
        ' a value.
        Opisi = New IzvPreglOpisi
        Opisi.PopolniOpisi("", "", "", "", "", "", "", "", "", "", _
                           "", "", "", "", DaNe.Ne, Komint, DaNe.Ne, KomintDo, DaNe.Ne, "", _
                           DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                           TipKup, DaNe.Ne, "", "", "", "", "", "", _
                           "", "", DaNe.Ne, "", Pod1, _
                           DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, _
                           DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", _
                           Patnik, DaNe.Ne, "", "", DaNe.Ne, SifNivo, DaNe.Ne, Grad, _
                           DaNe.Ne, "", SifReg, DaNe.Ne, "", "", DaNe.Ne, "", _
                           "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                           "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                           "", "", "", "", "", _
                           "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        ' The report gets FlaOpisi only after PopolniOpisi has had it, which pairs with
        ' ImaFlaOpisi being set to True above.
        TekRep.FlaOpisi = FlaOpisi
        TekRep.Text = Name
        TekRep.OutPutNa = EkranPrinter
        ' The fully built command is handed over first, then the "N" or "BP" mode, and both happen
        ' before Startuvaj runs the report.
        TekRep.PostTekRep(SoSel)
        TekRep.PrikPoSo(PoSopstvenici)

        TekRep.Startuvaj()

        ' For any EkranPrinter value other than "E" or "G", Startuvaj still runs but the form is
        ' not shown, with OutPutNa carrying the target.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            TekRep.Show()
        Else
        End If
    End Sub

    ''' <summary>
    ''' The same launch sequence is used here without a description builder, so FlaOpisi is never
    ''' set. Empty m1 and m2 leave both header notes blank.
    ''' </summary>
    Public Shared Sub PregKomSifArt(ByVal EkranPrinter As String, _
                                             ByVal Kom As String, _
                                             ByVal ArtOd As String, _
                                             ByVal Artdo As String, _
                                             ByVal Gr As String, _
                                             ByVal Podg As String, _
                                             ByVal Lok As String, _
                                             ByVal Tar As String, _
                                             ByVal Brand As String)
        Dim SoSel As New SqlCommand
        Dim TekRep As IzvPreglMatic
        Dim TabName As String = "crPrSifKupArt"
        Dim SpName As String = "sp_PreglSifKupArt"
        Dim Name As String = "PREGLED NA ALTERNATIVNI [IFRI NA ARTIKLI PO KOMINTENTI"
        Dim m1 As String = ""
        Dim m2 As String = ""

        With SoSel
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpName

            ' Every filter here except Brand is sent as the raw string, including the article
            ' range bounds. An empty value becomes DBNull.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If

            If Artdo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artdo))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If

            If Kom <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            End If

            If Podg <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            End If

            If Gr <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            End If

            If Tar <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tar))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            End If

            ' Brand alone goes through Konv.ObjVoInt before binding.
            If Brand <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.ObjVoInt(Brand)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            End If

            If Lok <> "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            End If
        End With

        ' The constructor takes table name, procedure name, title and two header notes, in the
        ' same order as in PregObjekti.
        TekRep = New IzvPreglMatic(TabName, _
                                 SpName, _
                                 Name, _
                                 m1, _
                                 m2)
        TekRep.Text = Name
        TekRep.OutPutNa = EkranPrinter
        TekRep.PostTekRep(SoSel)
        ' FixniColVoExcel is set before Startuvaj, so it is in place when the report runs.
        ' PregObjekti never sets it.
        TekRep.FixniColVoExcel = True
        TekRep.Startuvaj()

        ' Only "E" or "G" shows the form after Startuvaj, the same rule as in PregObjekti.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            TekRep.Show()
        Else
        End If

    End Sub

End Class
