' Builds a year-end closing order in the general ledger for accounts of classes 4 and 7. The
' screen collects a year, three closing accounts that DrugoLoad prefills through NajdiKonto, and
' an order code and number. IzvrsiObrabotka first runs Proverki, which through DajPodZaNalog opens
' or reuses the order, checks its year, rejects an order that already has lines and returns its
' date. VnesiNalog then reads balances from a stored procedure and writes one closing line per
' nonzero balance, plus three summary lines, through SrvGlk.AzStavka. All database work uses the
' shared connection cn, and results and errors are written to TekstPoraki.
Imports System.Data.SqlClient
Imports WTrgP.Konv

Public Class ObrZatvGlkKl47

    ''' <summary>
    ''' Read from the parameter store once, when the form instance is constructed.
    ''' </summary>
    Private MojDefOe As String = TekParam.ZemiStr("glk_def_oe_anf")

    Public Sub New(ByVal AktMoznost As String)
        ' The base form receives the option before the designer controls are built.
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "ZATVORAWE KLASA 4 I 7"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        '*** Specificni paramInfo, Kopce, forma ***
        GreskaProv.ContainerControl = Me
        ' The height comes from TocnaVisina, so changing that override resizes the form.
        OpstiPodatociForma("prazen", TocnaVisina, fontTekNum, 9, 680)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '*** panel Levo ****
        NovContainer(pnlLev)

        '** Groupbox Osnovno ***
        NovGroup(grboxOsn)
        DodPole("m-godina", 4, lblZaGod, txtZaGod)
        DodPoleOpis("m-ktozatv4", 6, lblKtoZatv4, txtKtoZatv4, lblImeKtoZatv4, 20)
        DodPoleOpis("m-ktozatv7", 6, lblKtoZatv7, txtKtoZatv7, lblImeKtoZatv7, 20)
        DodPoleOpis("m-ktoizr7", 6, lblKtoIzr7, txtKtoIzr7, lblImeKtoIzr7, 20)
        DodPoleOpis("m-knizivonal", 3, lblSifNal, txtSifNal, lblImeNal, 1)
        ' The order number sits to the right of the order code; DrugoLoad later moves it and its
        ' "/" label into place.
        DodPoleDesno("prazen", 6, lblBrNal, txtBrNal)
        ZavrsiGroup(624)

        '*** Panel Desno ***
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Each account box is filled with the first ledger account found from the given starting
        ' code. The Text properties are passed ByRef, so Visual Basic writes the found values back
        ' into the controls.
        NajdiKonto("490", txtKtoZatv4.Text, lblImeKtoZatv4.Text)
        NajdiKonto("700", txtKtoZatv7.Text, lblImeKtoZatv7.Text)
        NajdiKonto("790", txtKtoIzr7.Text, lblImeKtoIzr7.Text)

        lblZaGod.Text = resTek.GetStrRob("m-za") & " " & lblZaGod.Text

        ' Defaults to the year before the current one.
        txtZaGod.Text = (Date.Today.Year - 1).ToString

        ' The number box moves 130 pixels left, the "/" label is placed 20 pixels before it at
        ' width 15, and the group is narrowed by 180, so code and number read as code/number.
        lblBrNal.Text = "/"
        With txtBrNal
            .Left -= 130
        End With
        lblBrNal.Left = txtBrNal.Left - 20
        lblBrNal.Width = 15
        With grboxOsn
            .Width -= 180
        End With
        lblImeNal.Width = 40
        lblImeNal.SendToBack()
        Me.Width += 30
        Me.ActiveControl = txtKtoZatv4

    End Sub

    ''' <summary>
    ''' Asks sp_lkpSleden for the next code in the Anal table starting from wKtoPoc, with
    ''' alphanumeric codes allowed, and returns that code and its name.
    ''' </summary>
    Private Function NajdiKonto(ByVal wKtoPoc As String, ByRef KtoNajdeno As String, ByRef ImeKtoNajdeno As String) As Boolean

        Dim cmd As New SqlCommand
        Dim Greska As Int64

        ' Set first so that, if the lookup fails or reports an error, the box still shows the
        ' starting code.
        KtoNajdeno = wKtoPoc

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_lkpSleden"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra", wKtoPoc))
                .Parameters.Add(New SqlParameter("@Tabela", "Anal"))
                .Parameters.Add(New SqlParameter("@Nacin", "SLEDEN"))
                .Parameters.Add(New SqlParameter("@AlfaMoze", "D"))
                ' The output parameters are Char, so the returned code and name arrive padded with
                ' spaces; they are trimmed below.
                .Parameters.Add(New SqlParameter("@SlednaSifra", SqlDbType.Char, 10))
                .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
                .Parameters("@SlednaSifra").Value = ""
                .Parameters.Add(New SqlParameter("@SlednoIme", SqlDbType.Char, 70))
                .Parameters("@SlednoIme").Direction = ParameterDirection.Output
                .Parameters("@SlednoIme").Value = ""
                .Parameters.Add(New SqlParameter("@SlednoIme2", SqlDbType.Char, 70))
                .Parameters("@SlednoIme2").Direction = ParameterDirection.Output
                .Parameters("@SlednoIme2").Value = ""
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' The status comes in the procedure's return value, and only 0 accepts the
                ' outputs.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = Convert.ToInt64(.Parameters("@Greska").Value)
                If Greska = 0 Then
                    KtoNajdeno = Convert.ToString(.Parameters("@SlednaSifra").Value).Trim
                    ImeKtoNajdeno = Convert.ToString(.Parameters("@SlednoIme").Value).Trim
                End If
            End With
        Catch ex As Exception

            ' Any exception yields False and keeps the values set before the call; the calls in
            ' DrugoLoad ignore the result.
            Return False

        End Try

        Return True
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' Disabled for the whole run and enabled again afterwards, whatever the outcome.
        cmdObrabotka.Enabled = False

        Dim DatNal As Date
        ' On failure Proverki has already written the reason into TekstPoraki, which is turned red
        ' here.
        If Proverki(DatNal) Then
            TekstPoraki.Text = ""
            VnesiNalog(DatNal)
        Else

            TekstPoraki.BackColor = Color.Red
        End If

        cmdObrabotka.Enabled = True
        Me.ActiveControl = cmdKraj

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Reads the balances for the year from sp_NapraviNalZatv47GLK, then posts closing lines into
    ''' the order, counting saved and rejected lines as it goes.
    ''' </summary>
    Private Sub VnesiNalog(ByVal DatNal As Date)
        Dim InsCmd As SqlCommand
        Dim RedBroj As Integer
        Dim MaxSt As Integer = 200
        Dim GrSt(MaxSt) As GStavki
        Dim BrPogr, BrVnes As Integer
        Dim I As Integer


        TekstPoraki.Text = ""
        TekstPoraki.BackColor = Color.White

        InsCmd = New SqlCommand

        Try
            With InsCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NapraviNalZatv47GLK"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Godina", txtZaGod.Text))
                Dim dar As SqlDataReader = .ExecuteReader

                ' Starts at -1 so the first row lands at index 0. When the index passes the array
                ' bound, the array grows by 100 slots and keeps the earlier rows.
                RedBroj = -1
                With dar
                    While .Read
                        RedBroj += 1
                        If RedBroj > MaxSt Then
                            MaxSt += 100
                            ReDim Preserve GrSt(MaxSt)
                        End If
                        GrSt(RedBroj).Kto_Anal = ObjVoStr(.Item("Kto_Anal"))
                        GrSt(RedBroj).Sifra_OE = ObjVoStr(.Item("Sifra_OE"))
                        GrSt(RedBroj).KojaVal = ""
                        GrSt(RedBroj).Dolzi = ObjVoDec(.Item("Dolzi"))
                        GrSt(RedBroj).Pobaruva = ObjVoDec(.Item("Pobaruva"))
                    End While
                    .Close()
                End With
            End With
        Catch ex As Exception

            TekstPoraki.Text = "Greska vo presmetka na poc.nal."
            TekstPoraki.BackColor = Color.Red
            ' Nothing has been posted yet when this point is reached.
            Exit Sub

        End Try

        ' Shrinks the array to the rows read. With no rows, RedBroj stays -1, the array becomes
        ' empty and the loop does nothing.
        MaxSt = RedBroj
        ReDim Preserve GrSt(MaxSt)
        Dim VkDolz As Decimal = 0
        Dim VkPob As Decimal = 0
        Dim KL70 As Decimal = 0
        Dim pDolz, pPob As Decimal

        Dim gri1, gri2 As Decimal
        gri1 = 0.0
        gri2 = 0.0
        Try
            For I = 0 To MaxSt
                ' Each row's balance is reduced to one side. For example, Dolzi 500 and Pobaruva
                ' 100 give pDolz 400 and pPob 0; equal sides give 0 on both.
                If GrSt(I).Dolzi > GrSt(I).Pobaruva Then
                    pDolz = GrSt(I).Dolzi - GrSt(I).Pobaruva
                    pPob = 0
                Else
                    pDolz = 0
                    pPob = GrSt(I).Pobaruva - GrSt(I).Dolzi
                End If
                ' Rows whose account starts with 4 add their signed debit-minus-credit balance to
                ' KL70. Every other row adds its credit excess to gri1 and its debit excess to
                ' gri2, for the 790 line.
                If GrSt(I).Kto_Anal.StartsWith("4") Then
                    KL70 += GrSt(I).Dolzi - GrSt(I).Pobaruva
                Else
                    gri1 += pPob
                    gri2 += pDolz
                End If
                ' A zero balance gets no line but still uses up its index I, so line numbers can
                ' have gaps. pPob goes in the first amount slot and pDolz in the second; the 790
                ' comments below mark these as the debit and credit sides, so each account is
                ' posted against its own balance.
                If pPob <> 0 Or pDolz <> 0 Then
                    'ZATVORAM
                    If SrvGlk.AzStavka(txtSifNal.Text, txtBrNal.Text, DatNal, I, GrSt(I).Kto_Anal, DatNal, "0", "", GrSt(I).Sifra_OE,
                                       "", pPob.ToString, pDolz.ToString, "zatv.", "P", "N",
                                       0, 0, "", "", GrSt(I).KojaVal, "0", VkDolz.ToString, VkPob.ToString,
                                       Nothing, "", "", "", "") <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                        ' A rejected line is counted and listed, and the remaining lines are still
                        ' posted.
                        BrPogr += 1
                        TekstPoraki.BackColor = Color.LightPink
                        TekstPoraki.Text += "NE E VNESEN STAV ZA KONTO " & GrSt(I).Kto_Anal & vbCrLf
                    Else
                        BrVnes += 1
                    End If
                End If
            Next

            'ZATVORAM KL4                        
            If SrvGlk.AzStavka(txtSifNal.Text, txtBrNal.Text, DatNal, I + 1, txtKtoZatv4.Text, DatNal, "0", "", "",
                                       "", KL70.ToString, KL70.ToString, "zatv.", "P", "N",
                                       0, 0, "", "", "", "0", "0", "0",
                                       Nothing, "", "", "", "") <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                ' Reached when the line on txtKtoZatv4 is not saved; that line carries KL70 in
                ' both amount slots.
                BrPogr += 1
                TekstPoraki.BackColor = Color.LightPink
                TekstPoraki.Text += "NE E VNESEN STAV ZA KONTO " & txtKtoZatv4.Text & vbCrLf
            Else
                BrVnes += 1
            End If

            'ZATVORAM 700
            If SrvGlk.AzStavka(txtSifNal.Text, txtBrNal.Text, DatNal, I + 2, txtKtoZatv7.Text, DatNal, "0", "", "",
                                       "", KL70.ToString, "0", "zatv.", "P", "N",
                                       0, 0, "", "", "", "0", "0", "0",
                                       Nothing, "", "", "", "") <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                ' Reached when the line on txtKtoZatv7 is not saved; that line carries KL70 only
                ' in the first slot.
                BrPogr += 1
                TekstPoraki.BackColor = Color.LightPink
                TekstPoraki.Text += "NE E VNESEN STAV ZA KONTO " & txtKtoZatv7.Text & vbCrLf
            Else
                BrVnes += 1
            End If

            'zatvoraj 790
            If gri1 > gri2 Then
                gri1 -= gri2                       ' pridonesi na 790 kredit
                gri2 = 0
            Else
                gri2 -= gri1                       ' pridonesi na 790 dolg
                gri1 = 0
            End If

            ' Only the net of gri1 and gri2 reaches 790. For example, gri1 900 and gri2 300 become
            ' 600 and 0, so 790 gets 0 in the debit slot and 600 in the credit slot.
            If SrvGlk.AzStavka(txtSifNal.Text, txtBrNal.Text, DatNal, I + 3, txtKtoIzr7.Text, DatNal, "0", "", "",
                               "", gri2.ToString, gri1.ToString, "zatv.", "P", "N",
                               0, 0, "", "", "", "0", "0", "0",
                               Nothing, "", "", "", "") <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                BrPogr += 1
                TekstPoraki.BackColor = Color.LightPink
                TekstPoraki.Text += "NE E VNESEN STAV ZA KONTO " & txtKtoIzr7.Text & vbCrLf
            Else
                BrVnes += 1
            End If

            ' The count includes the summary lines, and the final verdict depends only on whether
            ' any line was rejected.
            TekstPoraki.Text += "VNESENI SE " & BrVnes.ToString & " STAVKI " & vbCrLf
            If BrPogr > 0 Then
                TekstPoraki.Text += "POSTAPKATA ZAVR[I SO PROBLEMI"
            Else
                TekstPoraki.Text += "POSTAPKATA ZAVR[I USPE[NO"
            End If

        Catch ex As Exception

            ' An unexpected exception replaces the per-line messages with a failure verdict and
            ' shows its text in a message box.
            TekstPoraki.Text = "POSTAPKATA ZAVR[I NEUSPE[NO"
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Loads or creates the order named by code and number and returns its date through Datum_Nal.
    ''' It then checks that the date falls in the entered year and that no lines are stored under
    ''' the order yet.
    ''' </summary>
    Private Function DajPodZaNalog(ByRef Datum_Nal As Date) As Boolean

        Dim dar As SqlDataReader, cmd As SqlCommand
        Dim UInfo As Greski
        Dim PostojiNalog As Boolean
        Dim dat As Date

        Dim BazNalog As New BazaNalozi
        With BazNalog
            .Sifra_Nal = txtSifNal.Text
            .Broj_Nal = TxtVoInt(txtBrNal.Text)
            ' When the order cannot be loaded, it is created and dated the last day of the entered
            ' year, computed as the first day of the next year minus one day.
            If Not .Podigni(True, PodigniOpcii.Postoecki, UInfo) Then
                dat = Convert.ToDateTime("01/01/" & Convert.ToInt16(txtZaGod.Text) + 1)
                dat = dat.AddDays(-1)
                .Datum_Nal = dat
                Datum_Nal = dat
                .Sts_kniz = "N"
                .VleguvaVoRekap = "D"

                If Not .Zacuvaj(UInfo) Then
                    TekstPoraki.Text = "NE MO@E DA SE OTVORI NALOG " & txtSifNal.Text & "/" & txtBrNal.Text
                    Return False
                End If
            Else
                'Nalogot postoi oa go zema datumot od negov
                Datum_Nal = .Datum_Nal
            End If
        End With
        ' This check covers both new and existing orders, so an existing order dated in another
        ' year is rejected.
        If Datum_Nal.Year <> Convert.ToInt16(txtZaGod.Text) Then
            TekstPoraki.Text = "NALOGOT " & txtSifNal.Text & "/" & txtBrNal.Text & " NE E ZA " & txtZaGod.Text
            Return False
        End If


        'Proverka dali postojat stavki na vnesenoto kniz+br nal vo GStav
        PostojiNalog = False
        cmd = New SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.Text
            ' Any line already stored under this order code and number stops the run, so the
            ' closing cannot be added to an order that already has lines.
            .CommandText = "SELECT Count(*) FROM GStav " & _
                           "WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal"
            .Parameters.AddWithValue("@Sifra_Nal", CLng(txtSifNal.Text))
            .Parameters.AddWithValue("@Broj_Nal", CLng(txtBrNal.Text))

            dar = .ExecuteReader()

            If dar.Read() Then
                If ObjVoInt(dar(0)) > 0 Then PostojiNalog = True
            End If
            dar.Close()
        End With

        If PostojiNalog Then
            TekstPoraki.Text = "NALOGOT " & txtSifNal.Text & "/" & txtBrNal.Text & " VEKE IMA KNI@EWA - PROBAJTE VO DRUG NALOG"
            Return False
        End If
        Return True

    End Function


    ''' <summary>
    ''' One balance row from the closing procedure, held in the array in VnesiNalog.
    ''' </summary>
    Private Structure GStavki                       ' Pomosna strukture za cuvanje na stavkite 
        Dim Sifra_OE As String
        Dim Kto_Anal As String
        Dim KojaVal As String
        Dim Dolzi, Pobaruva As Decimal
        Dim Dev_Dolzi, Dev_Pobaruva As Decimal
    End Structure

    ''' <summary>
    ''' Checks in order that an order number was entered, that a year was entered, and then the
    ''' result of DajPodZaNalog. The first failure writes its message and returns False; DatNal is
    ''' set only through DajPodZaNalog.
    ''' </summary>
    Private Function Proverki(ByRef DatNal As Date) As Boolean

        If Me.txtBrNal.Text = "" Then
            TekstPoraki.Text = "VNESETE BROJ NA NALOG"
            Return False
        End If
        If txtZaGod.Text = "" Then
            TekstPoraki.Text = "VNESETE ZA KOJA GODINA PRAVIME PO^ETNA SOSTOJBA"
            Return False
        End If

        Return DajPodZaNalog(DatNal)

    End Function


End Class
