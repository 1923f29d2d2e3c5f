' Looks up article data for a document line in two ways. QueryFixniPolinja fills a caller-supplied
' SqlCommand with the article code, a warehouse unit and a long list of output parameters. It then
' picks one of two stored procedures from the document's warehouse mode and runs it, leaving every
' result in the command's Parameters collection for the caller to read. Through wSite4 and wSite2
' it also reports which mode it chose, so the caller can tell which extra outputs exist.
' NajdiPrimaPolinja separately shows a partner price for the current article in lblZalPrima.
Partial Public Class MaskDokrStavki

    ''' <summary>
    ''' The method returns nothing except the two ByRef values; its results are the output values
    ''' left on SelCmd. wSite4 is True only in mode "D", and wSite2 is "2" only in mode "2" and
    ''' empty otherwise.
    ''' </summary>
    Private Sub QueryFixniPolinja(ByVal SelCmd As SqlClient.SqlCommand, ByVal wSifArt As String, ByRef wSite4 As Boolean, ByRef wSite2 As String)
        Dim wSproc As String

        ' The branches are tested in order, so a document mode of "D" or "2" wins over
        ' bSkolPrikazan. For example, brdok "2" with bSkolPrikazan True still takes the "2" branch
        ' and its warehouse units below.
        Dim brdok As String = bVoForma.MojDokr.DaliZbirenMag
        ' This is reset first because only the "2" branch assigns it; without the reset, a value
        ' passed in by the caller would survive into the other three cases.
        wSite2 = ""
        If brdok = "D" Then
            wSite4 = True
            wSproc = "SP_lanvenex_opsiren4"

        ElseIf brdok = "2" Then
            wSite2 = "2"
            wSite4 = False
            wSproc = "SP_lanvenex_opsiren4"

        ElseIf bSkolPrikazan = True Then
            wSite4 = False
            wSproc = "SP_lanvenex_opsiren4"

        Else
            wSite4 = False
            ' Only this fallback uses the plain procedure, and in this case none of the extra
            ' warehouse parameters are added.
            wSproc = "SP_lanvenex_opsiren"
        End If

        With SelCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wSproc
            .Connection = cn
            ' Clearing lets the same SqlCommand be reused across calls; otherwise parameters from
            ' a previous article or mode would be sent again and every name added below would be
            ' duplicated.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            ' In mode "D" the main unit comes from the document's OePrva. Every other case uses
            ' the unit typed on the form, converted through Konv.TxtVoInt16.
            If wSite4 = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.MojDokr.OePrva)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
            End If
            ' From here on the procedure fills in the values. The Size given to each Char output
            ' caps how much text it can bring back.
            .Parameters.Add(New SqlClient.SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Rabat_Dali", SqlDbType.Char, 1))
            .Parameters("@Rabat_Dali").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            ' Decimal outputs get an explicit Scale so fractional digits survive the round trip.
            ' With the default scale of 0, a price such as 12.3456 would lose its fraction.
            .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters("@procosn").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4
            ' @btezina exists only when the form works with gross weight, so reading it by name in
            ' any other mode would fail.
            If bVoForma.BrutoTez_MatDok = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@btezina", SqlDbType.Decimal))
                .Parameters("@btezina").Direction = ParameterDirection.Output
                .Parameters("@btezina").Scale = 4
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            ' These dates come back as SmallDateTime; if the procedure leaves them unset they hold
            ' DBNull, which must be checked before converting.
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", SqlDbType.Char, 1))
            .Parameters("@RokKontrDali").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", SqlDbType.SmallInt))
            .Parameters("@Drugo5").Direction = ParameterDirection.Output

            ' These three use scales of 6, 6 and 2 instead of the 4 used elsewhere, so a new
            ' output meant to match them must copy its scale.
            .Parameters.Add(New SqlClient.SqlParameter("@SoaNabCena", SqlDbType.Decimal))
            .Parameters("@SoaNabCena").Direction = ParameterDirection.Output
            .Parameters("@SoaNabCena").Scale = 6
            .Parameters.Add(New SqlClient.SqlParameter("@SoaDokCena", SqlDbType.Decimal))
            .Parameters("@SoaDokCena").Direction = ParameterDirection.Output
            .Parameters("@SoaDokCena").Scale = 6
            .Parameters.Add(New SqlClient.SqlParameter("@SoaUces", SqlDbType.Decimal))
            .Parameters("@SoaUces").Direction = ParameterDirection.Output
            .Parameters("@SoaUces").Scale = 2

            ' These extra warehouse parameters are added in exactly the three cases above that
            ' chose SP_lanvenex_opsiren4, and never for SP_lanvenex_opsiren. If the selection of wSproc
            ' changes, this condition must change with it, or the procedure gets parameters that
            ' do not match.
            If wSite4 = True Or bSkolPrikazan = True Or wSite2 = "2" Then ''ako da sobira i roba od drugi magacini
                ' Modes "D" and "2" take their three units from the document: OeVtora, the form's
                ' unit and OePrva. The bSkolPrikazan case alone takes the first and third from
                ' TekParam's OrgSpecZal2 and OrgSpecZal1. @sifra_oe2 is the form's unit in both.
                If wSite4 = True Or wSite2 = "2" Then ''ako da sobira i roba od drugi magacini
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe1", Konv.TxtVoInt16(bVoForma.MojDokr.OeVtora)))
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe2", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe3", Konv.TxtVoInt16(bVoForma.MojDokr.OePrva)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe1", Konv.TxtVoInt16(TekParam.OrgSpecZal2)))
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe2", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe3", Konv.TxtVoInt16(TekParam.OrgSpecZal1)))
                End If

                ' Each of the three units gets its own vlez, izlez, cena and dancena outputs,
                ' numbered to match @sifra_oe1 to @sifra_oe3.
                .Parameters.Add(New SqlClient.SqlParameter("@vlez1", SqlDbType.Decimal))
                .Parameters("@vlez1").Direction = ParameterDirection.Output
                .Parameters("@vlez1").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@izlez1", SqlDbType.Decimal))
                .Parameters("@izlez1").Direction = ParameterDirection.Output
                .Parameters("@izlez1").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@cena1", SqlDbType.Decimal))
                .Parameters("@cena1").Direction = ParameterDirection.Output
                .Parameters("@cena1").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@dancena1", SqlDbType.Char, 1))
                .Parameters("@dancena1").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@vlez2", SqlDbType.Decimal))
                .Parameters("@vlez2").Direction = ParameterDirection.Output
                .Parameters("@vlez2").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@izlez2", SqlDbType.Decimal))
                .Parameters("@izlez2").Direction = ParameterDirection.Output
                .Parameters("@izlez2").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@cena2", SqlDbType.Decimal))
                .Parameters("@cena2").Direction = ParameterDirection.Output
                .Parameters("@cena2").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@dancena2", SqlDbType.Char, 1))
                .Parameters("@dancena2").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@vlez3", SqlDbType.Decimal))
                .Parameters("@vlez3").Direction = ParameterDirection.Output
                .Parameters("@vlez3").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@izlez3", SqlDbType.Decimal))
                .Parameters("@izlez3").Direction = ParameterDirection.Output
                .Parameters("@izlez3").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@cena3", SqlDbType.Decimal))
                .Parameters("@cena3").Direction = ParameterDirection.Output
                .Parameters("@cena3").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@dancena3", SqlDbType.Char, 1))
                .Parameters("@dancena3").Direction = ParameterDirection.Output
            End If

            ' The procedure's RETURN status lands here rather than in a result set; the caller can
            ' read it from @Greska after execution.
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            ' No result set is read, because all data arrives through the output parameters above.
            ' Nothing here catches errors, so a failed conversion or SQL error reaches the caller.
            ' The connection cn must already be open.
            .ExecuteNonQuery()
        End With
    End Sub


    ''' <summary>
    ''' Shows in lblZalPrima the price the document's partner has for the given article, when the
    ''' form setting and the document kind allow it.
    ''' </summary>
    Private Sub NajdiPrimaPolinja(ByVal wSegaSifArt As String)
        Dim PZC As Decimal
        Dim TS As Decimal = 0
        Dim wTar17 As String = ""
        Dim wTar16 As String = ""
        Dim dErr As Decimal = 0
        Dim wNazTar As String = ""
        Dim wNazTar2 As String = ""
        Dim wOpis As String = ""

        ' When the feature is off the label is left as it is, not cleared.
        If bVoForma.ZalPrimaDolu <> "D" Then
            Exit Sub
        End If
        ' For any other document kind the label is emptied, so a price from an earlier article is
        ' not left showing.
        If bVoForma.MojDokr.Sifra_Za <> "3" Then
            lblZalPrima.Text = ""
            Exit Sub
        End If

        Dim wSifPrima As String
        Dim wCenaOdPartner As Decimal


        ' Sifra_prim identifies the partner whose price is looked up; it is passed on without any
        ' check here.
        wSifPrima = bVoForma.MojDokr.Sifra_prim

        ' Only wCenaOdPartner is used from this call; the other variables passed in are not read
        ' afterwards. A False result empties the label.
        If Not UnvMater.NajdiCeniITar(wSifPrima, wSegaSifArt, PZC, wTar17, TS, wTar16, wNazTar, wNazTar2, wCenaOdPartner, wOpis, dErr) Then
            lblZalPrima.Text = ""
        Else
            ' ToString uses the current culture, so the decimal separator shown follows the
            ' machine's settings.
            lblZalPrima.Text = wCenaOdPartner.ToString
        End If
    End Sub

End Class
