' Posts cash-register lines from a range of ledger orders into the general ledger, one order
' number at a time. IzvrsiObrabotka checks the range and calls AzurEdenNal for each number.
' AzurEdenNal first runs Proverki, which loads the order and asks about entries already in GStav.
' It then reserves the order through ZafatiNalog, optionally deletes the old 'S' rows and reads
' the cash lines. From those lines it builds ledger entries with ObrKnizBlag.NapraviGStav, saves
' each one with SrvGlk.AzStavka and frees the order with OslobTekNalog. Every database call uses
' the shared connection cn, and all progress and errors are appended to one message text box.
Imports WTrgP.Konv
Imports System.Data.SqlClient
Partial Public Class ObrKnizDP
    Private iGreska As Integer
    Private Shared ProcDDV1 As Decimal = 18, ProcDDV2 As Decimal = 5
    Private Structure Knizi
        Dim iTipDok As Integer
        Dim iSifNal As String
        Dim iBrNal As Integer
        Dim VoAnalKupDob As String
        Dim Konto As String
        Dim DatNal As Date
        Dim BrojRek As Integer
        Dim SifGrDok As String
        Dim AvtKont As String
        Dim OrgEdinici As String
        Dim TekRbr As Integer
        Dim Dev As String
        Dim VlIzl As String
        Dim ImaDanok As String
        Dim VoRed As Boolean
        Dim DaliZbiren As String
    End Structure
    Public Structure GStavki
        Dim Sifra_Nal As String
        Dim Broj_nal As String
        Dim Datum_Nal As Date
        Dim Kto As String
        Dim Datum_dok As Date
        Dim Dolzi As Decimal
        Dim Pobaruva As Decimal
        Dim Dev_Dolzi As Decimal
        Dim Dev_Pobaruva As Decimal
        Dim KojaVal As String
        Dim Sifra_OE As String
        Dim AnID As Integer ''Reden broj na analitika
        Dim Opis As String
        Dim Opis2 As String
        Dim RbrNalog As Integer
        Dim DaliOrg As String
        Dim DaliKup As String
        Dim DaliDev As String
        Dim MoraNova As String
        Dim DokrID As Integer
        Dim DokrZbID As Integer ''Redniot broj na stavka vo docetkata vo GStav
    End Structure
    Public Structure GlavaDok
        Dim DokrID As Integer
        Dim Sifra_OE As Integer
        Dim Sifra_Dok As Integer
        Dim Broj_Dok As Integer
    End Structure
    Public Structure AvtKontOE
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Sifra_Prim As String ''Primarna vrakzka tabeli AvtKont
        Dim Sifra_Nal As String
        Dim Broj_Nal As String
        Dim Datum_Nal As Date
        Dim Kto_Anal As String
        Dim DP As String
        Dim Kumul As String
        Dim FillRazl As String
        Dim OrgEd_OdPrima As String 'Polinja e samo za kumul
        Dim Kto_OdDok As String 'Polinja e samo za kumul
        Dim POsn As Decimal
        Dim KojIznos As String 'Prazna za . inaku S i D
        Dim PlusMinus As String
        Dim DaliOrg As String
        Dim DaliKupuv As String
        Dim DaliDev As String
        Dim Knizi_VoOE As String
    End Structure
    ''' <summary>
    ''' One row read from sp_PodigniKasStav1, filled field by field in the reading loop of
    ''' AzurEdenNal; Opis is not filled there.
    ''' </summary>
    Private Structure KasDokumenti
        Dim Sifra_oe As String
        Dim Opis As String
        Dim Konto As String
        Dim KojaVal As String
        Dim Sifra_Div As String
        Dim Datum_Dok As Date
        Dim Dolzi As Decimal
        Dim Pobaruva As Decimal
        Dim Dev_Dolzi As Decimal
        Dim Dev_Pobar As Decimal
    End Structure
    ''' <summary>
    ''' Values from the first row of sp_DajDok100ZaAzur for one cash line. TocMagVr1 and TocMagVr2
    ''' keep the values as read, so they stay as they are when MagVr2 is later adjusted toward the
    ''' cash amount.
    ''' </summary>
    Private Structure MatDokumenti
        Dim sOEDok As String
        Dim Datum_Dok As Date
        Dim POsn As Decimal
        Dim MagVr1 As Decimal
        Dim MagDDV1 As Decimal
        Dim MagVr2 As Decimal
        Dim MagDDV2 As Decimal
        Dim Sif_GrDok As String
        Dim Sifra_Div As String
        Dim TocMagVr1 As Decimal
        Dim TocMagVr2 As Decimal

    End Structure

    ''' <summary>
    ''' Every control is created here before InitializeComponent runs. The code-lookup boxes are
    ''' tied to the label that shows the looked-up name and to the shared GreskaProv error provider.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        '----------------------Posebni polinja--------------
        ''                GRUPA TexBox,Lab,MaxDoIzn,CheckPraz,ImeObrPromenFont 
        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblSifNal = New System.Windows.Forms.Label
        lblImeNal = New System.Windows.Forms.Label
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, True)
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
        lblGrOrgEd = New System.Windows.Forms.Label
        lblImeGrOrgEd = New System.Windows.Forms.Label
        txtGrOrgEd = New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)

        lblBrDokOd = New System.Windows.Forms.Label
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)

        lblDatOd = New System.Windows.Forms.Label
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox

        lblPrazen = New System.Windows.Forms.Label
        lblBrNal = New System.Windows.Forms.Label
        lblBrNalDo = New System.Windows.Forms.Label
        txtBrNal = New NumTextBox(True)
        txtBrNalDo = New NumTextBox(True)

        lblZatvNal = New System.Windows.Forms.Label
        chZatvNal = New OpstCheckBox

        grboxOtv = New System.Windows.Forms.GroupBox
        cmdOtv = New System.Windows.Forms.Button

        InitializeComponent()
    End Sub


    Protected Overrides Function ImeObrabotka() As String
        Return "A@URIRAWE DNEVEN PROMET"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' The form height comes from TocnaVisina, which returns a fixed 550.
        OpstiPodatociForma("meni-azurdok", Me.TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)




        ' Only the fields added between NovContainer and DefContainer are laid out on pnlLev: the
        ' order type, the from/to order numbers and the closed-order check box.
        NovContainer(pnlLev)


        ''Typ, Tab, Lab, Tek  Check,  Proc poz (za ~~~)
        DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        ' Appends the "do" resource text to the second label, so the two number boxes read as a
        ' from/to range.
        DodPoleMe("m-brnal", 6, lblBrNalDo, txtBrNalDo) : lblBrNalDo.Text += " " & resTek.GetStrRob("do")


        DodPoleMe("m-zatvnalog", 1, lblZatvNal, chZatvNal)

        DefContainer()

    End Sub
    ''' <summary>
    ''' Runs after loading: it makes the button taller, takes the check box caption from resources
    ''' and puts focus on the order-type box.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()
        cmdOtv.Height += 30

        chZatvNal.Text = resTek.GetStrRob("m-zatvnalog")

        Me.ActiveControl = txtSifNal


    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function


    ''' <summary>
    ''' Reads the order-number range and processes each number in it. If only the first box is
    ''' filled, the range becomes that single number; for example 5 and empty gives 5 to 5. When
    ''' both boxes are empty, the range is 0 to 0, so order 0 is processed once. A from-number
    ''' larger than the to-number gives no iterations.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim iBrNalOd As Integer = TxtVoInt(txtBrNal.Text), iBrNalDo As Integer
        iBrNalDo = TxtVoInt(txtBrNalDo.Text)

        If iBrNalOd > 0 And iBrNalDo = 0 Then 'Ova e zatoa sto me bakna da sum stavil multi in 
            txtBrNalDo.Text = txtBrNal.Text
            iBrNalDo = iBrNalOd
        End If


        ' The order type is required. A range is refused when the difference is over 50: 1 to 51
        ' passes with 51 orders, while 1 to 52 is refused.
        If txtSifNal.Text = "" Then Msg.Por("VnBrNal") : Exit Sub
        If iBrNalDo - iBrNalOd > 50 Then
            Msg.Por("AzurPov50")
            Exit Sub
        End If

        ' The message box is cleared once per run, and every AzurEdenNal call appends to it, so
        ' results for all orders in the range build up together.
        TekstPoraki.Text = ""
        Dim i As Integer

        For i = iBrNalOd To iBrNalDo
            AzurEdenNal(txtSifNal.Text, i.ToString, TekstPoraki)
        Next

    End Sub
    ''' <summary>
    ''' Processes one order. It validates the order, reserves it, reads its cash lines, turns them
    ''' into ledger entries and saves them. The order is then released on every path after a
    ''' successful reservation: after a failed delete, after saving, or when no entries were built.
    ''' </summary>
    Private Shared Function AzurEdenNal(ByVal wSifNal As String,
            ByVal wBrNal As String, ByRef txtPor As OpstTextBox) As Boolean
        Dim ZapisiGStavkiVoSirovi As Boolean
        Dim BrisiStari As Boolean
        Dim wEden As Date
        Dim wOpis As String
        Dim wOpis2 As String
        Dim wBrojRekl As String
        Dim wDevizen As String
        Dim MatDokum As MatDokumenti
        Dim AzurKomanda As New SqlCommand
        Dim AzurKomanda1 As New SqlCommand
        Dim wCommand() As ObrKnizBlag.GStavki
        Dim wKumulStavGStav As GStavki
        Dim i, iBrGstav, iVoTranz, iVoKasa As Integer
        Dim UkLinKas As Decimal
        Dim BrojNaStavkiVoNal As Integer
        Dim RazmestiAvd As Boolean
        Dim LinKasDok() As KasDokumenti
        Dim ImaZapis As Boolean
        Dim ZapisniNapraveni As Boolean
        Dim AvtoPren As Boolean = True
        Dim ValidenNaloog As Boolean
        Dim UkVoAvans100, UkVoAvans102 As Decimal
        Dim UkVoAvans110, UkVoAvans120 As Decimal
        Dim iBrGLinKas As Integer
        Dim DSIPodaci As SqlDataReader
        Dim UkMVr1, UkMVr2 As Decimal
        Dim UkMDDV1, UkMDDV2 As Decimal
        Dim UkTocMVr1, UkTocMVr2 As Decimal
        ' Running totals for the materials split, summed over every cash line that has no account.
        UkMVr1 = 0 : UkMVr2 = 0 : UkTocMVr1 = 0 : UkTocMVr2 = 0 : UkMDDV1 = 0 : UkMDDV2 = 0
        AzurKomanda.Connection = cn
        AzurKomanda1.Connection = cn
        ' Proverki returns the order date in wEden and the user's choice about deleting old
        ' entries in BrisiStari. When it returns False, nothing has been reserved yet, so the
        ' method can exit directly.
        ValidenNaloog = Proverki(wSifNal, ObjVoInt(wBrNal), wEden, wOpis, txtPor, BrisiStari, wBrojRekl)
        If ValidenNaloog = False Then Exit Function

        ' Everything inside this block runs while the order is reserved by this station.
        If ZafatiNalog(txtPor, wSifNal, wBrNal) Then
            If BrisiStari Then
                Try
                    With AzurKomanda1
                        .CommandType = CommandType.Text
                        ' Only rows marked OdKade='S' for this order are deleted; GStav rows from
                        ' other sources stay in place.
                        .CommandText = "DELETE FROM GStav WHERE Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal AND OdKade='S'"
                        .Parameters.Clear()
                        .Parameters.AddWithValue("@Sifra_Nal", wSifNal)
                        .Parameters.AddWithValue("@Broj_Nal", wBrNal)
                        .ExecuteNonQuery()
                    End With
                Catch E As Exception
                    ' A failed delete stops this order: the flag makes the next step release the
                    ' reservation and exit before anything is posted.
                    AvtoPren = False
                    txtPor.Text &= "Gr.pri brisenje na stavki od nalogot " & E.Message & vbCrLf
                    txtPor.BackColor = Color.Red
                End Try
            End If

            If AvtoPren = False Then OslobTekNalog(wSifNal, wBrNal) : Exit Function
            BrojNaStavkiVoNal = 0
            ' The buffer grows in steps of 100. iBrGLinKas holds the index of the last filled slot
            ' and is -1 when nothing has been read. With 150 rows, index 101 pushes the bound to
            ' 200, and after the loop it is trimmed to 149, which leaves 150 elements.
            iVoTranz = 100
            ReDim LinKasDok(iVoTranz)

            With AzurKomanda
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKasStav1"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal))
                .Parameters.Add(New SqlParameter("@Broj_Nal", wBrNal))

                DSIPodaci = .ExecuteReader
            End With
            Dim wWhere, wIzraz As String
            Dim wPolinja As String 'Reden broj spored matrica ili razmestuvacka shema

            iBrGLinKas = -1
            Do While DSIPodaci.Read
                iBrGLinKas += 1
                If iBrGLinKas > iVoTranz Then
                    iVoTranz += 100
                    ReDim Preserve LinKasDok(iVoTranz)
                End If
                LinKasDok(iBrGLinKas).Sifra_oe = ObjVoStr(DSIPodaci!Sifra_OE)
                LinKasDok(iBrGLinKas).Konto = ObjVoStr(DSIPodaci!Kto_Anal)
                LinKasDok(iBrGLinKas).KojaVal = ObjVoStr(DSIPodaci!KojaVal)
                LinKasDok(iBrGLinKas).Sifra_Div = ObjVoStr(DSIPodaci!Sifra_Div)
                LinKasDok(iBrGLinKas).Datum_Dok = Convert.ToDateTime(DSIPodaci!Dod_Datum)
                LinKasDok(iBrGLinKas).Dolzi = ObjVoDec(DSIPodaci!Dolzi)
                LinKasDok(iBrGLinKas).Pobaruva = ObjVoDec(DSIPodaci!Pobaruva)
                LinKasDok(iBrGLinKas).Dev_Dolzi = ObjVoDec(DSIPodaci!Dev_Dolzi)
                LinKasDok(iBrGLinKas).Dev_Pobar = ObjVoDec(DSIPodaci!Dev_Pobar)
                ' Cash lines without an account add their Dolzi to UkLinKas. This total feeds the
                ' 110000 difference and the 701000 entry.
                If LinKasDok(iBrGLinKas).Konto = "" Then UkLinKas += LinKasDok(iBrGLinKas).Dolzi

                ' Pobaruva amounts on accounts starting with 102, 110 or 120 are summed separately
                ' and used later in paired entries.
                If LinKasDok(iBrGLinKas).Pobaruva <> 0 AndAlso LinKasDok(iBrGLinKas).Konto.StartsWith("102") Then UkVoAvans102 += LinKasDok(iBrGLinKas).Pobaruva
                If LinKasDok(iBrGLinKas).Pobaruva <> 0 AndAlso LinKasDok(iBrGLinKas).Konto.StartsWith("110") Then UkVoAvans110 += LinKasDok(iBrGLinKas).Pobaruva
                If LinKasDok(iBrGLinKas).Pobaruva <> 0 AndAlso LinKasDok(iBrGLinKas).Konto.StartsWith("120") Then UkVoAvans120 += LinKasDok(iBrGLinKas).Pobaruva
            Loop
            DSIPodaci.Close()
            iVoTranz = iBrGLinKas
            ' With no rows the upper bound becomes -1, an empty array, and ImaZapis stays False,
            ' so no entries are built.
            ReDim Preserve LinKasDok(iVoTranz)
            If iBrGLinKas > -1 Then ImaZapis = True
            If ImaZapis = True Then
                Dim tmpMVr1, tmpMVr2 As Decimal
                tmpMVr1 = 0 : tmpMVr2 = 0
                iBrGStav = 0
                wCommand = Nothing
                ' The 102000 entry is built unconditionally, even when UkVoAvans102 is zero; what
                ' NapraviGStav does with a zero amount is decided there. Each call appends to
                ' wCommand and advances BrojNaStavkiVoNal.
                ObrKnizBlag.NapraviGStav(wCommand, "102000", "", UkVoAvans102, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ' When any 120 amount exists, each 120 line gets its own entry with its org unit
                ' and Pobaruva amount.
                If UkVoAvans120 <> 0 Then
                    For i = 0 To iVoTranz
                        If LinKasDok(i).Konto.StartsWith("120") Then
                            ObrKnizBlag.NapraviGStav(wCommand, LinKasDok(i).Konto, LinKasDok(i).Sifra_oe, LinKasDok(i).Pobaruva, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                        End If
                    Next
                End If
                ' The remaining amount goes to 110000. For example, UkLinKas 1000 with 200 on 102
                ' and 300 on 120 gives 500. If the total is fully covered, the entry is skipped.
                If UkLinKas - UkVoAvans102 - UkVoAvans120 <> 0 Then
                    ObrKnizBlag.NapraviGStav(wCommand, "110000", "", UkLinKas - UkVoAvans102 - UkVoAvans120, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                End If

                ' Lines without an org unit are skipped entirely. Lines with an account and a
                ' nonzero Dolzi are posted to that account. Lines without an account but with a
                ' nonzero Dolzi are split using the materials document found for that org unit and
                ' date.
                For iBrGLinKas = 0 To iVoTranz
                    i = iBrGLinKas
                    If LinKasDok(i).Sifra_oe <> "" Then
                        If LinKasDok(i).Konto <> "" Then
                            If LinKasDok(i).Dolzi <> 0 Then
                                ObrKnizBlag.NapraviGStav(wCommand, LinKasDok(i).Konto, LinKasDok(i).Sifra_oe, 0, LinKasDok(i).Dolzi, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                            End If
                        Else
                            If LinKasDok(i).Dolzi <> 0 Then
                                AzurKomanda.Connection = cn
                                AzurKomanda.CommandType = CommandType.StoredProcedure
                                ' The procedure is given the same date as both from and to, with
                                ' null document-number bounds. Only its first row is read.
                                AzurKomanda.CommandText = "sp_DajDok100ZaAzur"
                                AzurKomanda.Parameters.Clear()

                                AzurKomanda.Parameters.Add(New SqlParameter("@Sifra_oe", LinKasDok(i).Sifra_oe))
                                AzurKomanda.Parameters.Add(New SqlParameter("@Datum_Od", LinKasDok(i).Datum_Dok))
                                AzurKomanda.Parameters.Add(New SqlParameter("@Datum_Do", LinKasDok(i).Datum_Dok))
                                AzurKomanda.Parameters.Add(New SqlParameter("@BrDokOd", DBNull.Value))
                                AzurKomanda.Parameters.Add(New SqlParameter("@BrDokDo", DBNull.Value))

                                ' A fresh MatDokumenti is made so values from the previous line do
                                ' not carry over. If no row comes back, every amount stays 0 and
                                ' the date stays the cash line's date.
                                MatDokum = New MatDokumenti : MatDokum.Datum_Dok = LinKasDok(i).Datum_Dok
                                DSIPodaci = AzurKomanda.ExecuteReader
                                If DSIPodaci.Read Then
                                    MatDokum.sOEDok = Convert.ToString(DSIPodaci!Sifra_OE)
                                    MatDokum.Datum_Dok = ObjVoDate(DSIPodaci!Datum_dok)
                                    MatDokum.MagVr1 = Convert.ToDecimal(DSIPodaci!DokVr1)
                                    MatDokum.MagDDV1 = Convert.ToDecimal(DSIPodaci!DokDDV1)
                                    MatDokum.MagVr2 = Convert.ToDecimal(DSIPodaci!DokVr2)
                                    MatDokum.MagDDV2 = Convert.ToDecimal(DSIPodaci!DokDDV2)
                                    MatDokum.TocMagVr1 = MatDokum.MagVr1
                                    MatDokum.TocMagVr2 = MatDokum.MagVr2
                                End If
                                DSIPodaci.Close()

                                ' Small differences are moved into MagVr2 so the two parts add up
                                ' to the cash amount. For example, MagVr1 600, MagVr2 395 and
                                ' Dolzi 1000 differ by 5, so MagVr2 becomes 400. A difference of
                                ' 10 or more is left as read.
                                If Math.Abs(MatDokum.MagVr1 + MatDokum.MagVr2 - LinKasDok(i).Dolzi) < 10 Then
                                    MatDokum.MagVr2 = LinKasDok(i).Dolzi - MatDokum.MagVr1
                                End If
                                ' Both parts are posted in the fifth-argument amount position,
                                ' with the line's currency fields and the document date; the
                                ' currency amounts are passed in the order Dev_Pobar, Dev_Dolzi.
                                ObrKnizBlag.NapraviGStav(wCommand, "663100", LinKasDok(i).Sifra_oe, 0, MatDokum.MagVr1, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, LinKasDok(i).KojaVal, LinKasDok(i).Dev_Pobar, LinKasDok(i).Dev_Dolzi, LinKasDok(i).Sifra_Div, MatDokum.Datum_Dok, "")
                                ObrKnizBlag.NapraviGStav(wCommand, "663200", LinKasDok(i).Sifra_oe, 0, MatDokum.MagVr2, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, LinKasDok(i).KojaVal, LinKasDok(i).Dev_Pobar, LinKasDok(i).Dev_Dolzi, LinKasDok(i).Sifra_Div, MatDokum.Datum_Dok, "")
                                ' The adjusted values go into UkMVr and the unadjusted ones into
                                ' UkTocMVr, so the 741 entries and the 995/996 entries can differ
                                ' by the adjustments.
                                UkMVr1 += MatDokum.MagVr1 : UkMVr2 += MatDokum.MagVr2
                                UkTocMVr1 += MatDokum.TocMagVr1 : UkTocMVr2 += MatDokum.TocMagVr2
                                UkMDDV1 += MatDokum.MagDDV1 : UkMDDV2 += MatDokum.MagDDV2

                            End If

                        End If
                    End If
                Next
                ' Closing entries: 701000 carries the account-less total, and the two 741 entries
                ' are added only when nonzero. The 110400/110000 and 100410/102000 pairs use the
                ' same amount in opposite argument positions.
                ObrKnizBlag.NapraviGStav(wCommand, "701000", "", UkLinKas, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                If UkMVr1 <> 0 Then ObrKnizBlag.NapraviGStav(wCommand, "741018", "", 0, UkMVr1, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                If UkMVr2 <> 0 Then ObrKnizBlag.NapraviGStav(wCommand, "741005", "", 0, UkMVr2, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ObrKnizBlag.NapraviGStav(wCommand, "110400", "", UkVoAvans110, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ObrKnizBlag.NapraviGStav(wCommand, "110000", "", 0, UkVoAvans110, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ObrKnizBlag.NapraviGStav(wCommand, "100410", "", UkVoAvans102, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ObrKnizBlag.NapraviGStav(wCommand, "102000", "", 0, UkVoAvans102, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")

                ' Each pair carries the unadjusted materials value minus its tax amount. The
                ' amount sits in the fourth argument for 995 and in the fifth for 996.
                ObrKnizBlag.NapraviGStav(wCommand, "995218", "", UkTocMVr1 - UkMDDV1, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ObrKnizBlag.NapraviGStav(wCommand, "996218", "", 0, UkTocMVr1 - UkMDDV1, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")

                ObrKnizBlag.NapraviGStav(wCommand, "995310", "", UkTocMVr2 - UkMDDV2, 0, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")
                ObrKnizBlag.NapraviGStav(wCommand, "996310", "", 0, UkTocMVr2 - UkMDDV2, wSifNal, wBrNal, wEden, BrojNaStavkiVoNal, "", 0, 0, "", wEden, "")


                ' Saves the built entries in order. A refused entry is reported and the loop goes
                ' on. An exception stops the remaining entries, and the summary below is still
                ' written.
                If (wCommand Is Nothing) = False Then
                    Try
                        Dim mto As Integer
                        mto = UBound(wCommand, 1)
                        For iBrGLinKas = 0 To mto

                            ' Passed as "0" for every entry saved here.
                            wPolinja = "0"

                            If SrvGlk.AzStavka(wCommand(iBrGLinKas).Sifra_Nal, wCommand(iBrGLinKas).Broj_nal, _
                                   wCommand(iBrGLinKas).Datum_Nal, wCommand(iBrGLinKas).RbrNalog, _
                                   wCommand(iBrGLinKas).Kto, wCommand(iBrGLinKas).Datum_dok, wPolinja, _
                                   "", wCommand(iBrGLinKas).Sifra_OE, "", wCommand(iBrGLinKas).Dolzi.ToString, _
                                   wCommand(iBrGLinKas).Pobaruva.ToString, wCommand(iBrGLinKas).Opis, "P", _
                                   "", 0, 0, "", "", wCommand(iBrGLinKas).KojaVal, wCommand(iBrGLinKas).Kurs.ToString, _
                                   wCommand(iBrGLinKas).Dev_Dolzi.ToString, wCommand(iBrGLinKas).Dev_Pobaruva.ToString, _
                                   Nothing, "", wCommand(iBrGLinKas).Sifra_Div, "", "") <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                                txtPor.Text &= "Stavkata " & wCommand(iBrGLinKas).RbrNalog.ToString & " ne e zacuvana" & vbCrLf
                                txtPor.BackColor = Color.Red
                            Else
                                iBrGStav += 1
                            End If

                        Next
                        ' iBrGStav counts only the entries that AzStavka saved, including those
                        ' saved before an exception.
                    Catch E1 As Exception
                        txtPor.Text &= E1.Message & vbCrLf
                        txtPor.BackColor = Color.Red
                    End Try
                    ' The summary has no trailing line break, so the next order's text continues
                    ' on the same line.
                    txtPor.Text &= "Vneseni " & iBrGStav.ToString & " stavki vo nalog " & wSifNal & "/" & wBrNal

                    ' Releases the order once saving is done, whatever the outcome.
                    OslobTekNalog(wSifNal, wBrNal)
                End If
            End If
            ' Covers the paths where no entries were built, including an order with no cash lines,
            ' so the reservation is still released.
            If wCommand Is Nothing Then OslobTekNalog(wSifNal, wBrNal)
        End If
        ' Also reached when the order could not be reserved, because ImaZapis is set only after
        ' the cash lines are read.
        If ImaZapis = False Then
            txtPor.Text &= vbCrLf & "NEMA NI EDEN DOKUMENT ZA A@URIRAWE"
        End If

    End Function
    ''' <summary>
    ''' Loads the order through BazaNalozi and rejects it if it cannot be loaded or its Sts_kniz is
    ''' "D". On success it returns the order date in DatNal. The result stays True unless a check
    ''' fails or the user declines.
    ''' </summary>
    Private Shared Function Proverki(ByVal SifNal As String, ByVal TekBrNal As Integer, ByRef DatNal As Date, ByRef Kto_Blag As String, _
    ByRef txZaPoraki As OpstTextBox, ByRef BrisiStGStav As Boolean, ByRef Kto_PoOrgEd As String) As Boolean
        Dim BN As New BazaNalozi
        Dim SqlKom As SqlCommand
        Dim Greska As Greski
        Proverki = True
        BrisiStGStav = False
        With BN
            .Sifra_Nal = SifNal
            .Broj_Nal = TekBrNal
            If .Podigni(True, PodigniOpcii.Postoecki, Greska) = False Then
                txZaPoraki.Text &= resTek.GetStrRob("otvorinal") & vbCrLf
                Return False
            ElseIf .Sts_kniz = "D" Then
                txZaPoraki.Text &= resTek.GetStrRob("proknal") & vbCrLf
                Return False
            End If
            DatNal = .Datum_Nal
        End With

        ' Counts every GStav row of the order, from any source, not only 'S' rows.
        SqlKom = New SqlCommand("SELECT Count(*) FROM GStav Where Sifra_Nal=@Sifra_Nal" & _
        " AND Broj_Nal=@Broj_Nal", cn)
        SqlKom.Parameters.AddWithValue("@Sifra_Nal", SifNal)
        SqlKom.Parameters.AddWithValue("@Broj_Nal", TekBrNal)
        Dim BrojZap As Integer
        Dim St As String
        Dim res As ResN
        BrojZap = ObjVoInt(SqlKom.ExecuteScalar)
        ' When rows exist, the user is asked whether to continue, defaulting to No. Only after a
        ' Yes is a second question asked about deleting the old entries, defaulting to Yes.
        ' BrisiStGStav stays False otherwise.
        If BrojZap > 0 Then
            res = ResNasi.ResNorrelorDaj()
            With res
                St = .GetStrRob("prodolzi")
            End With
            Proverki = Msg.Norrelor("knizvogstav", St, DaNe.Ne)
            If Proverki = True Then
                BrisiStGStav = Msg.Norrelor("BrisiStaroKniz", DaNe.Da)
            End If
        End If
    End Function
    ''' <summary>
    ''' Puts focus back on the order-type box after confirmation.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifNal
    End Sub
    ''' <summary>
    ''' Checks a single order number: a number below 1 is refused only when the "moraazsobrnal"
    ''' parameter is "D"; otherwise any value passes.
    ''' </summary>
    Private Shared Function Proverki(ByVal TekBrNal As String) As Boolean
        Dim iBN As Integer
        Dim CeBaraj, StTmp As String
        iBN = TxtVoInt(TekBrNal)
        If iBN < 1 Then
            StTmp = TekParam.ZemiStr("moraazsobrnal")
            If StTmp = "D" Then Msg.Por("MoraBrNal") : Return False
        End If
        Return True
    End Function



    ''' <summary>
    ''' Tries to reserve the order for this station. A Greska or Zafaten status is reported and
    ''' returns False; any other status continues. DoEvents lets pending window messages run first,
    ''' so the text appended so far can be shown.
    ''' </summary>
    Private Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean

        Dim iStatus As SrvGlk.ZafatenNalog
        Application.DoEvents()

        iStatus = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        If iStatus = SrvGlk.ZafatenNalog.Greska OrElse iStatus = SrvGlk.ZafatenNalog.Zafaten Then
            JaviNemozeNalog(txtZaPor, iStatus, Sifra_Nal, Broj_Nal)
            Return False
        End If
        Return True

    End Function


    ''' <summary>
    ''' Appends a message for the two failure statuses without a line break; other statuses add
    ''' nothing.
    ''' </summary>
    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)

        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            txtZaPor.Text &= "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica"
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            txtZaPor.Text &= "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal
        End If

    End Sub

    ''' <summary>
    ''' Frees the reservation taken by ZafatiNalog. AzurEdenNal calls it on each exit after a
    ''' successful reservation.
    ''' </summary>
    Private Shared Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)
    End Sub
    ''' <summary>
    ''' Builds a month/day/year string. Month and day are padded to two digits, and the year is used
    ''' as Year returns it; for example, month 3 and day 5 give "03/05/" followed by the year.
    ''' </summary>
    Public Shared Function VoSqlDatShared(ByVal dDatum As Date) As String
        Dim Sqldens, str As String

        str = Month(dDatum)
        If Len(str) = 1 Then str = "0" & str
        Sqldens = str & "/"
        str = DateAndTime.Day(dDatum)
        If Len(str) = 1 Then str = "0" & str
        Sqldens &= str & "/"
        str = Year(dDatum)
        VoSqlDatShared = Sqldens & str
    End Function
End Class
