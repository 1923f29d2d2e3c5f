' Builds a sales report for a period, filtered by article and customer ranges and by many
' classification codes, and hands it to a report viewer form. The shared method first looks up
' display names for the supplier account and some optional codes and adds them to two subtitle
' strings. It then fills a stored-procedure SqlCommand with one named parameter per filter,
' sending DBNull wherever the filter string is empty. It does not execute the command itself. It
' passes the command, titles and filter descriptions to the form, starts the form, and shows it
' only for outputs "E" and "G".
Imports System.Data.SqlClient


Partial Public Class IzvKomerc


    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means "no filter". Non-empty values
    ''' are either converted through Konv helpers or Convert.ToDateTime, or sent as text. Exceptions
    ''' are PoKojDatum and KomercKako, which are always sent as given. The ordering argument is
    ''' reduced to a single letter.
    ''' </summary>
    Public Shared Sub ProdPoKomObjArt(ByVal EkranPrinter As String, _
                             ByVal OrgEd As String, _
                             ByVal KoiOE As String, _
                             ByVal DatOd As String, ByVal DatDo As String, _
                             ByVal ArtOd As String, ByVal ArtDo As String, _
                             ByVal KupOd As String, ByVal KupDo As String, _
                             ByVal Podred As Podreduvanje, _
                             ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, _
                             ByVal TipKup As String, ByVal Brand As String, _
                             ByVal Pod1 As String, ByVal Pod2 As String, _
                             ByVal KoiGradovi As String, ByVal Pat As String, _
                             ByVal TipDokProd As String, _
                             ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, _
                             ByVal Pod6 As String, ByVal Pod7 As String, ByVal Regioni As String, ByVal PoKojDatum As String, _
                             ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
                             ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal KomercKako As String)

        Dim cmd As SqlCommand = New SqlCommand
        ' ProcName is used both as the command text and as a constructor argument of the form, so
        ' both always name the same procedure. RepName goes only to the form.
        Dim RepName As String = "crNemaTakov"
        Dim ProcName As String = "sp_ProdPoDatKupObjArt"

        Dim Naslov As String
        Dim Podnaslov As String = ""
        Dim Podnaslov2 As String = ""

        Naslov = "PRODA@BA ZA PERIOD"
        ' Only Podreduvanje.PoKomintent changes the letter to "K". Every other ordering value is
        ' sent to @Podred as "A".
        Dim Pod As String = "A"
        Dim gr() As String
        Dim ers As Greski

        If Podred = Podreduvanje.PoKomintent Then Pod = "K"

        ' The supplier line is added only when the lookup of an existing account succeeds. If it
        ' fails, the subtitle stays empty, but Konto still filters the data through @Kto further
        ' down.
        If Konto <> "" Then
            Dim kom As New BazaKomint
            If kom.Podigni(Konto, PodigniOpcii.Postoecki, ers) Then Podnaslov = "Dobavuva~: " & Konto & " " & kom.ImeKup
        End If


        If Pod6 <> "" Then
            Dim tk6 As New BazaKDrugo6
            ' Each found code is prefixed with a newline even when Podnaslov is still empty.
            ' Example: Konto is empty and Pod6 "12" is found with name N, so Podnaslov becomes
            ' newline & "12  N". The Trim before the form is created strips that leading newline.
            If tk6.Podigni(Pod6, PodigniOpcii.Postoecki, ers) Then Podnaslov += vbNewLine & Pod6 & "  " & tk6.Ime
        End If
        If Pod7 <> "" Then
            Dim tk7 As New BazaKDrugo7
            If tk7.Podigni(Pod7, PodigniOpcii.Postoecki, ers) Then Podnaslov += vbNewLine & Pod7 & "  " & tk7.Ime
        End If

        ' Drugo6 and Drugo7 go into the second subtitle instead. They share the BazaDrugoX lookup,
        ' and KoeDrugo must be set to "6" or "7" before Podigni so the right code list is
        ' searched.
        If Drugo6 <> "" Then
            Dim obj As New BazaDrugoX
            obj.KoeDrugo = "6"
            If obj.Podigni(Drugo6, PodigniOpcii.Postoecki, ers) Then Podnaslov2 += vbNewLine & Drugo6 & " " & obj.Ime
        End If
        If Drugo7 <> "" Then
            Dim obj As New BazaDrugoX
            obj.KoeDrugo = "7"
            If obj.Podigni(Drugo7, PodigniOpcii.Postoecki, ers) Then Podnaslov2 += vbNewLine & Drugo7 & " " & obj.Ime
        End If


        With cmd


            ' The command uses the shared connection from modPrv, with the timeout taken from
            ' TekOpc.TimeOutGolem.
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure

            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, not by
            ' position. Each name below must therefore match a parameter of the procedure exactly;
            ' the order of the Add calls does not matter.
            .Parameters.Clear()
            .CommandText = ProcName

            ' The SQL type of each parameter is inferred from the .NET type of the value added.
            ' Here Sifra_OE and Pod7 go through TxtVoInt, Pod1 to Pod6 through TxtVoInt16, and the
            ' Drugo codes through ObjVoInt. Swapping a helper changes the type that is sent.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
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
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt(Pod7)))
            End If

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
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture. A non-empty date string it
                ' cannot parse throws FormatException before the form is ever created.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' No empty check is made here, so an empty PoKojDatum is sent as an empty string, not
            ' as DBNull.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                ' Article and customer bounds are sent as text without conversion. Either end of a
                ' range can be left open independently, by sending DBNull for that end only.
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
            ' @Podred always has a value, "A" or "K", worked out above from the ordering argument.
            .Parameters.Add(New SqlParameter("@Podred", Pod))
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


            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' KomercKako is passed unchanged, like PoKojDatum, and is also repeated in the
            ' description call below.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If


        End With

        ' The form receives the subtitles already trimmed, so a subtitle made only of found codes
        ' has no leading blank line.
        Dim frm As New IzvPreglKomerc(RepName, ProcName, Naslov, Podnaslov.Trim, Podnaslov2.Trim)
        frm.ImaFlaOpisi = True
        Dim Opisi As New IzvPreglOpisi
        ' The arguments are positional, so each empty string and DaNe.Ne placeholder has to stay
        ' in its slot. Filters that are real values here must line up with the ones sent to the
        ' procedure. gr enters as Nothing, and whatever PopolniOpisi leaves in it is what becomes
        ' FlaOpisi next.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, _
                               "", DatOd, DatDo, "", "", "", "", "", _
                               "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, _
                               KupDo, DaNe.Ne, "", DaNe.Ne, "", _
                               Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, TipKup, _
                               "", "", TipDokProd, "", _
                               "", "", Brand, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, _
                               DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, _
                               "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, _
                               Regioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, _
                               "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", PoKojDatum, KomercKako, _
                               "", "", "", "", "", "", DaNe.Ne, "", gr, "", "")
        ' FlaOpisi is set after PopolniOpisi returns, so it sees the descriptions that call
        ' produced. Setting it earlier would pass Nothing.
        frm.FlaOpisi = gr
        frm.Text = Naslov
        frm.OutPutNa = EkranPrinter

        ' The prepared command must be posted before Startuvaj runs, since it is the only place
        ' the form receives the parameters built above.
        frm.PostTekRep(cmd)
        frm.Startuvaj()
        ' Startuvaj runs for every output value. The form is made visible only for "E" and "G";
        ' for any other value, such as "P", it is started but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then frm.Show()

    End Sub


End Class
