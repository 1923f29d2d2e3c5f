' Builds the clients-by-accounts specification report by sending one set of filter strings to a
' single stored procedure. An empty filter string becomes DBNull for the procedure, and a filled
' one is sent as text or converted to a number or date first. The finished command then goes one
' of two ways. For "XLS" output it is run into a DataSet and passed to the Excel generator. For
' any other target it is handed to a preview form, together with a title, a division description
' and the filter descriptions. SamoSaldo picks the report layout and the flag used when building
' the Excel table.
Imports WTrgP.Objekti
Imports WTrgP.izvestai.Utils
Imports WTrgP.OOD

Partial Public Class IzvFin    
    ''' <summary>
    ''' Every filter comes in as a string. If a non-empty date string does not parse,
    ''' Convert.ToDateTime throws before the command runs, and a non-numeric SifOrgEd fails the same
    ''' way in Convert.ToInt32.
    ''' </summary>
    Public Shared Sub SpecKomintPoKta(ByVal EkranPrinter As String, _
        ByVal KomintOd As String, ByVal KomintDo As String, _
        ByVal SifOrgEd As String, ByVal Konta As String, _
        ByVal DatDokOd As String, ByVal DatDokDo As String, _
        ByVal DatNalOd As String, ByVal DatNalDo As String, _
        ByVal TipKup As String, ByVal Pod1 As String, _
        ByVal Pod2 As String, ByVal Pod3 As String, _
        ByVal Pod4 As String, ByVal Pod5 As String, ByVal Nivo As String, _
        ByVal SifTip As String, ByVal GSifOrgEd As String, ByVal Pat As String, _
        ByVal KomercKako As String, ByVal KoiGradovi As String, ByVal KoiRegioni As String, _
        ByVal Div As String, ByVal GrpBy As String, ByVal SamoSaldo As DaNe)

        Dim Naslov As String
        Dim SqlSpecKomPoKta As New SqlClient.SqlCommand
        Dim Opis1 As String = ""
        Dim Opis2 As String = ""
        Dim NazivRepSpecKomentPoKta As String = "crPrSpecKomPoKta"
        Dim NazivSpSpecKomPoKta As String = "sp_Specifikacija_Po_Komintenti"
        Dim pGreska As Greski
        Naslov = "SPECIFIKACIJA NA KOMINTENTI PO KONTA"
        Dim Izv As New IzvIfcKom
        ' DaNe.Da keeps the default layout name. DaNe.Ne switches the preview to the second
        ' layout, and the XLS branch makes the matching choice with its True/False flag.
        If SamoSaldo = DaNe.Ne Then NazivRepSpecKomentPoKta = "crPrSpecKomPoKta2"
        ' The division is looked up only for its description. If Podigni fails, Opis2 stays empty
        ' and pGreska is not checked again, so the report still runs. For example, Div "3" with
        ' the name "Sever" gives "3 Sever".
        If Div <> "" Then
            Dim OBrDiv As New BazaDivizii
            If OBrDiv.Podigni(Div, PodigniOpcii.Postoecki, pGreska) Then
                Opis2 = Div & " " & OBrDiv.Ime
            End If
        End If

       
        With SqlSpecKomPoKta
            ' The command uses the shared connection cn and the large timeout from TekOpc, because
            ' the procedure may scan many postings.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSpSpecKomPoKta
            ' GrpBy is always sent as given, even when empty. Unlike most filters, an empty value
            ' here stays an empty string and does not become DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@KojaPodelba", GrpBy))
            ' Each of the four dates follows one rule: an empty bound becomes DBNull, and a filled
            ' one is parsed into a DateTime. Order dates and document dates are separate ranges.
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If KomintOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KomintOd))
            End If

            If KomintDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KomintDo))
            End If

            ' The single unit code is sent as an Int32. The group of units in GSifOrgEd is passed
            ' on as text, without conversion.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If

            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            End If

            If Konta = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", Konta))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If KoiRegioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", KoiRegioni))
            End If


            ' Pod1 to Pod5 and SifTip are converted through Konv.TxtVoInt16, while TipKup and Nivo
            ' are passed as raw text.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If
            If Nivo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' Pat and Div go through Konv.ObjVoInt. Div therefore serves twice: as the text of the
            ' description and as the numeric filter.
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' KomercKako has no empty check, so it is always sent as a value and never as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))

            If Div = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            End If


        End With

        ' Any target other than "XLS" takes the preview path.
        If EkranPrinter = "XLS" Then
            Dim DS As New DataSet
            Dim SDA As New SqlClient.SqlDataAdapter
            Dim ColNaslov As New ArrayList
            Dim ColOsnova As New ArrayList
            Dim ColIznos1 As New ArrayList
            Dim ColIznos2 As New ArrayList


            SDA.SelectCommand = SqlSpecKomPoKta
            ' Fill names the resulting table after the procedure, because CommandText is passed as
            ' the table name.
            SDA.Fill(DS, SqlSpecKomPoKta.CommandText)

            Dim ExcelGen As New OfficeExcel.ExcelGenerator()

            If SamoSaldo = DaNe.Da Then
                ' The inner SmestiVoTabelaSpecKomKto call is evaluated first, so the same four
                ' lists it receives are then passed to CreateExceSpecKomKto. Only the document
                ' dates go to the sheet header; the order dates affect the data alone.
                ExcelGen.CreateExceSpecKomKto(ExcelGen.SmestiVoTabelaSpecKomKto(DS, ColNaslov, ColOsnova, ColIznos1, ColIznos2, True), ColNaslov, ColOsnova, ColIznos1, ColIznos2, Konv.ObjVoDate(DatDokOd), Konv.ObjVoDate(DatDokDo), "C7")                
            Else
                ExcelGen.CreateExceSpecKomKto(ExcelGen.SmestiVoTabelaSpecKomKto(DS, ColNaslov, ColOsnova, ColIznos1, ColIznos2, False), ColNaslov, ColOsnova, ColIznos1, ColIznos2, Konv.ObjVoDate(DatDokOd), Konv.ObjVoDate(DatDokDo), "C7")
            End If
        Else
            
            ' Opis1 is never filled in this method, so the second description is always empty.
            Dim IzvPregl As New IzvPreglFin(NazivRepSpecKomentPoKta, NazivSpSpecKomPoKta, Naslov, Opis2, Opis1)
            IzvPregl.ImaFlaOpisi = True
            Dim frmParam As New IzvPreglOpisi
            Dim FlaOpisi() As String
            ' PopolniOpisi gets a long positional list in which only the filters this report uses
            ' are filled. Every other slot is an empty string or DaNe.Ne. Positions matter, so
            ' adding a filter means placing it in its exact slot.
            IzvPreglOpisi.PopolniOpisi(SifOrgEd, "", GSifOrgEd, DatDokOd, DatDokDo, _
                     "", "", DatNalOd, DatNalDo, "", "", "", "", "", DaNe.Ne, _
                     KomintOd, DaNe.Ne, KomintDo, DaNe.Ne, "", DaNe.Ne, Konta, "", DaNe.Ne, "", "", DaNe.Ne, _
                     "", "", DaNe.Ne, TipKup, "", "", "", "", "", _
                     "", "", DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, _
                DaNe.Ne, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", "", DaNe.Ne, Nivo, _
                DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, KoiRegioni, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
                     "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
            ' FlaOpisi is declared but not created here. It holds whatever it contains after
            ' PopolniOpisi returns.
            IzvPregl.FlaOpisi = FlaOpisi
            IzvPregl.Text = Naslov
            IzvPregl.OutPutNa = EkranPrinter
            ' The preview receives the same configured command, so the procedure runs with the
            ' same parameters as in the XLS path. Title, target and descriptions are set before
            ' Startuvaj is called.
            IzvPregl.PostTekRep(SqlSpecKomPoKta)
            IzvPregl.Startuvaj()

            ' Only targets "E" and "G" show the form. Any other target goes through Startuvaj
            ' without showing it.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                IzvPregl.Show()
            End If
        End If

    End Sub

End Class
