' Builds and shows a report of account data, or a top list of items, from SQL Server stored
' procedures. First, a key lookup supplies the display mode. The optional filters then become
' caption text and stored procedure parameters. Finally, the command is handed to an IzvPreglMater
' form, whose calls run in a fixed order. Both commands share the connection in modPrv.cn.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    Public Shared Sub PreglSPrometAdh(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal SiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, _
                                 ByVal Oper As String, ByVal BrKasa As String, ByVal KlucSodrz As String, ByVal PrikStavki As DaNe, ByVal TopXArt As DaNe, ByVal Dobav As String, ByVal Podr As PodreduvanjeKomerc)
        Dim cn As New SqlClient.SqlCommand
        Dim cnKl As New SqlClient.SqlCommand
        Dim gr As Greski = Nothing
        Dim WhereDatum As String = ""
        Dim Parametri As String = ""
        Dim Orientacija As String = "L"
        ' Default display mode: "S" when items are to be shown, else "N". In top-list mode it is
        ' replaced by the looked-up Vredn2.
        Dim Prik As String = Konv.ObjVoStr(IIf(PrikStavki = DaNe.Da, "S", "N"))
        Dim Vredn2 As String = "X"
        Dim PredmetKomerc As String = "K"
        Dim SQL As String = "sp_Pregl_SPrometADH_Smetka"
        Dim Naslov As String = "PREGLED NA SPECIJALNI PODATOCI ZA SMETKI"
        Dim NazivRep As String = "crPreglSPrometADH"

        ' Maps the sort choice to a code, which is used only in top-list mode. Any other value
        ' keeps "K".
        If Podr = PodreduvanjeKomerc.PoVrednost Then
            PredmetKomerc = "V"
        ElseIf Podr = PodreduvanjeKomerc.PoBrIzlezi Then
            PredmetKomerc = "KP"
        ElseIf Podr = PodreduvanjeKomerc.PoBrKomint Then
            PredmetKomerc = "KV"
        End If

        With cnKl
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKlucSPrometAdh"
            .Parameters.Clear()
            ' Apostrophes are stripped from the key for this lookup only. The report parameter
            ' @KlucSodrz later receives KlucSodrz unchanged.
            .Parameters.Add(New SqlClient.SqlParameter("@Kluc", Replace(KlucSodrz, "'", "")))
            Dim Rez As SqlClient.SqlDataReader = .ExecuteReader
            ' If the key has no row, Vredn2 stays "X".
            If Rez.Read Then
                Vredn2 = Konv.ObjVoStr(Rez("Vredn2"))
            End If
            ' Closing the reader frees the shared connection before it is used again.
            Rez.Close()
        End With

        If TopXArt = DaNe.Da Then
            SQL = "sp_Pregl_SPrometADH_SPromet"
            Naslov = "TOP LISTA NA PRODA@BA NA ARTIKLI"
            NazivRep = "crTopSPrometADH"
            Prik = Vredn2
            Orientacija = "P"
        End If

        If OrgEd <> "" Then
            Dim OE As New BazaOrgEd
            ' A failed lookup adds nothing to the caption. All lookups share the same gr.
            If OE.Podigni(OrgEd, PodigniOpcii.Postoecki, gr) Then
                ' Later entries are prefixed with vbCrLf, so Parametri.Trim drops a leading break
                ' when OrgEd is empty. With OrgEd and Oper both set, a blank line separates them.
                Parametri &= OrgEd & " " & OE.ImeOE & vbCrLf
            End If
        End If
        If Oper <> "" Then
            Dim oo As New BazaOperatori
            If oo.Podigni(Oper, PodigniOpcii.Postoecki, gr) Then
                Parametri &= vbCrLf & Oper & " " & oo.Ime_Oper
            End If
        End If
        If Dobav <> "" Then
            Dim k As New BazaKomint
            If k.Podigni(Dobav, PodigniOpcii.Postoecki, gr) Then
                Parametri &= vbCrLf & Dobav & " " & k.ImeKup
            End If
        End If
        ' The date range goes into the caption only when dates are restricted. The till number is
        ' appended on its own line.
        If Not SiteDat Then
            WhereDatum = modPrv.resOpisi.GetStrRob("p-od") & CStr(Konv.ObjVoDate(DatOd)) & modPrv.resOpisi.GetStrRob("p-do") & CStr(Konv.ObjVoDate(DatDo))
        End If
        If BrKasa <> "" Then
            WhereDatum &= vbCrLf & modPrv.resOpisi.GetStrRob("kasa") & " " & BrKasa
        End If

        With cn
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SQL
            ' An OrgEd that Konv.TxtVoInt turns into 0 or less is sent as NULL, so there is no
            ' unit filter.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Konv.TxtVoInt(OrgEd) <= 0, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            If SiteDat Then
                ' NULL dates take the place of the DatOd/DatDo values when all dates are wanted.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Konv.ObjVoInt(Oper))))
            .Parameters.Add(New SqlClient.SqlParameter("@BrKasa", IIf(BrKasa = "", DBNull.Value, Konv.ObjVoInt(BrKasa))))
            .Parameters.Add(New SqlClient.SqlParameter("@KlucSodrz", IIf(KlucSodrz = "", DBNull.Value, KlucSodrz)))
            ' @Kto exists only for the top-list procedure. Passing it to the account procedure
            ' would add an unexpected parameter.
            If TopXArt = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dobav = "", DBNull.Value, Dobav)))
            End If

        End With

        Dim RepForm As New IzvPreglMater(NazivRep, SQL, Naslov, Parametri.Trim, WhereDatum.Trim)
        RepForm.Text = Naslov
        RepForm.OutPutNa = EkranPrinter
        RepForm.Orientacija = Orientacija
        ' The prepared command is handed over before display and sort settings are applied and the
        ' report is started.
        RepForm.PostTekRep(cn)
        RepForm.Prikazi(Prik)
        If TopXArt = DaNe.Da Then
            RepForm.Podreduvanje(PredmetKomerc)
        End If
        RepForm.Startuvaj(Prik)
        ' The form is shown only for the "E" and "G" outputs.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepForm.Show()
        End If
    End Sub


End Class
