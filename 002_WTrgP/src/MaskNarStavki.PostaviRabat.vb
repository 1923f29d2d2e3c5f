' Works out the percentage kept in txtRabat (or in txtPloviUcesOsn when several percentage columns
' are active), checks a newly entered article code, and recalculates the row's derived price in
' txtPCena. The percentage comes either from a caller-supplied range, from the stored procedures
' SP_DajRabatZaTipKup or SP_DajRabat_Kup_Podel, or from the header field txtUces. Both NajdiRabat
' and PostaviRabat then force it to zero by the same rules: a blocked location in acRabatNeLokac,
' or a RabatArtDali flag that is not "D". txtSifraArt_Izlez runs the lookups first, then the
' validations, and finally FlexVlezVoRabat, which decides whether the grid's rabat column can be
' edited. Every database call uses the shared connection cn and treats a return value of 0 as
' success.
Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class MaskNarStavki
    'PREDEFINIRANI OTKACUVANJA


    'POMOSNI PROMENLIVI

    
    Private Sub VidiRabatPodelArt(ByVal PredloziDef As Boolean)
        Dim ucesOd As Decimal
        Dim ucesDo As Decimal
        Dim wPgr As String

        wPgr = bTekPgr

        ' ucesOd and ucesDo come back as a lower and an upper bound, and a negative bound is
        ' ignored. For example, with ucesOd 2, ucesDo 10 and PredloziDef True, the field is set to
        ' 2. With PredloziDef False and 15 already typed, the value is capped to 10. If the lookup
        ' returns False, txtRabat keeps whatever it holds.
        If bVoForma.MojPodelArtKomUsl.NajdiRabat_Seopf_Kanal_Podel(bAbsIzborCeni.ToString(), wPgr, True, ucesOd, ucesDo, bVoForma.MojNar.Sifra_Kup) Then
            If PredloziDef AndAlso ucesOd >= 0 Then txtRabat.Text = ucesOd.ToString
            Dim tekRabat As Decimal = Konv.TxtVoDec(txtRabat.Text)
            If ucesDo >= 0 AndAlso tekRabat > ucesDo Then
                txtRabat.Text = ucesDo.ToString
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets txtRabat (and in one layout txtPloviUcesOsn) from the article and customer-type lookup.
    ''' If the procedure reports an error, both fields are left as they were.
    ''' </summary>
    Private Sub VidiRabatPoPodgr(ByVal wSifArt As String)
        Dim wUces As Decimal
        Dim wUces2 As Decimal

        ' The special per-customer lookup takes priority and replaces everything below when both
        ' settings apply.
        If TekParam.CenKomPodgrSpec = "D" AndAlso bVoForma.CenKomPodgrKojaPodel <> "" Then
            VidiRabatKomPoPodgrSpec(wSifArt)
            Exit Sub
        End If

        ' "D" requires the row flag to be exactly "D", while "A" only blocks an explicit "N". So
        ' under "A" a blank flag still lets the lookup run.
        If TekParam.RabatArtDali = "D" Then
            If bTekRabatDali <> "D" Then
                txtRabat.Text = "0"
                Exit Sub
            End If
        ElseIf TekParam.RabatArtDali = "A" Then
            If bTekRabatDali = "N" Then
                txtRabat.Text = "0"
                Exit Sub
            End If
        End If


        Dim succes As Boolean = False
        Dim cmdTekst As New SqlCommand
        Dim sSQL As String = "SP_DajRabatZaTipKup"
        With cmdTekst
            .CommandType = CommandType.StoredProcedure
            .CommandText = sSQL
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@tipkup", bVoForma.KomintTipKupZaCenPoPodgr))
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            ' The parameter is added only for type "B"; otherwise the procedure gets no value for
            ' @TipPodelArt.
            If bVoForma.CenPoPodgrTipArt = "B" Then
                .Parameters.Add(New SqlParameter("@TipPodelArt", "B"))
            End If
            .Parameters.Add("@uces", SqlDbType.Decimal, 40)
            .Parameters("@uces").Direction = ParameterDirection.Output
            .Parameters("@uces").Scale = 4
            .Parameters.Add("@uces2", SqlDbType.Decimal, 40)
            .Parameters("@uces2").Direction = ParameterDirection.Output
            .Parameters("@uces2").Scale = 4
            .Parameters.Add("@uces3", SqlDbType.Decimal, 40)
            .Parameters("@uces3").Direction = ParameterDirection.Output
            .Parameters("@uces3").Scale = 4
            .Parameters.Add("@Greska", SqlDbType.Int)
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            ' Only @uces and, in one layout, @uces2 are read; @uces3 is requested but not used
            ' here.
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wUces = Konv.ObjVoDec(cmdTekst.Parameters("@Uces").Value)

                If bVoForma.PovRabatiVoGrid = "2" _
                AndAlso bVoForma.MojNar.Rabati3 = "3" Then
                    'komerc treba da ima j1 u kolona rabat2 i j2 u kolona rabat3
                    txtPloviUcesOsn.Text = wUces.ToString
                    ' This reads the current txtRabat, so an amount the user already entered above
                    ' zero is never overwritten by @uces2.
                    If bVoForma.CenPoPodgr_Rabat2 = "D" AndAlso Konv.TxtVoDec(txtRabat.Text) <= 0 Then
                        'ama ako nema j2 a ima j-rabat2 treba da go stavi i vo kolona rabat3.
                        wUces2 = Konv.ObjVoDec(cmdTekst.Parameters("@Uces2").Value)
                        txtRabat.Text = wUces2.ToString
                    End If

                Else
                    txtRabat.Text = wUces.ToString
                End If
            End If
        End With

    End Sub

    Private Sub VidiRabatKomPoPodgrSpec(ByVal wSifArt As String)
        Dim succes As Boolean = False
        Dim cmdTekst As New SqlCommand
        Dim sSQL As String = "SP_DajRabat_Kup_Podel"
        Dim wUces As Decimal
        With cmdTekst
            .CommandType = CommandType.StoredProcedure
            .CommandText = sSQL
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bVoForma.MojNar.Sifra_Kup))
            .Parameters.Add(New SqlParameter("@Sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@KojaPodel", bVoForma.CenKomPodgrKojaPodel))

            .Parameters.Add("@uces", SqlDbType.Decimal, 40)
            .Parameters("@uces").Direction = ParameterDirection.Output
            .Parameters("@uces").Scale = 4
            .Parameters.Add("@uces2", SqlDbType.Decimal, 40)
            .Parameters("@uces2").Direction = ParameterDirection.Output
            .Parameters("@uces2").Scale = 4
            .Parameters.Add("@uces3", SqlDbType.Decimal, 40)
            .Parameters("@uces3").Direction = ParameterDirection.Output
            .Parameters("@uces3").Scale = 4
            .Parameters.Add("@Greska", SqlDbType.Int)
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wUces = Konv.ObjVoDec(cmdTekst.Parameters("@Uces").Value)
                txtRabat.Text = wUces.ToString
            End If
        End With

    End Sub

    ''' <summary>
    ''' Applies one percentage to the current edit field and to every grid row that has an article
    ''' code. The column written, ucesosn or rabat, follows the same test as the edit field, so the
    ''' two stay consistent.
    ''' </summary>
    Public Sub PostaviRabat(ByVal NovUces As Decimal)
        Dim i As Integer
        Dim wGreska As Greski

        Dim wNovUces As String = NovUces.ToString
        Dim txtADest As NumTextBox
        ' With several percentage columns and no quantity split, the value goes to
        ' txtPloviUcesOsn; otherwise it goes to txtRabat. NajdiRabat makes the same choice.
        If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
            txtADest = txtPloviUcesOsn
        Else
            txtADest = txtRabat
        End If
        txtADest.Text = wNovUces


        ' Ako smeta preku magacin - nema rabat
        If bVoForma.RabatOgrLokacIma _
        AndAlso bVoForma.MojNar.VlIzl = "I" _
        AndAlso Array.IndexOf(bVoForma.acRabatNeLokac, bTekLokac) >= 0 Then
            ' This check and the one below use the current row's bTekLokac and bTekRabatDali. The
            ' loop re-checks each grid row against its own article record.
            txtADest.Text = "0"
        End If

        If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
            If bVoForma.MojNar.VlIzl = "I" Then
                If bTekRabatDali <> "D" Then
                    txtADest.Text = "0"
                End If
            End If
        End If

        Dim wSifArt As String
        Dim newUces As String

        With MojList
            ' Grid rows are numbered from 1 to BrojNaRedici, and rows whose trimmed sifra_art is
            ' empty are left untouched.
            For i = 1 To .BrojNaRedici
                wSifArt = .Pole("sifra_art", i).Trim
                If wSifArt <> "" Then
                    newUces = wNovUces
                    ' A zero value is written without loading the article, since the zeroing rules
                    ' could not change it.
                    If NovUces = 0 Then
                        newUces = "0"
                    Else
                        ' Ako smeta preku magacin - nema rabat
                        If bVoForma.RabatOgrLokacIma _
                        AndAlso bVoForma.MojNar.VlIzl = "I" Then
                            Dim MagArt As New BazaArtikl
                            ' The article record is loaded separately for the location rule and
                            ' for the flag rule, so a row can be read twice. If Podigni fails, the
                            ' row keeps the new value.
                            If MagArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then
                                If Array.IndexOf(bVoForma.acRabatNeLokac, MagArt.Lokacija.Trim) >= 0 Then
                                    newUces = "0"
                                End If
                            End If
                        End If

                        If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
                            If bVoForma.MojNar.VlIzl = "I" Then
                                Dim MagArt As New BazaArtikl
                                If MagArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then
                                    If MagArt.RabatDali <> "D" Then
                                        newUces = "0"
                                    End If
                                End If
                            End If
                        End If

                    End If
                    If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
                        .Stavi("ucesosn", i, newUces)
                    Else
                        .Stavi("rabat", i, newUces)
                    End If
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Lowers Cena in place by ProcPopust percent, divided by a numeric modifier. For example, Cena
    ''' 1000 with 10 percent gives 900 for modifier "D" (divisor 1) and 950 for modifier "2".
    ''' Modifier "N", or a percentage of 0, leaves the price unchanged.
    ''' </summary>
    Private Sub PresmSpecCena(ByRef Cena As Decimal, ByVal ProcPopust As Decimal, ByVal Modifikator As String)
        Dim ModNum As Decimal = 1
        If ProcPopust = 0 _
        OrElse Modifikator = "N" Then Exit Sub
        ' This is a string comparison, so only text ordering between "2" and "9" selects a
        ' divisor; any other modifier keeps the divisor 1.
        If Modifikator >= "2" AndAlso Modifikator <= "9" Then
            ModNum = Convert.ToDecimal(Modifikator)
        End If
        'Ova e kako vo Lotus
        Cena = System.Math.Round(Cena * (1 - (ProcPopust / ModNum / 100)), 0)
    End Sub

    ''' <summary>
    ''' Recomputes every order line's price from its current STDokCena and writes the result to both
    ''' STDokCena and STMagCena. Repeated calls therefore compound: 10 percent applied twice turns
    ''' 1000 into 810.
    ''' </summary>
    Public Sub SrediSpecCeni(ByVal SpecPopust As Decimal)
        Dim i As Integer

        Dim MagArt As New BazaArtikl
        Dim wGreska As Greski

        ' Stavkite ostanuvaat ista tuka,
        ' deka se podredeni spored sifra vo nar_stavki
        For i = 0 To UBound(bVoForma.MojNar.Stavki)
            With bVoForma.MojNar.Stavki(i)
                Dim wSifArt As String = .STSifra_Art
                Dim wDokCena As Decimal = .STDokCena
                ' This is reset for each line, so when the article is not found the default "D"
                ' (divisor 1) applies instead of the previous line's modifier.
                Dim wModif As String = "D"
                If MagArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wGreska) Then
                    wModif = MagArt.PopusMar
                End If
                PresmSpecCena(wDokCena, SpecPopust, wModif)
                .STDokCena = wDokCena
                .STMagCena = wDokCena
            End With
        Next

    End Sub

    ''' <summary>
    ''' Runs when the grid moves to another row. It reloads the extra fields for that row's
    ''' sifra_art and recalculates in a fixed order, ending with FlexVlezVoRabat so that the rabat
    ''' column's edit state matches the new row.
    ''' </summary>
    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        NajdiDodPolinja(MojList.Pole("sifra_art"), False, False)
        PrikDodPolinja()

        PresmRazlCena()
        PresmPakuv()
        PresmDanEdIVkupno()

        FcePresm()

        PrikSumi()

        FlexVlezVoRabat()

    End Sub

    ''' <summary>
    ''' Sets the rabat column to editable or read-only. Combinations not covered by any branch leave
    ''' the column as the previous row left it.
    ''' </summary>
    Private Sub FlexVlezVoRabat()
        If bVoForma.PodTipNar <> "S" Then
            If bVoForma.SlobRabatKDrugo2 = "D" AndAlso _
                bVoForma.MojNar.VlIzl = "I" Then
                If bVoForma.SegaKomintSlobRabat = "D" Then
                    MojList.PoleSetReadOnly("rabat", False)
                Else
                    MojList.PoleSetReadOnly("rabat", True)
                End If
            End If

        Else
            If bVoForma.SegaKomintSlobRabat = "D" AndAlso _
                bVoForma.MojNar.VlIzl = "I" Then
                MojList.PoleSetReadOnly("rabat", False)
            Else
                If bVoForma.NarRabatVleziFlex = "D" AndAlso _
                    bVoForma.MojNar.VlIzl = "I" Then
                    ' When RabatArtDali is "D", "A" or "W", this decides alone from the row flag
                    ' and skips the check further down.
                    If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" OrElse TekParam.RabatArtDali = "W" Then
                        If bTekRabatDali = "D" Then
                            MojList.PoleSetReadOnly("rabat", False)
                        Else
                            MojList.PoleSetReadOnly("rabat", True)
                        End If
                        Exit Sub
                    End If

                End If
                If bVoForma.SlobRabatKDrugo2 = "D" AndAlso _
                    bVoForma.MojNar.VlIzl = "I" Then
                    MojList.PoleSetReadOnly("rabat", True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on a provisional code value. Unlike txtSifraArt_Izlez, it does not look up the
    ''' percentage or run any of the validations.
    ''' </summary>
    Private Sub txtSifraArt_ImamVrednost() Handles txtSifraArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena, False)
        PrikDodPolinja()
        FcePresm()
        DajBojaGol_Od_BarKod()
    End Sub

    Private Function ProvDozvolenArt() As Boolean
        Dim wSifArt As String = txtSifraArt.Text.Trim
        If wSifArt = "" Then Return True
        If TekParam.ProvOptDozv = "Z" _
        AndAlso bVoForma.MojNar.VlIzl = "V" AndAlso bVoForma.MojNar.Znak = 1 Then
            Dim cmdTekst As New SqlCommand
            Dim zasOptDozv As String
            Dim Sostojba As Decimal = 0
            Dim wSifra_oe As String = bVoForma.txtSifra_oe.Text
            Dim succes As Boolean

            Try
                With cmdTekst
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_OptZal_Dozv"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifra_oe))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

                    .Parameters.Add("@OptDozvoleno", SqlDbType.Char, 1)
                    .Parameters("@OptDozvoleno").Direction = ParameterDirection.Output

                    .Parameters.Add("@Greska", SqlDbType.Int)
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    .ExecuteNonQuery()

                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        succes = True
                    Else
                        succes = False
                    End If

                    If succes Then
                        zasOptDozv = Konv.ObjVoStr(cmdTekst.Parameters("@OptDozvoleno").Value)
                        If zasOptDozv = "N" Then
                            Msg.Por("art-opt-nedozv", "Art:" & wSifArt & "-" & txtImeArt.Text.Trim)
                            Return False
                        End If
                    End If

                End With

            Catch Exc As Exception
                succes = False
                ' On an exception the message box is shown and execution falls through to the
                ' final Return True, so the article is accepted.
                MessageBox.Show(Exc.GetBaseException.ToString & " " & Exc.Message)

            End Try


        End If
        Return True
    End Function

    ''' <summary>
    ''' Validates the article code when focus leaves the field, returning False to reject it. The
    ''' extra fields and the percentage are filled before the duplicate, inactive and supplier
    ''' checks, so a rejected code may already have populated them.
    ''' </summary>
    Private Function txtSifraArt_Izlez() As Boolean
        Dim b As BazaArtikl             'Ne treba da go snimam
        Dim wGreska As Greski
        Dim wKojaLin As Integer

        Dim rabatNajden As Boolean = False
        If txtSifraArt.Text.Trim <> "" Then
            If Not ProvDozvolenArt() Then Return False
        End If
        ' rabatNajden starts False, is handed to NajdiDodPolinja, and is then passed on to
        ' NajdiRabat as wNajdeSpecificenRabat.
        NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena, rabatNajden)
        NajdiRabat(rabatNajden)
        PrikDodPolinja()
        FcePresm()
        DajBojaGol_Od_BarKod()

        Dim SifraArtZaPretresuvanje As String = txtSifraArt.Text.Trim
        If TekParam.DvaIstiArtJavi = "P" OrElse TekParam.DvaIstiArtJavi = "2" Then
            ' The current row index is passed, and wKojaLin receives the row that already holds
            ' the same code for the message.
            If ProvIstiArt(SifraArtZaPretresuvanje, MojList.TekovnaRedica, wKojaLin) Then
                Msg.Kazi("art-poveke-stv", "." & txtSifraArt.Text & ": Linija " & wKojaLin.ToString)
                Return False
            End If
        End If

        If bVoForma.ZabrNeaktArt = "P" _
        OrElse bVoForma.ZabrNeaktArt = "D" Then
            'prov dali e aktiven.
            b = New BazaArtikl
            If b.Podigni(SifraArtZaPretresuvanje, PodigniOpcii.Postoecki, wGreska) AndAlso b.Aktiven = "N" Then
                Msg.Por("artneakt")
                Return False
            End If
        End If
        

        If SifraArtZaPretresuvanje <> "" Then
            If TekParam.DM5 = "D" _
            OrElse (TekParam.UpMal AndAlso bVoForma.MojNar.Sifra_Nar <> "42") Then
                If bVoForma.MojNar.VlIzl = "V" _
                AndAlso bTekKto <> bVoForma.MojNar.Sifra_Kup Then
                    Msg.Kazi("ne-e-toj-dobav")

                    txtSifraArt.Text = ""
                    txtImeArt.Text = ""

                    Return False
                End If
            End If
        End If

        FlexVlezVoRabat()
        Return True

    End Function

   

    ''' <summary>
    ''' Requires a status whenever an article is entered and accepts an empty article. It then loads
    ''' the stock for that status into lblTekSost and, for order codes listed in TipNarStatusVoNar,
    ''' fills reservations from that amount.
    ''' </summary>
    Private Function txtSifra_KatStatus_Izlez() As Boolean
        Dim bNajdiRezerv As Boolean = False

        If txtSifraArt.Text.Trim <> "" AndAlso txtSifra_KatStatus.Text.Trim = "" Then Return False
        If txtSifraArt.Text.Trim = "" Then Return True

        ZemiZalihaZaStatus(txtSifraArt.Text, txtSifra_KatStatus.Text)
        If bVoForma.MojNar.Sifra_Nar <> "" Then
            Dim wStatus As String = bVoForma.TipNarStatusVoNar
            ' The list is split on commas without trimming. For example, "10,12" matches order
            ' code "12", but "10, 12" yields the entry " 12", which does not match.
            If Array.IndexOf(wStatus.Split(","c), bVoForma.MojNar.Sifra_Nar) >= 0 Then
                Dim tekSostZaRez As Decimal = Konv.TxtVoDec(lblTekSost.Text)
                NapolniRezerv(txtSifraArt.Text, tekSostZaRez, True, 0, 0)
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Adds up the Sostojba column over every row returned for the order's unit, article and
    ''' status, and shows the total in lblTekSost. If no rows are returned, the label shows 0.
    ''' </summary>
    Private Sub ZemiZalihaZaStatus(ByVal Sifra_art As String, ByVal KatStatus As String)
        Dim MojReader As SqlDataReader
        Dim cmdTekst As New SqlCommand
        Dim Sostojba As Decimal

        With cmdTekst
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Sostojbamag_po_lotovi_lokacii10"
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", bVoForma.MojNar.Sifra_oe))
            .Parameters.Add(New SqlParameter("@sifra_art", Sifra_art))
            .Parameters.Add(New SqlParameter("@Sifra_KatStatus", KatStatus))
            .Parameters.Add("@Greska", SqlDbType.Int)
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        End With

        MojReader = cmdTekst.ExecuteReader()
        Sostojba = 0

        While MojReader.Read()
            Sostojba += Konv.ObjVoDec(MojReader("Sostojba"))
        End While
        MojReader.Close()
        lblTekSost.Text = Konv.ObjVoStr(Sostojba)

    End Sub


    ''' <summary>
    ''' Copies the header value from txtUces into the target field only when that field still looks
    ''' unset. That means the field is empty, the price is empty, or both the field and the quantity
    ''' are zero. In single-column mode the zero case also requires that no specific value was
    ''' found. An empty article code clears txtRabat instead.
    ''' </summary>
    Private Sub NajdiRabat(ByVal wNajdeSpecificenRabat As Boolean)
        Dim PoveKrajniRabati2 As Boolean = RabatiPovekeIma()

        Dim PovolenoeAvtoRabatNaRedica As Boolean = False

        If txtSifraArt.Text.Trim = "" Then
            txtRabat.Text = ""
            PovolenoeAvtoRabatNaRedica = True
        ElseIf ((Not PoveKrajniRabati2) AndAlso txtRabat.Text.Trim = "" _
        OrElse (PoveKrajniRabati2 AndAlso Not KolicRabatRasprDali() AndAlso txtPloviUcesOsn.Text.Trim = "")) OrElse _
               (PoveKrajniRabati2 AndAlso KolicRabatRasprDali() AndAlso txtRabat.Text.Trim = "") OrElse _
        txtCena.Text.Trim = "" OrElse _
        ((Not PoveKrajniRabati2 AndAlso Not wNajdeSpecificenRabat AndAlso Konv.TxtVoDec(txtRabat.Text) = 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0) OrElse _
        (PoveKrajniRabati2 AndAlso Not KolicRabatRasprDali() AndAlso Konv.TxtVoDec(txtPloviUcesOsn.Text) = 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0)) OrElse _
        (PoveKrajniRabati2 AndAlso KolicRabatRasprDali() AndAlso Konv.TxtVoDec(txtRabat.Text) = 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0) _
        Then

            Dim txtADest As NumTextBox

            If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
                txtADest = txtPloviUcesOsn
            Else
                txtADest = txtRabat
            End If
            txtADest.Text = bVoForma.txtUces.Text

            ' Ako smeta preku magacin - nema rabat
            If bVoForma.RabatOgrLokacIma _
            AndAlso bVoForma.MojNar.VlIzl = "I" _
            AndAlso Array.IndexOf(bVoForma.acRabatNeLokac, bTekLokac) >= 0 Then
                txtADest.Text = "0"
                PovolenoeAvtoRabatNaRedica = True
            End If

            ' Ako rabat za dali naracuva, se proveruva i toa pred da
            ' se stavi nekoj rabat
            If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
                If bVoForma.MojNar.VlIzl = "I" Then
                    If bTekRabatDali <> "D" Then
                        txtADest.Text = "0"
                        PovolenoeAvtoRabatNaRedica = True
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Derives txtPCena from txtCena. The factor is 1 when both tax check boxes match, divides by
    ''' (1 + rate) when only chkSoDanok is checked, and multiplies by it otherwise. For example,
    ''' Cena 100 with matching boxes and a markup of 20 gives 120. With OdzemiRabatPaDodajMarza "D"
    ''' and 10 in txtRabat, it gives 108.
    ''' </summary>
    Private Sub PresmProdCena()
        Dim ProcOsn As Decimal
        Dim RazlDSDD As Decimal
        Dim Cena As Decimal
        Dim PCena As Decimal

        If lblProcOsn.Text.Trim = "" Then
            ProcOsn = 0
        Else
            ' Convert.ToDecimal throws on non-numeric text. Only an empty label is treated as 0.
            ProcOsn = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            RazlDSDD = 1
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            RazlDSDD = 1 / (1 + (ProcOsn / 100))
        Else
            RazlDSDD = 1 + (ProcOsn / 100)
        End If

        If TekParam.OdzemiRabatPaDodajMarza = "D" Then
            RazlDSDD = RazlDSDD * (1 - (Konv.TxtVoDec(txtRabat.Text) / 100))
        End If


        If txtCena.Text.Trim = "" Then
            Cena = 0
        Else
            Cena = Convert.ToDecimal(txtCena.Text)
        End If

        ' A zero or negative Cena leaves txtPCena unchanged. A negative Znak copies Cena without
        ' the tax or markup adjustment and without rounding.
        If Cena > 0 Then
            Select Case bVoForma.MojNar.Znak
                Case Is < 0
                    PCena = Cena
                Case Else
                    PCena = System.Math.Round(Cena * RazlDSDD * (1 + (Konv.TxtVoDec(txtMarza.Text) / 100)), bZaokrPCena)
            End Select
            txtPCena.Text = PCena.ToString(bPCenaFormat)
        End If
    End Sub

    ''' <summary>
    ''' Computes Cena less the txtRabat percentage, adjusted by the tax factor, with no markup and
    ''' no rounding. It always writes the result, even when Cena is 0. For example, 100 with 10
    ''' percent and matching boxes gives 90.
    ''' </summary>
    Private Sub NabCenaVoProdCena()
        Dim ProcOsn As Decimal
        Dim RazlDSDD As Decimal
        Dim Cena As Decimal
        Dim PCena As Decimal

        If lblProcOsn.Text.Trim = "" Then
            ProcOsn = 0
        Else
            ProcOsn = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            RazlDSDD = 1
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            RazlDSDD = 1 / (1 + (ProcOsn / 100))
        Else
            RazlDSDD = 1 + (ProcOsn / 100)
        End If

        If txtCena.Text.Trim = "" Then
            Cena = 0
        Else
            Cena = Convert.ToDecimal(txtCena.Text)
        End If

        Dim tekUces As Decimal = Konv.TxtVoDec(txtRabat.Text)
        PCena = Cena * (1 - (tekUces / 100)) * RazlDSDD
        txtPCena.Text = PCena.ToString(bPCenaFormat)

    End Sub
    ''' <summary>
    ''' Computes Cena multiplied by the tax factor alone and always writes the result. For example,
    ''' 100 with an 18 percent rate gives 118 when chkSoDanok is unchecked and chkMagSoDanok is
    ''' checked.
    ''' </summary>
    Private Sub CenaVoProdCena()
        Dim ProcOsn As Decimal
        Dim RazlDSDD As Decimal
        Dim Cena As Decimal
        Dim PCena As Decimal

        If lblProcOsn.Text.Trim = "" Then
            ProcOsn = 0
        Else
            ProcOsn = Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            RazlDSDD = 1
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            RazlDSDD = 1 / (1 + (ProcOsn / 100))
        Else
            RazlDSDD = 1 + (ProcOsn / 100)
        End If

        If txtCena.Text.Trim = "" Then
            Cena = 0
        Else
            Cena = Convert.ToDecimal(txtCena.Text)
        End If

        PCena = Cena * RazlDSDD
        txtPCena.Text = PCena.ToString(bPCenaFormat)

    End Sub
End Class
