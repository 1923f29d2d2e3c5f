' Two shared routines that build and launch report windows over stored procedures. Each routine
' picks a report name, procedure name and title from a flag. It then builds two caption strings,
' stFil1 and Pat1, by loading each coded filter and appending its code and name. Next it fills a
' SqlCommand with one parameter per filter, using DBNull where the filter string is empty. The
' command goes to a new IzvPreglMater through PostTekRep before Startuvaj, and the window is shown
' only for output "E" or "G".
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class IzvMater

    Public Shared Sub ZbPreglAkciiPoArt(ByVal EkranPrinter As String, _
                            ByVal OrgEd As String, ByVal KoiOE As String, _
                            ByVal DatDokOd As String, ByVal DatDokDo As String, _
                            ByVal Pat As String, ByVal PoPatnik As DaNe, _
                            ByVal Art As String, ByVal Paket As String, ByVal ZbPoPaket As DaNe)
        '*************************************************************************
        '*        Zbiren pregled na prodazba po artikli
        '*************************************************************************
        Dim cmdIzvestaj As New SqlCommand
        Dim res As IzvPreglMater
        Dim stFil1 As String, stFil2 As String, Pat1 As String
        Dim podigniGreski As Greski
        Dim rep As String
        Dim smt As String
        rep = "crAkcZb_PoArt"
        smt = "sp_AkciiPromo_ZbirenPoArt"
        stFil2 = "ZBIREN PREGLED NA AKCISKA PRODA@BA PO ARTIKLI"
        stFil1 = ""
        Pat1 = ""
        ' g stays "N" for any PoPatnik value except DaNe.Da, which gives "D".
        Dim g As String = "N"
        ' rep, smt and stFil2 change together, so the report layout always matches the procedure
        ' whose results it shows.
        If ZbPoPaket = DaNe.Da Then
            rep = "crAkcZb_PoPak"
            smt = "sp_AkciiPromo_ZbirenPoPaket"
            stFil2 = "ZBIREN PREGLED NA AKCISKA PRODA@BA PO AKCISKI PAKETI"
        End If
        If PoPatnik = DaNe.Da Then g = "D"

        Dim oe As BazaOrgEd
        Dim goe As BazaGrOrg
        Dim artikl As BazaArtikl
        Dim paketArt As BazaArtikl

        ' OrgEd wins for the caption. With OrgEd "12" and KoiOE "3", only the "12" line is shown,
        ' yet both @Sifra_OE=12 and @KoiOE="3" are still sent to the procedure.
        If OrgEd <> "" Then
            oe = New BazaOrgEd
            ' When Podigni returns False, the code is left out of the caption but is still sent as
            ' a parameter, so the report filters on it without naming it.
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (OrgEd & " " & oe.ImeOE & vbCrLf)
            End If
        ElseIf KoiOE <> "" Then
            goe = New BazaGrOrg
            If goe.Podigni(KoiOE, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (KoiOE & " " & goe.ImeGrOrg & vbCrLf)
            End If
        End If
        If Art <> "" Then
            artikl = New BazaArtikl
            If artikl.Podigni(Art, PodigniOpcii.Postoecki, podigniGreski) Then
                ' Article and package lines start with a line break, while the unit line ends with
                ' one. For example, only Art "A1" gives stFil1 = vbCrLf & "A1 name", which the
                ' Trim at construction cuts to "A1 name".
                stFil1 &= (vbCrLf & Art & " " & artikl.ImeArt)
            End If
        End If
        If Paket <> "" Then
            paketArt = New BazaArtikl
            If paketArt.Podigni(Paket, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (vbCrLf & Paket & " " & paketArt.ImeArt)
            End If
        End If
        ' The range line is written only when DatDokOd is filled, but DatDokDo is formatted into
        ' it as well, so both dates are expected together.
        If DatDokOd <> "" Then Pat1 = ("dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo))
        If Pat <> "" Then
            Dim pt As New BazaPatnici
            If pt.Podigni(Pat, PodigniOpcii.Postoecki, podigniGreski) Then
                Pat1 &= (vbCrLf & Pat & " " & pt.Ime)
            End If
        End If
        ' This note always closes Pat1, so Pat1 is never empty, even when no filter is given.
        Pat1 &= vbCrLf & "VREDNOSTI BEZ DDV"
        With cmdIzvestaj
            ' The command runs on the shared connection cn with the TekOpc.TimeOutOgromen timeout.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = smt

            ' Each filter sends DBNull when empty and the value otherwise. OrgEd and Pat go
            ' through Konv.ObjVoInt, dates through Convert.ToDateTime, which throws on text it
            ' cannot parse, and the rest are sent as strings.
            If Art = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Osnoven", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Osnoven", Art))
            End If
            If Paket = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", Paket))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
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
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            ' @PoPatnici is the only parameter that is never null; it is always "D" or "N".
            .Parameters.Add(New SqlParameter("@PoPatnici", g))


        End With

        ' Trim removes the leading and trailing line breaks left by the concatenations above.
        res = New IzvPreglMater(rep, smt, stFil2, stFil1.Trim, Pat1.Trim)
        res.Text = stFil2
        res.OutPutNa = EkranPrinter
        ' The command is attached before Prikazi and Startuvaj run with the same g that was sent
        ' as @PoPatnici.
        res.PostTekRep(cmdIzvestaj)
        res.Prikazi(g)
        res.Startuvaj(g)
        ' Any output value other than "E" or "G" skips Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then res.Show()

    End Sub

    ''' <summary>
    ''' Kontrolen switches to another report, procedure and title, and to orientation "P" instead of
    ''' "L". This routine has no PoPatnik flag.
    ''' </summary>
    Public Shared Sub DetPreglAkcii(ByVal EkranPrinter As String, _
                            ByVal OrgEd As String, ByVal KoiOE As String, _
                            ByVal DatDokOd As String, ByVal DatDokDo As String, _
                            ByVal Pat As String, _
                            ByVal Art As String, ByVal Paket As String, ByVal Kontrolen As DaNe, ByVal SifraDok As String)
        '*************************************************************************
        '*        Detalen pregled na akciskata prodazba
        '*************************************************************************
        Dim cmdIzvestaj As New SqlCommand
        Dim res As IzvPreglMater
        Dim stFil1 As String, stFil2 As String, Pat1 As String
        Dim podigniGreski As Greski
        Dim rep As String
        Dim smt As String
        rep = "crAkcDetPregl"
        smt = "sp_AkciiPromo_DetalenPregled"
        stFil2 = "DETALEN PREGLED NA AKCISKA PRODA@BA"
        stFil1 = ""
        Pat1 = ""
        ' Orientacija keeps "L" unless Kontrolen is DaNe.Da.
        Dim Orientacija As String = "L"
        If Kontrolen = DaNe.Da Then
            rep = "crAkc_Kontrolen"
            smt = "sp_AkciiPromo_Kontrolen"
            stFil2 = "PREGLED NA AKCISKA PRODA@BA BEZ AKCISKI PAKET"
            Orientacija = "P"
        End If


        Dim oe As BazaOrgEd
        Dim goe As BazaGrOrg
        Dim artikl As BazaArtikl
        Dim paketArt As BazaArtikl

        If OrgEd <> "" Then
            oe = New BazaOrgEd
            If oe.Podigni(OrgEd, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (OrgEd & " " & oe.ImeOE & vbCrLf)
            End If
        ElseIf KoiOE <> "" Then
            goe = New BazaGrOrg
            If goe.Podigni(KoiOE, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (KoiOE & " " & goe.ImeGrOrg & vbCrLf)
            End If
        End If
        If Art <> "" Then
            artikl = New BazaArtikl
            If artikl.Podigni(Art, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (vbCrLf & Art & " " & artikl.ImeArt)
            End If
        End If
        If Paket <> "" Then
            paketArt = New BazaArtikl
            If paketArt.Podigni(Paket, PodigniOpcii.Postoecki, podigniGreski) Then
                stFil1 &= (vbCrLf & Paket & " " & paketArt.ImeArt)
            End If
        End If
        If DatDokOd <> "" Then Pat1 = ("dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo))
        If Pat <> "" Then
            Dim pt As New BazaPatnici
            If pt.Podigni(Pat, PodigniOpcii.Postoecki, podigniGreski) Then
                Pat1 &= (vbCrLf & Pat & " " & pt.Ime)
            End If
        End If

        ' SifraDok is added to the caption in both modes, but it is sent to the procedure only
        ' when Kontrolen is not DaNe.Ne.
        If SifraDok <> "" Then
            Dim tip As New BazaTipDok
            If tip.Podigni(SifraDok, PodigniOpcii.Postoecki, podigniGreski) Then
                Pat1 &= (vbCrLf & SifraDok & " " & tip.ImeDok)
            End If
        End If
        Pat1 &= vbCrLf & "VREDNOSTI BEZ DDV"
        With cmdIzvestaj
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = smt

            If Art = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Osnoven", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Osnoven", Art))
            End If
            ' With DaNe.Ne only @Sifra_Art_Paket is added; otherwise only @Sifra_Dok. So in the
            ' other mode a Paket filter still shows in the caption but is never sent.
            If Kontrolen = DaNe.Ne Then
                If Paket = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Paket", Paket))
                End If
            Else
                If SifraDok = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
                End If
            End If

            ' The remaining parameters follow the same empty-to-DBNull rule and conversions as the
            ' summary routine, without @PoPatnici.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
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
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

        End With

        res = New IzvPreglMater(rep, smt, stFil2, stFil1.Trim, Pat1.Trim)
        res.Text = stFil2
        res.OutPutNa = EkranPrinter
        ' Orientation is set before the command is attached and the report started. Startuvaj is
        ' called without a flag here, and Prikazi is not called.
        res.Orientacija = Orientacija
        res.PostTekRep(cmdIzvestaj)
        res.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then res.Show()

    End Sub

End Class
