' Builds and launches stock and order reports. Each shared method turns its arguments into header
' text (Krit1, Krit2) and a stored-procedure SqlCommand, then hands both to an IzvPreglMater form.
' Codes from the caller are looked up only to put names into the header text, while the command
' carries the raw codes, mostly as DBNull when empty. Every command runs on the shared connection
' cn with the TimeOutGolem timeout. Each method sets the form up in the same order (properties,
' then PostTekRep with the command, then Startuvaj) and shows it only when the output target is
' "E" or "G".
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports WTrgP.PristapPodatoci
Partial Public Class IzvMater

    ''' <summary>
    ''' Reports distributors for a single day. SifraOE only decides the header text, while KoiOE is
    ''' the value the procedure receives, so the two can differ.
    ''' </summary>
    Public Shared Sub PodgIzvDist(ByVal EkranPrinter As String, ByVal SifraOE As String, ByVal KoiOE As String, _
                         ByVal Datum As Date, ByVal Stavki As DaNe)

        Const ImeRep As String = "crPrDistributeri"
        Const StoredProcedure As String = "sp_IzvZaDistr_DorsaRel"
        Dim Naslov As String = "IZVE[TAJ ZA DISTRIBUTERI"
        Dim Krit1 As String = ""
        Dim Krit2 As String = ""
        Dim sStavki As String = "N"
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglMater
        Dim vRez As Greski

        ' Stavki is a DaNe value, but the form's Stavki call takes a one-letter string: "D" for
        ' DaNe.Da and "N" for anything else.
        If Stavki = DaNe.Da Then
            sStavki = "D"
        End If

        ' Krit1 shows the date with a two-digit day, a two-digit month and a four-digit year,
        ' separated by dots.
        Krit1 = Format(Konv.ObjVoDate(Datum), "dd.MM.yyyy")

        If SifraOE <> "" Then
            Dim oOE As New BazaOrgEd
            ' If Podigni returns False, Krit2 stays empty and the report still runs without the
            ' unit name.
            If oOE.Podigni(SifraOE, PodigniOpcii.Postoecki, vRez) Then
                Krit2 = Krit2 & "Org.ed: " & SifraOE & " " & oOE.ImeOE
            End If
        End If

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", KoiOE))
            ' The same Datum fills both the from and the to parameter, so the procedure's range
            ' covers exactly one day.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Datum))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum))
            ' @KojIzv is always "M" from this method.
            .Parameters.Add(New SqlClient.SqlParameter("@KojIzv", "M"))
            .CommandText = StoredProcedure
        End With

        ' The form receives the report name and the procedure name together with the header
        ' strings, so ImeRep and StoredProcedure must belong together.
        FrmPreg = New IzvPreglMater(ImeRep, StoredProcedure, Naslov, Krit1, Krit2)
        FrmPreg.Text = Naslov
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.Orientacija = "P"
        ' The command is handed over before Startuvaj, and this report additionally passes the
        ' detail flag between the two calls.
        FrmPreg.PostTekRep(SqlCmd)
        FrmPreg.Stavki(sStavki)
        FrmPreg.Startuvaj()
        ' For any output target other than "E" or "G", the form is started but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub

    ''' <summary>
    ''' Dates arrive as strings, where "" means no bound. The four code filters are also strings and
    ''' must not be Nothing, because the parameter lines call Trim on them.
    ''' </summary>
    Public Shared Sub IzvAnalMCStavki(ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal Sifra_Pat As String, _
                            ByVal Sif_GrPat As String, ByVal Sif_MCPoz As String, ByVal Sifra_Kup As String)


        Const ImeRep As String = "crPregAnalSiteStavki"
        Const StoredProcedure As String = "sp_IzvAnalSiteStavki"
        Dim Naslov As String = "ANALITIKA NA MC POZICII"
        Dim Krit1 As String = ""
        Dim Krit2 As String = ""
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglMater
        Dim vRez As Greski

        ' Each successful lookup appends a space, the code and its name. For example, agent code 7
        ' followed by group code 3 gives Krit1 " 7 <agent name> 3 <group name>".
        If Sifra_Pat <> "" Then
            Dim oPat As New BazaPatnici
            If oPat.Podigni(Sifra_Pat, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & " " & Sifra_Pat & " " & oPat.Ime
            End If
        End If

        If Sif_GrPat <> "" Then
            Dim oGrPat As New BazaGrPat
            If oGrPat.Podigni(Sif_GrPat, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & " " & Sif_GrPat & " " & oGrPat.ImeGrPat
            End If
        End If

        If Sifra_Kup <> "" Then
            Dim oKomit As New BazaKomint
            If oKomit.Podigni(Sifra_Kup, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & " " & Sifra_Kup & " " & oKomit.ImeKup
            End If
        End If

        ' Krit2 is assigned here but appended below, so giving only DatumDo makes the header start
        ' with " do:".
        If DatumOd <> "" Then
            Krit2 = " datum od: " & Konv.ObjVoDate(DatumOd) & " "
        End If

        If DatumDo <> "" Then
            Krit2 = Krit2 & " do: " & Konv.ObjVoDate(DatumDo) & " "
        End If

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' An empty date string becomes DBNull, which leaves that side of the range open for
            ' the procedure. Otherwise the string goes through Konv.ObjVoDate first.
            If DatumOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", Konv.ObjVoDate(DatumOd)))
            If DatumDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", Konv.ObjVoDate(DatumDo)))
            ' This test trims but the lookup test above does not. A code of only spaces is
            ' therefore looked up for the header, yet it reaches the procedure as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Sifra_Pat.Trim = "", DBNull.Value, Sifra_Pat)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", IIf(Sif_GrPat.Trim = "", DBNull.Value, Sif_GrPat)))
            ' Sif_MCPoz has no lookup, so it filters the data but never appears in the header.
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_MCPoz", IIf(Sif_MCPoz.Trim = "", DBNull.Value, Sif_MCPoz)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Sifra_Kup.Trim = "", DBNull.Value, Sifra_Kup)))
            .CommandText = StoredProcedure
        End With

        FrmPreg = New IzvPreglMater(ImeRep, StoredProcedure, Naslov, Krit1, Krit2)
        FrmPreg.Text = Naslov
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.Orientacija = "P"
        FrmPreg.PostTekRep(SqlCmd)
        FrmPreg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub

    ''' <summary>
    ''' Shows the position state on one date. Agent, group and customer codes follow the same header
    ''' and DBNull rules as the analytic report above.
    ''' </summary>
    Public Shared Sub IzvMCSostojbaNaDatum(ByVal EkranPrinter As String, ByVal Datum As String, ByVal Sifra_Pat As String, _
                             ByVal Sif_GrPat As String, ByVal Sifra_Kup As String)

        Const ImeRep As String = "crMCSostojbaDatum"
        Const StoredProcedure As String = "sp_MCSostojbaDatum"
        Dim Naslov As String = "SOSTOJBA NA MC POZICII NA DATUM "
        Dim Krit1 As String = ""
        Dim Krit2 As String = ""
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglMater
        Dim vRez As Greski

        If Sifra_Pat <> "" Then
            Dim oPat As New BazaPatnici
            If oPat.Podigni(Sifra_Pat, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & " " & Sifra_Pat & " " & oPat.Ime
            End If
        End If

        If Sif_GrPat <> "" Then
            Dim oGrPat As New BazaGrPat
            If oGrPat.Podigni(Sif_GrPat, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & " " & Sif_GrPat & " " & oGrPat.ImeGrPat
            End If
        End If

        If Sifra_Kup <> "" Then
            Dim oKomit As New BazaKomint
            If oKomit.Podigni(Sifra_Kup, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & " " & Sifra_Kup & " " & oKomit.ImeKup
            End If
        End If

        If Datum <> "" Then
            Krit2 = " datum: " & Konv.ObjVoDate(Datum) & " "
        End If

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' IIf evaluates both of its branches, so Konv.ObjVoDate is called even when Datum is
            ' "". Its result is discarded in that case.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", IIf(Datum = "", DBNull.Value, Konv.ObjVoDate(Datum))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Sifra_Pat.Trim = "", DBNull.Value, Sifra_Pat)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", IIf(Sif_GrPat.Trim = "", DBNull.Value, Sif_GrPat)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Sifra_Kup.Trim = "", DBNull.Value, Sifra_Kup)))
            .CommandText = StoredProcedure
        End With

        FrmPreg = New IzvPreglMater(ImeRep, StoredProcedure, Naslov, Krit1, Krit2)
        FrmPreg.Text = Naslov
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.Orientacija = "P"
        FrmPreg.PostTekRep(SqlCmd)
        FrmPreg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If

    End Sub

    Public Shared Sub IzvNarackiZaOdobr(ByVal EkranPrinter As String, ByVal Datum_Nar_Od As Date, ByVal Datum_Nar_Do As Date, _
                           ByVal Sifra_Pat As String, ByVal Sif_GrPat As String, ByVal Sifra_Nar As String, _
                           ByVal TipPregl As String, ByVal KojOdob As String)


        ' The crPregSostojbaDatum layout is shared with KartArtikalDALRENIA and KolicNArZal, each
        ' fed by a different procedure. A change to the report affects all three.
        Const ImeRep As String = "crPregSostojbaDatum"
        Const StoredProcedure As String = "sp_DajNarackiZaOdobr"
        Dim Naslov As String = "NARA^KI ZA ODOBRUVAWE"
        Dim Krit1 As String = ""
        Dim Krit2 As String = ""
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglMater
        Dim vRez As Greski

        ' Here the agent and group names go into Krit2, not Krit1, and nothing ever fills Krit1 in
        ' this method.
        If Sifra_Pat <> "" Then
            Dim oPat As New BazaPatnici
            If oPat.Podigni(Sifra_Pat, PodigniOpcii.Postoecki, vRez) Then
                Krit2 = Krit2 & Sifra_Pat & " " & oPat.Ime
            End If
        End If

        If Sif_GrPat <> "" Then
            Dim oGrPat As New BazaGrPat
            If oGrPat.Podigni(Sif_GrPat, PodigniOpcii.Postoecki, vRez) Then
                Krit2 = Krit2 & Sif_GrPat & " " & oGrPat.ImeGrPat
            End If
        End If

        ' TipPregl "O" and "N" replace the title. Any other value keeps the default title.
        If TipPregl = "O" Then
            Naslov = "ODOBRENI NARA^KI"
        ElseIf TipPregl = "N" Then
            Naslov = "NEODOBRENI NARA^KI"
        End If

        ' Date.ToString follows the current culture and includes the time part, so the header
        ' shows full date-time values.
        Krit2 = Krit2 & " " & Datum_Nar_Od.ToString & " - " & Datum_Nar_Do.ToString

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", Datum_Nar_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", Datum_Nar_Do))
            ' Sifra_Nar is sent exactly as given, so an empty string reaches the procedure as ""
            ' rather than DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Sifra_Nar))
            ' Unlike the reports above, these tests compare without trimming.
            If Sifra_Pat <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Sifra_Pat)) _
                             Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            If Sif_GrPat <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", Sif_GrPat)) _
                             Else .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", DBNull.Value))
            ' TipPregl does double duty: it picks the title above and is passed as @SamoPregled.
            .Parameters.Add(New SqlClient.SqlParameter("@SamoPregled", TipPregl))
            .Parameters.Add(New SqlClient.SqlParameter("@KojOdob", KojOdob))
            .CommandText = StoredProcedure
        End With

        FrmPreg = New IzvPreglMater(ImeRep, StoredProcedure, Naslov, Krit1, Krit2)
        FrmPreg.Text = Naslov
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.Orientacija = "P"
        FrmPreg.PostTekRep(SqlCmd)
        FrmPreg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub

    ''' <summary>
    ''' Item card for one article over a date range. It can be narrowed by a single unit (OrgEd) or
    ''' a unit group (GrOrged), each sent as DBNull when empty.
    ''' </summary>
    Public Shared Sub KartArtikalDALRENIA(ByVal EkranPrinter As String, ByVal Art As String, _
                                         ByVal OrgEd As String, ByVal DatumOd As Date, _
                                         ByVal DatumDo As Date, ByVal GrOrged As String)
        Const ImeRep As String = "crPregSostojbaDatum"
        Const StoredProcedure As String = "sp_KartArt_Dalrenia"
        Dim Naslov As String = "KARTICA NA ARTIKAL"
        Dim Krit1 As String = ""
        Dim Krit2 As String = ""
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglMater
        Dim vRez As Greski

        ' Without an article the method shows the "VnArtikl" message and returns, so no command or
        ' form is created.
        If Art = "" Then
            Msg.Por("VnArtikl")
            Return
        Else
            Dim oArt As New BazaArtikl
            ' A failed lookup leaves Krit1 empty, but the report still runs with the given code.
            If oArt.Podigni(Art, PodigniOpcii.Postoecki, vRez) Then
                Krit1 = Krit1 & "ARTIKAL:" & Art & "  " & oArt.ImeArt
            End If
        End If

        Krit2 = Krit2 & "PERIOD:" & DatumOd.ToString & " - " & DatumDo.ToString

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            ' Here CommandText is set before the parameters. The order does not matter, since the
            ' command only runs once the form has it.
            .CommandText = StoredProcedure
            .Parameters.Clear()
            If OrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", OrgEd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", DBNull.Value))
            End If
            If GrOrged <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", GrOrged))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_dok_od", DatumOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DatumDo))
        End With

        FrmPreg = New IzvPreglMater(ImeRep, StoredProcedure, Naslov, Krit1, Krit2)
        FrmPreg.Text = Naslov
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.Orientacija = "P"
        FrmPreg.PostTekRep(SqlCmd)
        FrmPreg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub

    ''' <summary>
    ''' Ordered quantities against stock for a date range. No codes are looked up, so the header
    ''' holds only the period in Krit2.
    ''' </summary>
    Public Shared Sub KolicNArZal(ByVal EkranPrinter As String, ByVal GrNar As String, _
                               ByVal GrOe As String, ByVal DatumOd As Date, _
                               ByVal DatumDo As Date, ByVal Realiz As String, ByVal Podred As String, ByVal OeZal As String)
        Const ImeRep As String = "crPregSostojbaDatum"
        Const StoredProcedure As String = "sp_Pregled_NaracIZal"
        Dim Naslov As String = "NARA^ANA KOLI^INA I ZALIHA NA ARTIKLI"
        Dim Krit1 As String = ""
        Dim Krit2 As String = ""
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim FrmPreg As IzvPreglMater

        Krit2 = Krit2 & "PERIOD:" & DatumOd.ToString & " - " & DatumDo.ToString

        With SqlCmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoredProcedure
            .Parameters.Clear()
            ' The order-group and unit-group filters turn "" into DBNull, like the other reports.
            If GrNar <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiSifNar", GrNar))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiSifNar", DBNull.Value))
            End If
            If GrOe <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", GrOe))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_nar_od", DatumOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_nar_Do", DatumDo))
            ' Both branches add the same value, so an empty Realiz, Podred or OeZal is sent as an
            ' empty string and not as DBNull.
            If Realiz <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Realiz", Realiz))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Realiz", Realiz))
            End If
            If Podred <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", Podred))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", Podred))
            End If
            If OeZal <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeZal", OeZal))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeZal", OeZal))
            End If
        End With

        ' The same form sequence as in every other method: title, output target, portrait
        ' orientation, command, start, then show only for "E" or "G".
        FrmPreg = New IzvPreglMater(ImeRep, StoredProcedure, Naslov, Krit1, Krit2)
        FrmPreg.Text = Naslov
        FrmPreg.OutPutNa = EkranPrinter
        FrmPreg.Orientacija = "P"
        FrmPreg.PostTekRep(SqlCmd)
        FrmPreg.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            FrmPreg.Show()
        End If
    End Sub

End Class
