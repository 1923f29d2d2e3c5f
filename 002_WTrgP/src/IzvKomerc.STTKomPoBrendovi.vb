' Builds a filtered sales query from report-form criteria, runs a stored procedure and hands the
' result to an export object that draws the output. `IzvKomerc` receives every criterion as a
' string, and an empty string means the filter is not set. The call order inside the method
' matters: set up the command, add parameters, fill a DataSet, set the export properties, then
' call `Nacrtaj` last.
Imports WTrgP.Util.Konv
Imports WTrgP.Util.TekOpc
Imports WTrgP.Util.Dtb
Imports WTrgP.Util.Clr
Imports System.data.SqlClient
Imports System.collections.arraylist
Imports ADODB
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CDial = WTrgP.cDialog
Imports Util


Partial Public Class IzvKomerc

    ''' <summary>
    ''' Shared entry point. Every optional filter that is empty is sent as SQL NULL, and non-empty
    ''' codes are converted to the numeric or date type the parameter expects. `EkranPrinter`,
    ''' `Pod1`-`Pod5`, `RabDenMes` and the other inputs not shown as parameters below do not reach
    ''' the query.
    ''' </summary>
    Public Shared Sub STTKomPoBrendovi(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
       ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, _
       ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, _
       ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
       ByVal Lokac As String, ByVal TipKup As String, ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, _
       ByVal TipDokProd As String, ByVal KoiPat As String, ByVal Gradovi As String, _
       ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
       ByVal SifTip As String, ByVal Regioni As String, _
       ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, _
       ByVal ADrugo4 As String, ByVal ADrugo5 As String, _
       ByVal Podelba As String, ByVal PodelArt As String, _
       ByVal RabDenMes As String, ByVal RabDenTek As String, _
       ByVal Prikazi As PrikaziSto, ByVal Kto As String)

        Dim cm As New SqlCommand
        Dim izv As String = "crVkrsPoKomint"
        Dim sp As String = "sp_ProdPoPodelbaNaKup"
        Dim naz, MKN, RSM, VkKom, MalOtk, tipi, Rabati, Od, Doo As String
        naz = "PRODA@BA PO VKRSTENI KRITERIUMI"
        Dim MaloOpt As String = "S"
        Dim kvartal As String = ""
        Dim KtoKomint As String = ""
        Dim RazbijSostav As String = "D"
        Dim ZemiOd As String = "K"
        Dim SoPopust As String = "1"
        Dim OrgDela As String = "L"
        Dim Podatok As String
        Dim NaCenaBezDDV, RegGrupi, PoFirmi, TipKom, PoRegGrupa, SoDDV As String
        PoFirmi = "D"
        PoRegGrupa = "D"
        RegGrupi = "D"
        NaCenaBezDDV = "N"
        SoDDV = "N"
        Podatok = "T"
        ' `Podatok` is passed to the `xlsSTTKomB` constructor. `Kolicina` gives "K", `Paketi`
        ' gives "P" and `Vrednost` gives "V". Any other `PrikaziSto` value keeps the default "T".
        If Prikazi = PrikaziSto.Kolicina Then
            Podatok = "K"
        ElseIf Prikazi = PrikaziSto.Paketi Then
            Podatok = "P"
        ElseIf Prikazi = PrikaziSto.Vrednost Then
            Podatok = "V"
        End If
        izv = "crVkrsPoArt"
        ' Only this second assignment of `sp` matters, because `CommandText` is taken from `sp`
        ' below. The procedure actually run is therefore `sp_ProdazbaPoPodelbi`.
        sp = "sp_ProdazbaPoPodelbi"
        naz = "PRODA@BA PO VKRSTENI KRITERIUMI" + " ARTIKL-KOMINTENT"
        With cm
            ' `cn` is reached without qualification from a Shared method, so it must be a shared
            ' or module-level connection. The timeout comes from the `TimeOutGolem` helper rather
            ' than the default.
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sp
            ' Unlike the filters that follow, `Podelba` and `PodelArt` are sent exactly as given.
            ' An empty string reaches the procedure as an empty string, not as NULL.
            .Parameters.Add(New SqlParameter("@Podelba", Podelba))
            .Parameters.Add(New SqlParameter("@PodelArt", PodelArt))
            ' In VB, comparing a string that is `Nothing` to "" is True. So both a missing and an
            ' empty `TipDokProd` produce a DBNull parameter here, and the same holds for every
            ' similar check below.
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The organisational unit and, further down, brand, `Pod1`-`Pod5` and type codes
                ' go through `TxtVoInt16`. So these parameters carry Int16 values, while article,
                ' customer and account codes stay text.
                .Parameters.Add(New SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' `Convert.ToDateTime` parses with the current culture. Unparseable text throws
                ' here, before the query is executed.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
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
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
            End If
            .Parameters.Add(New SqlParameter("@RazbijSostav", RazbijSostav))
            ' `IIf` evaluates both of its arguments. `ObjVoInt` therefore runs on the empty string
            ' as well, and its result is simply discarded when `DBNull.Value` is chosen.
            .Parameters.Add(New SqlParameter("@APod1", IIf(ADrugo1 = "", DBNull.Value, ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(ADrugo2 = "", DBNull.Value, ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(ADrugo3 = "", DBNull.Value, ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(ADrugo4 = "", DBNull.Value, ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(ADrugo5 = "", DBNull.Value, ObjVoInt(ADrugo5))))
            If RegGrupi = "N" Then
                .Parameters.Add(New SqlParameter("@PoRegGrPat", "D"))
            End If
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", TxtVoInt16(Pod5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", TxtVoInt16(SifTip)))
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
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If

            If Gradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", Gradovi))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            'pat
            If KoiPat = "" Then
                .Parameters.Add(New SqlParameter("@KoiPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiPat", KoiPat))
            End If
            ' `SqlDataAdapter.Fill` opens the connection itself if it is closed and closes it
            ' again afterwards. The first result table is named after `CommandText`, which here is
            ' the procedure name.
            Dim ds As New DataSet
            Dim dap As New SqlDataAdapter
            dap.SelectCommand = cm
            dap.Fill(ds, cm.CommandText)
            ' The export object takes the report label, the literal "A6" and `Podatok` at
            ' construction. The data itself is attached separately through `ZaPrik`.
            Dim mkn1 As New xlsSTTKomB("Po Brendovi", "A6", Podatok)
            mkn1.ZaPrik = ds
            Try
                ' The period label is built from the first ten characters of each date string. If
                ' either string is shorter than ten characters, for example empty, `Substring`
                ' throws before the assignment. The exception is swallowed and `Period` keeps
                ' whatever value it had, so the report still draws.
                mkn1.Period = DatOd.Substring(0, 10) + "-" + DatDo.Substring(0, 10)
            Catch ex As Exception
            End Try
            mkn1.RabDenMes = RabDenMes
            mkn1.RabDenTek = RabDenTek
            ' The print date is built as day/month/year from separate `DateTime.Now` reads,
            ' without zero padding. A single-digit day or month appears as one digit.
            mkn1.Datum = DateTime.Now.Day & "/" & DateTime.Now.Month & "/" & DateTime.Now.Year
            ' Drawing is the last step, so every property assigned above is already in place when
            ' `Nacrtaj` runs.
            mkn1.Nacrtaj()
        End With
    End Sub

End Class
