' Builds and launches an article card report that lists either incoming or outgoing stock
' movements for one article. The code first checks a purchase-price privilege, then picks one of
' two stored procedures from the VlezIzlez flag and assembles a criteria text from organisational
' unit, article and partner lookups. Each filter becomes a stored procedure parameter, with DBNull
' for empty ones. The finished command goes to an IzvPreglMater form, which runs it and then shows
' or prints the result.
Imports System.Data
Imports System.Data.SqlClient

Imports WTrgP.VbUtil

Partial Public Class IzvMater


    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means no filter, except ArtikalOd,
    ''' which is required. SifOrgEd must convert to Int16, and the dates must parse with
    ''' Convert.ToDateTime, or the conversion throws.
    ''' </summary>
    Public Shared Sub KarticaArtikalSamoVlez(ByVal EkranPrinter As String, _
                                                    ByVal SifOrgEd As String, ByVal ArtikalOd As String, ByVal Komintent As String, _
                                                    ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal RastOpagj As RastiOpagja, _
                                                    ByVal KoiOE As String, ByVal VlezIzlez As String)

        ' When DaliAvic is "D", a user without the NabavniCeni privilege is stopped here. In other
        ' configurations that user still gets the report, but it is started in the "ogrnab" mode
        ' further down.
        If TekParam.DaliAvic = "D" AndAlso modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            Msg.Kazi("nedov-ovlast")
            Exit Sub
        End If


        Dim sel As String
        Dim cmd As New SqlCommand
        Dim iz As IzvPreglMater
        Dim kriumi As String, nasl As String
        Dim poraka As Greski
        Dim Report, sp As String
        '===============================
        Dim crRep As String = "crKartArtVar1"
        Dim crOrient As String = "P"
        Dim repName As String
        '===============================
        Report = "O"  'Opagjacki report
        nasl = "KARTICA NA ARTIKL NA "

        ' With a default group configured, NajdiZalGrp fills red1 by reference. The value is shown
        ' later in lblSpecInfo.
        Dim grupa As String = TekParam.DefGrupaOrgZal
        Dim red1 As Decimal
        If grupa <> "" Then
            UnvMater.NajdiZalGrp(grupa, ArtikalOd, red1)
        End If

        ' Any value other than "V" selects the outgoing procedure and title.
        If VlezIzlez = "V" Then
            sp = "sp_stavr_kart_art_vlez"
            nasl = nasl + "VLEZ"
        Else
            sp = "sp_stavr_kart_art_izlez"
            nasl = nasl + "IZLEZ"
        End If


        ' This check runs after the group lookup, so NajdiZalGrp may already have been called with
        ' an empty article.
        If ArtikalOd = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If


        ' A specific organisational unit takes precedence. KoiOE is cleared so that only @Sifra_OE
        ' carries a unit filter.
        If SifOrgEd <> "" And KoiOE <> "" Then KoiOE = ""

        ' The resulting "O" or "R" letter is passed to KartArtVar1.
        If RastOpagj = RastiOpagja.Opagjacki Then
            Report = "O"
        Else
            Report = "R"
        End If


        ' kriumi collects one line per resolved criterion. A lookup that fails adds nothing.
        If (SifOrgEd <> "") Then
            Dim oe As New BazaOrgEd
            If oe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, poraka) Then
                kriumi = kriumi + SifOrgEd + " " + oe.ImeOE + vbCrLf
            End If
        End If
        If (ArtikalOd <> "") Then
            Dim art As New BazaArtikl
            If art.Podigni(ArtikalOd, PodigniOpcii.Postoecki, poraka) Then
                kriumi = kriumi + ArtikalOd + " " + art.ImeArt + vbCrLf
            End If
        End If
        If Komintent <> "" Then
            Dim kup As New BazaKomint
            If kup.Podigni(Komintent, PodigniOpcii.Postoecki, poraka) Then kriumi = kriumi + "Komintent: " + Komintent + " " + kup.ImeKup.Trim
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            ' Each empty filter is sent as DBNull.Value rather than as an empty string.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art(", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If
        End With

        ' The form gets the report name, procedure, title and criteria. The unit and group are
        ' also copied onto it for its own use.
        iz = New IzvPreglMater(crRep, sp, nasl, kriumi, sel)
        iz.Text = nasl
        iz.gSifraOe = SifOrgEd
        iz.gGrupaOe = KoiOE

        iz.OutPutNa = EkranPrinter
        iz.Orientacija = crOrient
        ' The fully parameterised command must be posted before KartArtVar1 and Startuvaj run.
        iz.PostTekRep(cmd)
        iz.KartArtVar1(Report)

        If grupa <> "" Then
            iz.lblSpecInfo.Text = modPrv.resTek.GetStrRob("g-vkzal") + "  " + red1.ToString
        End If

        ' In this configuration the report is printed in English with the Latin title font.
        If TekParam.DaliAvic = "D" Then
            iz.JazikZaPec = "EN"
            iz.SetFontNaslovLat()
        End If


        If modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            iz.Startuvaj("ogrnab")
        Else
            iz.Startuvaj()
        End If
        ' Only the "E" and "G" targets open the form window. Any other EkranPrinter value leaves
        ' output to Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then iz.Show()

    End Sub



End Class
