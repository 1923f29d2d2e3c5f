' Produces a price list of articles together with their stock levels. The caller's enum and string
' filters are turned into one-letter codes and into parameters of a stored-procedure SqlCommand.
' That command and the codes go to an IzvPreglMater form, which runs the report. Filters left
' empty are sent as DBNull, so the procedure receives no value for them. A filter-description
' array filled by IzvPreglOpisi.PopolniOpisi is attached to the form. The command, codes and
' descriptions are all set before Startuvaj, and the form is shown only for the "E" and "G" output
' targets.
Imports WTrgP.TipoviSaMaterijalno
Imports System.Data.SqlClient
Imports WTrgP.modPrv
Imports WTrgP.Sys

Partial Public Class IzvMater


#Region "Cenovnik SoZaliha"

    ''' <summary>
    ''' KoiOe is the only required filter. Datum may be empty, but DatumOd is always converted to a
    ''' date. Brand, ZBrand and Drugo1 to Drugo5 must be numeric text when they are not empty.
    ''' </summary>
    Public Shared Sub CenovnikSoZaliha(ByVal EkranPrinter As String, ByVal KoiOe As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal KF_Lok As DaNe, ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, ByVal Danok As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Brand As String, ByVal ZBrand As String, ByVal Datum As String, ByVal DatumOd As String, ByVal GrpBy As GrupirajPo, ByVal Cena1 As DaNe, ByVal Cena2 As DaNe)

        Dim cenovniksz As New System.Data.SqlClient.SqlCommand
        Dim ProcName As String = "crCenSoZal"
        Dim SqlNaredba As String = "sp_Zaliha_SoCenovnik"
        Dim NazivSemaVaProc As String = "CENOVNIK NA ARTIKLI SO ZALIHA"
        ' The report header starts with the first price caption. The tax wording and a line break
        ' are then appended to it further down.
        Dim sSodanok As String = TekParam.CenaNaslov1.ToString.Trim

        Dim sTipPodr As String = "S"
        Dim KoiPodr As String
        Dim KoiArt As String
        ' "0" remains only if KojaZaliha matches none of the four cases below. In that case
        ' OpisZalStatus also stays empty.
        Dim KojaZal As String = "0"
        Dim SoDanok As String = "D"
        Dim KofLok As String = "N"
        Dim sCena1 As String = "N"
        Dim sCena2 As String = "N"
        Dim ImeCena1 As String
        Dim GrupasePo As String = "A"
        Dim KoiSe As String = "1"
        Dim Sobrano As String = "N"
        Dim OpisZalStatus As String = ""

        ' Returns after showing the message, before any command or form is created.
        If KoiOe = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' The sort code defaults to "S". It becomes "A" only when sorting by name is chosen.
        If Podreduv = Podreduvanje.PoIme Then sTipPodr = "A"
        If KF_Lok = DaNe.Da Then KofLok = "D"

        ' The grouping code is "A" by default, "G" for grouping by group and "P" for grouping by
        ' subgroup.
        If GrpBy = GrupirajPo.PoGrupa Then
            GrupasePo = "G"
        ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            GrupasePo = "P"
        End If

        ' ImeCena1 collects the captions of the chosen prices. With both prices selected it
        ' becomes "<caption1>,<caption2>". With only the second selected there is no comma. With
        ' neither selected it stays Nothing when passed to CenSoZal.
        If Cena1 = DaNe.Da Then
            sCena1 = "D"
            ImeCena1 = TekParam.CenaNaslov1.ToString.Trim
        End If
        If Cena2 = DaNe.Da Then
            sCena2 = "D"
            ImeCena1 = If(sCena1 = "D", ImeCena1 & ",", "") & TekParam.CenaNaslov2.ToString.Trim
        End If

        ' Sets the tax flag for @SoDanok and appends the matching resource text, upper-cased, to
        ' the header.
        If Danok = DaNe.Ne Then
            SoDanok = "N"
            sSodanok += UCase(resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
        Else
            sSodanok += UCase(resOpisi.GetStrRob("p-sodanok")) & vbCrLf
        End If

        ' Maps the stock filter to the code sent to CenSoZal. All articles gives "S", non-zero
        ' gives "R", positive gives "P" and negative gives "N". Each code comes with its printed
        ' description.
        If KojaZaliha = KojaZaliha.Site Then
            KojaZal = "S"
            OpisZalStatus = "SITE ARTIKLI - BEZ OGLED NA SOSTOJBATA NA ZALIHA"
        ElseIf KojaZaliha = KojaZaliha.NeNula Then
            KojaZal = "R"
            OpisZalStatus = "ZA ARTIKLI SO TEKOVNA ZALIHA RAZLI^NA OD 0"
        ElseIf KojaZaliha = KojaZaliha.Pozitivni Then
            KojaZal = "P"
            OpisZalStatus = "ZA ARTIKLI SO POZITIVNA TEKOVNA ZALIHA"
        ElseIf KojaZaliha = KojaZaliha.Negativni Then
            KojaZal = "N"
            OpisZalStatus = "ZA ARTIKLI SO NEGATIVNA TEKOVNA ZALIHA"
        End If

        With cenovniksz
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = SqlNaredba
            .Parameters.Add(New SqlParameter("@Koi_OE", KoiOe))
            ' Unlike @Datum below, this parameter has no empty-string check. An empty DatumOd goes
            ' straight to Konv.ObjVoDate.
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(DatumOd)))
            If Datum = "" Then
                .Parameters.Add(New SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum", Konv.ObjVoDate(Datum)))
            End If

            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))
            ' This parameter is always "S" and does not depend on any argument.
            .Parameters.Add(New SqlParameter("@Koi_Artikli", "S"))

            If sTipPodr = "" Then
                .Parameters.Add(New SqlParameter("@Tip_Podr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tip_Podr", sTipPodr))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            ' Always sent as "D" or "N", never as null.
            .Parameters.Add(New SqlParameter("@KFLokacija", KofLok))


            ' These codes are converted to integers with Konv.ObjVoInt. The other filters above
            ' are passed as the strings received.
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.ObjVoInt(Brand)))
            End If
            If ZBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.ObjVoInt(ZBrand)))
            End If
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo5", Konv.ObjVoInt(Drugo5)))
            End If

        End With


        ' Takes the report procedure name, the SQL procedure name, the title, the tax header and
        ' the stock description.
        Dim CenovnikF As New IzvPreglMater(ProcName, SqlNaredba, NazivSemaVaProc, sSodanok, OpisZalStatus)
        CenovnikF.ImaFlaOpisi = True
        Dim frmIzvOpisiMat As New IzvPreglOpisi
        Dim FlaOpisi() As String
        ' Only the article range, group, subgroup, brand, ZBrand, location, KF_Lok and Drugo1 to
        ' Drugo2 are forwarded here. Drugo3 to Drugo5 are not passed. FlaOpisi is handed over
        ' without being allocated here, and the same variable is then assigned to the form.
        IzvPreglOpisi.PopolniOpisi("", KoiOe, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", ZBrand, DaNe.Ne, "", "", DaNe.Ne, "", Lokacija, KF_Lok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        CenovnikF.FlaOpisi = FlaOpisi

        CenovnikF.Text = NazivSemaVaProc
        CenovnikF.OutPutNa = EkranPrinter
        ' The command must be handed over and CenSoZal called before Startuvaj, because the form
        ' starts with whatever it holds at that point.
        CenovnikF.PostTekRep(cenovniksz)
        CenovnikF.CenSoZal(sTipPodr, GrupasePo, KojaZal, sCena1, sCena2, ImeCena1)
        CenovnikF.Startuvaj()
        ' Only "E" and "G" open the form window. Other values of EkranPrinter still run Startuvaj
        ' but show nothing here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            CenovnikF.Show()
        End If
    End Sub


#End Region

End Class
