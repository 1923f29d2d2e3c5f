''' <summary>
''' Two batch screens post one payment record ("U") per card user of a single customer. The first
''' class posts the same entered amount to each user. The second posts each user's balance up to a
''' date. In both, IzvrsiObrabotka validates input through Proverki, reads the user codes from a
''' stored procedure into an array, then builds and saves one BazaKartProm per user on the shared
''' connection cn. NacrtajEkran lays out the fields the processing reads, and results or errors are
''' reported through TekstPoraki.
''' </summary>
Public Class ObrGrupnaUplKorFixIznos
    ''' <summary>
    ''' Read once when the form is created; when it equals "D", Proverki requires a user type and
    ''' accepts only credit types.
    ''' </summary>
    Private ForsTipKart As String = TekParam.ZemiStr("Fors_Tip_Kart")
    'ForsTipKart = kolku e korisnikot vistina (D) ako kartickata e forsirana ili vo relacija 1/N (ako ZadIznos nema vrednost)

    Private GreskaProv As New ErrorProvider

    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private lblUplata As New Label
    Private lblDatUpl As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv, False)
    Private WithEvents txtDatUpl As New DatumTextBox
    Private WithEvents txtUplata As New NumTextBox
    Private lblSifTipKor As New Label
    Private lblImeTipKor As New Label
    Private WithEvents txtSifTipKor As New TugaSifra("TipKartKor", 3, lblImeTipKor, Nothing)

    ''' <summary>
    ''' One row from the stored procedure; this class fills only Sifra_Kor, because every user gets
    ''' the same amount.
    ''' </summary>
    Private Structure UplKor
        Public Sifra_Kor As String
        Public Saldo As Decimal
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "UPLATA ZA SITE KORISNICI ZA KOMINTENT"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 380, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '2 CONTAINER
        NovContainer(pnlLev)

        '2.1 GROUP
        NovBezGroup()
        NadoluTekMe(0.2)
        ' The customer field is placed first and DrugoLoad focuses it, so the customer is entered
        ' before the date, type and amount below it.
        DodPoleOpisMe("m-komint", 6, lblSifKup, txtSifKup, lblImeKup, 20)
        NadoluTekMe(0.4)
        DodPoleMe("p-dat_upl", 8, lblDatUpl, txtDatUpl)

        'end of GROUP

        '2.2 GROUP
        DodPoleOpisMe("m-tipkor", 3, lblSifTipKor, txtSifTipKor, lblImeTipKor, 20)
        DodPoleMe("m-iznos", 6, lblUplata, txtUplata)

        ZavrsiNovBezGroup()

    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifKup

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 460

    End Function

    Protected Overrides Sub IzvrsiObrabotka()


        Dim cmd As New SqlClient.SqlCommand
        Dim Poraka As String = ""
        Dim rdr As SqlClient.SqlDataReader
        Dim I As Integer
        Dim UpsTot As Integer = 0
        Dim GreskiTot As Integer = 0
        Dim Greski As Greski


        Dim Al As Integer '-1
        Dim Vel As Integer '100
        Al = -1
        Vel = 100
        Dim UplKor() As UplKor

        ' The text is converted to Decimal before the range check, so an unconvertible or empty
        ' entry is judged by whatever value Konv.ObjVoDec returns for it.
        Dim IznosUpl As Decimal = Konv.ObjVoDec(txtUplata.Text)

        ' Any amount below 1 stops the run before validation or database work, including 0,
        ' negatives and fractions such as 0.5.
        If IznosUpl < 1 Then
            TekstPoraki.Text = "Vnesete iznos na uplata "
            Exit Sub
        End If


        If Not Proverki() Then Exit Sub


        Try

            ' The array starts with 101 slots (0 to 100) and is grown by 50 whenever Al passes the
            ' upper bound, so 130 rows end with bound 150 before trimming.
            ReDim UplKor(Vel)

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKorisniciZaUpl"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", txtSifKup.Text))
                ' The type filter is sent only when a type was entered; otherwise the procedure
                ' runs with the customer alone.
                If txtSifTipKor.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipKartKor", txtSifTipKor.Text))
                End If

                rdr = .ExecuteReader

            End With

            With rdr
                Do While .Read
                    Al = Al + 1
                    If Al > Vel Then
                        Vel = Vel + 50
                        ReDim Preserve UplKor(Vel)
                    End If
                    UplKor(Al).Sifra_Kor = Convert.ToString(.Item("Sifra_kor"))

                Loop
                .Close()
            End With

            ' Trimming to Al makes the loop bound equal the row count minus one; with no rows Al
            ' is -1, the array is empty and the loop does not run.
            Vel = Al
            ReDim Preserve UplKor(Al)
            For I = 0 To Vel

                If IznosUpl <> 0 Then

                    ' A new record object is used for each user so no field carries over between
                    ' saves.
                    Dim KupUpl As BazaKartProm = New BazaKartProm
                    With KupUpl
                        .ForsNov = True
                        .Sifra_Oe = "1"
                        .Sifra_Mark = "1"
                        .Sifra_Nac = "99"
                        .Datum_Ska = txtDatUpl.Value
                        .FraUpl = "U"
                        .Sifra_Kor = UplKor(I).Sifra_Kor
                        ' The document number is requested from the database per record, after the
                        ' date, kind and user are set.
                        .Broj_Ska = .SledenBroj(cn)
                        .FraUpl = "U"

                        .Dolzi = 0
                        ' The payment is booked entirely as a credit, with the debit side zero.
                        .Pobaruva = IznosUpl

                        .Sifra_Kup = txtSifKup.Text

                        ' Only saves that return True are counted; a failed save is neither
                        ' counted nor reported separately, and the loop continues.
                        If .Zacuvaj(Greski) Then
                            UpsTot = UpsTot + 1
                        End If

                    End With
                Else
                    GreskiTot = GreskiTot + 1

                End If

            Next

        Catch ex As Exception
            ' An exception stops the loop, but records already saved stay saved, and the message
            ' is appended after the count.
            Poraka = vbCrLf & ex.Message


        End Try
        TekstPoraki.Text = "Vneseni " & UpsTot.ToString & " uplati" & Poraka

        ' Example: 10 users, 8 saved, none skipped gives 8 < 10, so ", a ne se vneseni 2" is
        ' appended.
        If UpsTot + GreskiTot < Vel + 1 Then
            TekstPoraki.Text &= ", a ne se vneseni " & (Vel + 1 - UpsTot).ToString
        End If


        ' Clearing the customer and refocusing prepares the screen for the next customer.
        txtSifKup.Text = ""
        Me.ActiveControl = txtSifKup

    End Sub

    ''' <summary>
    ''' Returns False, with the reason in TekstPoraki, when a required type is missing or not a
    ''' credit type, or when no customer is entered.
    ''' </summary>
    Private Function Proverki() As Boolean
        Dim Greski As Greski


        'doo 20030504
        If ForsTipKart = "D" Then

            If txtSifTipKor.Text = "" Then
                TekstPoraki.Text = "MORA DA SE VNESE TIP NA KORISNIK"
                Return False
            Else
                Dim BazaTipKartKor As New BazaTipKartKor
                ' If the type record cannot be loaded, this check does not reject it, and
                ' validation moves on to the customer check.
                If BazaTipKartKor.Podigni(txtSifTipKor.Text, PodigniOpcii.Postoecki, Greski) Then
                    If BazaTipKartKor.DaliKredit <> "D" Then
                        TekstPoraki.Text = "OVOJ TIP NA KARTICA NE E KREDITNA I ZA NEA NE SE VNESUVAAT UPLATI"
                        Return False

                    End If
                End If
            End If

        End If
        'end doo 20030504


        If txtSifKup.Text = "" Then
            TekstPoraki.Text = "VNESETE KOMINTENT"
            Return False
        End If

        Return True

    End Function

End Class

''' <summary>
''' Same flow as ObrGrupnaUplKorFixIznos, but the amount per user is the balance returned up to the
''' chosen date, and the record is dated on that date.
''' </summary>
Public Class ObrGrupnaUplKor
    Private ForsTipKart As String = TekParam.ZemiStr("Fors_Tip_Kart")
    'ForsTipKart = kolku e korisnikot vistina (D) ako kartickata e forsirana ili vo relacija 1/N (ako ZadIznos nema vrednost)

    Private GreskaProv As New ErrorProvider

    Private lblSifKup As New Label
    Private lblImeKup As New Label
    Private lblDatDo As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblSifTipKor As New Label
    Private lblImeTipKor As New Label
    Private WithEvents txtSifTipKor As New TugaSifra("TipKartKor", 3, lblImeTipKor, Nothing)


    ''' <summary>
    ''' Here both fields are filled: the user code and the balance that becomes the posted credit.
    ''' </summary>
    Private Structure UplKor
        Public Sifra_Kor As String
        Public Saldo As Decimal
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "ZATVORAWE NA DOLGOT DO DATUM ZA SITE KORISNICI PO KOMINTENTI"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 380, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '2 CONTAINER
        NovContainer(pnlLev)

        '2.1 GROUP
        NovBezGroup()
        NadoluTekMe(0.2)
        DodPoleOpisMe("m-komint", 6, lblSifKup, txtSifKup, lblImeKup, 20)
        NadoluTekMe(0.4)
        DodPoleMe("m-datdo", 8, lblDatDo, txtDatDo)

        'end of GROUP
        DodPoleOpisMe("m-tipkor", 3, lblSifTipKor, txtSifTipKor, lblImeTipKor, 20)


        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifKup

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 460

    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        Dim cmd As New SqlClient.SqlCommand
        Dim rdr As SqlClient.SqlDataReader = Nothing
        Dim Poraka As String = ""
        Dim I As Integer
        Dim UpsTot As Integer = 0
        Dim GreskiTot As Integer = 0
        Dim Greski As Greski
        Dim Al As Integer '-1
        Dim Vel As Integer '100
        Al = -1
        Vel = 100
        Dim UplKor() As UplKor

        If Not Proverki() Then Exit Sub


        Try

            ReDim UplKor(Vel)

            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SpecifKorisnici"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", txtSifKup.Text))
                ' The date limits which balances the procedure returns; the same date is later
                ' used as each record's date.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
                If txtSifTipKor.Text <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipKartKor", txtSifTipKor.Text))
                End If


                rdr = .ExecuteReader

            End With

            With rdr
                Do While .Read
                    Al = Al + 1
                    If Al > Vel Then
                        Vel = Vel + 50
                        ReDim Preserve UplKor(Vel)
                    End If
                    UplKor(Al).Sifra_Kor = Convert.ToString(.Item("Sifra_kor"))
                    ' The balance is converted with Convert.ToDecimal, so a null Saldo value would
                    ' raise an exception and end the run in the Catch.
                    UplKor(Al).Saldo = Convert.ToDecimal(.Item("Saldo"))
                Loop
                .Close()
            End With

            Vel = Al
            ReDim Preserve UplKor(Al)
            For I = 0 To Vel
                ' Only nonzero balances are posted, and negative balances are posted as negative
                ' credits; zero-balance users are counted in GreskiTot instead.
                If UplKor(I).Saldo <> 0 Then

                    Dim KupUpl As BazaKartProm = New BazaKartProm
                    With KupUpl
                        .ForsNov = True
                        ' The org unit parameter is read for each record; "D" uses the current org
                        ' unit trimmed, otherwise "1".
                        If TekParam.ZemiStr("GrUplatiMojaOrgEd") = "D" Then
                            .Sifra_Oe = Zemi.MojaOrgEd.Trim
                        Else
                            .Sifra_Oe = "1"
                        End If
                        .Sifra_Mark = "1"
                        .Sifra_Nac = "99"

                        .Datum_Ska = txtDatDo.Value
                        .FraUpl = "U"
                        .Sifra_Kor = UplKor(I).Sifra_Kor
                        .Broj_Ska = .SledenBroj(cn)
                        .FraUpl = "U"

                        .Dolzi = 0
                        ' Example: a balance of 250.00 produces Dolzi 0 and Pobaruva 250.00, which
                        ' is meant to bring that user's debt to zero as of the date.
                        .Pobaruva = UplKor(I).Saldo

                        .Sifra_Kup = txtSifKup.Text

                        If .Zacuvaj(Greski) Then
                            UpsTot = UpsTot + 1
                        End If

                    End With
                Else
                    GreskiTot = GreskiTot + 1

                End If

            Next

        Catch ex As Exception
            Poraka = vbCrLf & ex.Message

        Finally
            ' Closes the reader when an exception was raised before the loop closed it, so the
            ' connection is not left with an open reader.
            If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
        End Try
        TekstPoraki.Text = "Vneseni " & UpsTot.ToString & " uplati" & Poraka

        ' The appended count is Vel + 1 - UpsTot, so skipped zero-balance users are included in
        ' it: 10 users, 3 zero, 6 saved appends 4.
        If UpsTot + GreskiTot < Vel + 1 Then
            TekstPoraki.Text &= ", a ne se vneseni " & (Vel + 1 - UpsTot).ToString
        End If

        txtSifKup.Text = ""
        Me.ActiveControl = txtSifKup


    End Sub

    ''' <summary>
    ''' Same checks as in the fixed-amount class, so both screens apply the same type and customer
    ''' rules.
    ''' </summary>
    Private Function Proverki() As Boolean
        Dim Greski As Greski


        'doo 20030504
        If ForsTipKart = "D" Then

            If txtSifTipKor.Text = "" Then
                TekstPoraki.Text = "MORA DA SE VNESE TIP NA KORISNIK"
                Return False
            Else
                Dim BazaTipKartKor As New BazaTipKartKor
                If BazaTipKartKor.Podigni(txtSifTipKor.Text, PodigniOpcii.Postoecki, Greski) Then
                    If BazaTipKartKor.DaliKredit <> "D" Then
                        TekstPoraki.Text = "OVOJ TIP NA KARTICA NE E KREDITNA I ZA NEA NE SE VNESUVAAT UPLATI"
                        Return False

                    End If
                End If
            End If

        End If
        'end doo 20030504



        If txtSifKup.Text = "" Then
            TekstPoraki.Text = "VNESETE KOMINTENT"
            Return False
        End If

        Return True


    End Function


End Class
