' Books a bank statement into a ledger order, using one of two sources. The first source is the
' payment orders stored for a bank and print-date range; the second is a statement file the user
' picks, either a fixed-width text pair or an Excel sheet whose lines are matched to partners by
' account. IzvrsiObrabotka drives the run: Proverki checks or creates the order, one reader fills
' an array of VirPodat rows, and one of two writers posts them. The writer is chosen by the
' DaliAvtkont parameter: GLK items through SrvGlk, or analytic documents through
' sp_ZacuvajAnFinDok. Pateka is set by cmdBrowse and read by the file readers,
' acSifriPlakZemiOdAvtIzvod is built in DrugoLoad before any file line is filtered, and wSkaDep
' and wDatum carry Excel header values into every item row.
Imports System.Data.SqlClient
Imports System.IO

Public Class ObrKnizIzvod

    ''' <summary>
    ''' Comma-separated list of accepted payment codes taken from the parameters; when it comes back
    ''' empty, DrugoLoad replaces it with a built-in default list before splitting it.
    ''' </summary>
    Private wSifriPlakZemiOdAvtIzvod As String = TekParam.ZemiStr("SifriPlakZemiOdAvtIzvod")
    ''' <summary>
    ''' Split form of the list above, filled in DrugoLoad; a file line with a non-empty Sifra is
    ''' dropped unless Array.IndexOf finds that exact string here.
    ''' </summary>
    Private acSifriPlakZemiOdAvtIzvod() As String
    Dim iGreska As Integer
    ''' <summary>
    ''' Full path of the statement file, set only when the browse dialog returns OK; both file
    ''' readers stop with a message while it is still empty.
    ''' </summary>
    Dim Pateka As String
    ''' <summary>
    ''' Header-file path used by the text reader, derived from Pateka by replacing "DownIzvod" with
    ''' "VDownIzvod", so C:\Izvodi\DownIzvod1.txt pairs with C:\Izvodi\VDownIzvod1.txt.
    ''' </summary>
    Dim PatekaSlog As String
    ''' <summary>
    ''' Date text cut from cell A1 of the Excel statement and copied into the Datum of every item
    ''' row read after it.
    ''' </summary>
    Dim wDatum As String
    ''' <summary>
    ''' Account text cut from cell A1 of the Excel statement and copied into the SkaDep of every
    ''' item row read after it.
    ''' </summary>
    Dim wSkaDep As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overloads Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out the form: the bank/source panel is added straight to the form, the left container
    ''' holds the order and account fields, and the two buttons are placed at fixed coordinates
    ''' below the group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-azurdok", TocnaVisina, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)
        'Panel za Levata strana

        NovContainer(pnlLev)
        Call DodajPanelBanki()
        NovGroup(grOsn, "m-knizivonal")

        NadoluTek(0.1)
        DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPole("m-brnal", 6, lblBrNal, txtBrNal)
        DodPole("m-datnal", 8, lblDatNal, txtDatNal)
        ' Supplier account: the debit account for database rows and for file lines with a non-zero
        ' Dolzi; DrugoLoad fills its default from document type 804.
        DodPoleOpis("p-konto_dob", 6, lblSifKto, txtKtoAnalDob, lblImeKto, 30)
        ' Customer account: used only by the file path, for lines whose Dolzi is zero; DrugoLoad
        ' fills its default from document type 803.
        DodPoleOpis("p-konto_kup", 6, lblSifKtoKup, txtKtoAnalKup, lblImeKtoKup, 30)

        ZavrsiGroup(300)

        ' The browse button sits beside the group at fixed coordinates, and TabStop False keeps it
        ' out of the keyboard tab order.
        With cmdBrowse
            .BackColor = Color.FromKnownColor(KnownColor.Control)
            .Width = 30
            .Text = "..."
            .Top = 250
            .Left = 355
            .TabStop = False
        End With

        With cmdPecGreski
            .Width = 150
            .Height = 30
            .Text = resTek.GetStrRob("m-pec_greski")
            .Top = 250
            .Left = 420
            .TabStop = False
        End With

        ' Both buttons are added directly to the form rather than through the container helpers,
        ' so the group's layout does not move them.
        Me.Controls.AddRange(New Control() {cmdBrowse, cmdPecGreski})

        DefContainer()
    End Sub

    ''' <summary>
    ''' Builds the source panel. rbVir selects the database path, which uses the bank code and the
    ''' from/to dates, while rbKom, rbTut and rbOhr select a statement-file format. The delta of 65
    ''' pushes the file radios below the date row: rbKom lands at 58+65=123, rbTut at 143 and rbOhr
    ''' at 163.
    ''' </summary>
    Private Sub DodajPanelBanki()
        Dim delta As Integer = 65

        With rbVir
            .Size = New Size(12, 20)
            .Location = New Point(5, 18)
            ' rbVir starts checked, so without a choice by the user IzvrsiObrabotka reads payment
            ' orders from the database.
            .Checked = True
        End With

        With lblVir
            .Size = New Size(150, 20)
            .Location = New Point(18, 18)
            .Text = resTek.GetStrRob("od-vns-vir")
        End With
        With lblSifBan
            .Size = New Size(60, 15)
            .Location = New Point(5, 48)
            .Text = resTek.GetStrRob("m-banka") '"Šifra na banka"
        End With

        With txtSifBan
            .Size = New Size(60, 18)
            .Location = New Point(80, 48)
        End With

        With lblImeBan
            .Size = New Size(190, 15)
            .Location = New Point(150, 48)
        End With
        With lblDatOd
            .Size = New Size(70, 18)
            .Location = New Point(5, 76)
            .Text = resTek.GetStrRob("m-datod")
        End With

        With txtDatOd
            .Size = New Size(90, 15)
            .Location = New Point(80, 76)
        End With

        With lblDatDo
            .Size = New Size(70, 18)
            .Location = New Point(190, 76)
            .Text = resTek.GetStrRob("m-datdo")
        End With

        With txtDatDo
            .Size = New Size(100, 15)
            .Location = New Point(270, 76)
        End With
        With rbKom
            .Size = New Size(12, 20)
            .Location = New Point(5, 58 + delta)
        End With

        With lblKom
            .Size = New Size(150, 20)
            .Location = New Point(18, 58 + delta)
        End With
        With rbTut
            .Size = New Size(12, 20)
            .Location = New Point(5, 78 + delta)
        End With

        With lblTut
            .Size = New Size(150, 20)
            .Location = New Point(18, 78 + delta)
        End With
        With rbOhr
            .Size = New Size(12, 20)
            .Location = New Point(5, 98 + delta)
        End With

        With lblOhr
            .Size = New Size(150, 20)
            .Location = New Point(18, 98 + delta)
        End With

        With pnlBanki
            .Size = New Size(400, 225)
            .Location = New Point(360, 10)
            ' The radio buttons share one parent panel, which makes them a single mutually
            ' exclusive group in Windows Forms.
            .Controls.AddRange(New Control() {rbVir, lblVir, lblSifBan, txtSifBan, lblImeBan, _
                lblDatOd, txtDatOd, lblDatDo, txtDatDo, rbKom, rbTut, rbOhr, lblKom, lblOhr, lblTut})
            .BackColor = Color.FromArgb(247, 214, 214)
        End With

        Me.Controls.AddRange(New Control() {pnlBanki})
    End Sub

    ''' <summary>
    ''' Runs after loading and sets the defaults: the two accounts from document types 804 and 803,
    ''' the file-source label texts, a wider form, a larger message font, and the split code list.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtKtoAnalDob.Text = BazaTipDok.PrvoKonto("804")
        txtKtoAnalKup.Text = BazaTipDok.PrvoKonto("803")
        Me.ActiveControl = txtSifNal

        lblKom.Text = resTek.GetStrRob("m-kom")
        lblTut.Text = resTek.GetStrRob("m-tut")
        lblOhr.Text = resTek.GetStrRob("m-ohr")
        lblSto.Text = resTek.GetStrRob("m-sto")
        Me.Width = Me.Width + 400
        TekstPoraki.Font = New Font(fontTekNum, 10)
        ' Default codes used whenever the parameter is empty.
        If wSifriPlakZemiOdAvtIzvod = "" Then
            wSifriPlakZemiOdAvtIzvod = "200,210,211,220,230,240,262"
        End If
        ' The split does no trimming, so a parameter written as "200, 210" yields " 210", which
        ' never matches a file code "210".
        acSifriPlakZemiOdAvtIzvod = wSifriPlakZemiOdAvtIzvod.Split(",")
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    ''' <summary>
    ''' Runs the whole booking. It validates the order, reads rows from the chosen source into
    ''' bZbVirPodat, and posts them only when reading succeeded.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim BrNal As Integer
        Dim SifNal As String
        Dim bVirPodat() As VirPodat
        Dim bZbVirPodat() As VirPodat
        Dim bUspesno As Boolean
        SifNal = txtSifNal.Text
        BrNal = Konv.ObjVoInt(txtBrNal.Text)
        ' DatNal is ByRef and VB copies a property argument back after the call, so for an
        ' existing order txtDatNal takes that order's date before it is used below.
        If Proverki(SifNal, BrNal, txtDatNal.Value, TekstPoraki) = False Then
            Exit Sub
        End If
        If rbVir.Checked = True Then
            bUspesno = AzurNalVirm(txtSifNal.Text, txtBrNal.Text, txtDatNal.Value, TekstPoraki, _
                    txtSifBan.Text, txtDatOd.Value, txtDatDo.Value, txtKtoAnalDob.Text, bVirPodat, bZbVirPodat)
        Else
            ' File path: the customer account is passed before the supplier account, matching the
            ' parameter order of ProcitajStavOdFile.
            bUspesno = ProcitajStavOdFile(bZbVirPodat, txtDatNal.Value, txtKtoAnalKup.Text, txtKtoAnalDob.Text)
        End If
        ' A successful read can still give an empty array; the writers' For loops then run zero
        ' times, because UBound of a (-1) array is -1.
        If bUspesno = True Then
            ' A parameter value of "D" posts GLK items; any other value, including an empty one,
            ' creates analytic documents.
            If TekParam.ZemiStr("DaliAvtkont") = "D" Then
                Call VnesiGLKIzvod(txtSifNal.Text, txtBrNal.Text, txtDatNal.Value, TekstPoraki, bZbVirPodat, Me)
            Else
                Call VnesiAFDIzvod(txtSifNal.Text, txtBrNal.Text, txtDatNal.Value, TekstPoraki, bZbVirPodat, Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fetches payment orders for one bank and turns them into booking rows. It returns False on a
    ''' missing bank code or a failed query, and True with an empty array when there is nothing to
    ''' book. Rows are merged per partner only when some row carries an AnID and the
    ''' knizavtizvodpooe parameter is not "D"; otherwise they are copied one to one.
    ''' </summary>
    Private Shared Function AzurNalVirm(ByVal wSifNal As String, ByVal wBrNal As String, ByVal wDatNal As Date, _
        ByRef txtPor As OpstTextBox, ByVal wSifBan As String, ByVal wDatOd As Date, ByVal wDatDo As Date, _
        ByVal wKtoDob As String, ByRef bVirPodat() As VirPodat, ByRef bZbVirPodat() As VirPodat) As Boolean
        Dim bUspesno As Boolean = True
        If wSifBan = "" Then
            Por("VnBan")
            Return False
        End If
        Dim ImaAnID As Boolean = False
        If DajPodatOdVirm(bVirPodat, wDatOd, wDatDo, wSifBan, ImaAnID, wKtoDob) = False Then
            Por("NeDobivPodZaKniz")
            Return False
        End If
        ' DajPodatOdVirm trims the array to the number of rows read, which leaves an upper bound
        ' of -1 when there are none.
        If UBound(bVirPodat) < 0 Then
            Por("NemaPodZaKnz")
            ' Gives an empty array rather than Nothing, so the caller can go on to the writers
            ' with nothing to post.
            ReDim bZbVirPodat(-1)
            Return True
        End If
        ' For example, three rows where one has AnID 12 and the parameter is "N" get merged per
        ' partner; with the parameter "D", all three rows are posted separately.
        If ImaAnID And TekParam.ZemiStr("knizavtizvodpooe") <> "D" Then
            SoberiVirPodatZaKup(bVirPodat, bZbVirPodat, wKtoDob)
        Else
            Dim uu As Integer
            uu = UBound(bVirPodat)
            ReDim bZbVirPodat(uu)
            ' Copies uu+1 elements, which is every row from index 0 through uu.
            Array.Copy(bVirPodat, bZbVirPodat, uu + 1)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Posts the rows as GLK items. It locks the order first, then posts each row through
    ''' SrvGlk.AzStavka and counts only the saved items. Afterwards it releases the order, reports
    ''' the count, and lets the user choose between opening the order and a detailed preview.
    ''' </summary>
    Private Shared Sub VnesiGLKIzvod(ByVal wSifNal As String, ByVal wBrNal As String, ByVal wDatNal As Date, _
        ByRef txtPor As OpstTextBox, ByVal bZbVirPodat() As VirPodat, ByVal TekForm As System.Windows.Forms.Form)
        Dim i, bp As Integer
        Dim bp1 As Integer = 0
        ' Every item is posted with the same org-unit code, taken from the glk_def_oe_anf
        ' parameter.
        Dim TekstObr As String = TekParam.ZemiStr("glk_def_oe_anf")
        ' If the order cannot be locked, nothing is posted, and the message from JaviNemozeNalog
        ' stays in txtPor.
        If ZafatiNalog(txtPor, wSifNal, wBrNal) = False Then
            Exit Sub
        End If
        Dim iSta, iDoc As Integer
        Dim rez As SrvGlk.RezAzStavkaGlk
        For i = 0 To UBound(bZbVirPodat)
            iSta = i
            iDoc = 0
            bp = 0
            ' The item number is the row position plus one, so the first row becomes item 1.
            ' AnZatv is passed through, so merged rows carry their per-document closing amounts.
            rez = SrvGlk.AzStavka(wSifNal, wBrNal, wDatNal, i + 1, bZbVirPodat(iSta).Kto_Anal, _
                     bZbVirPodat(iSta).Datum_Dok, "0", bZbVirPodat(iSta).Opis, _
                     TekstObr, _
                     bZbVirPodat(iSta).Sifra_Kup, _
                     bZbVirPodat(iSta).Dolzi.ToString, bZbVirPodat(iSta).Pobaruva.ToString, "", "P", "", _
                     bp, iDoc, "0", "0", "", "1", "0", "0", bZbVirPodat(iSta).AnZatv, "", "", "", "")
            ' Results other than Zacuvano do not stop the loop; they only leave that row out of
            ' bp1.
            If rez = SrvGlk.RezAzStavkaGlk.Zacuvano Then bp1 = bp1 + 1
        Next
        ' The release runs after the loop whatever each item's result was, so the lock taken by
        ' ZafatiNalog is always given back once posting starts.
        obrKniz.OslobTekNalog(wSifNal, wBrNal)
        txtPor.Text = resTek.GetStrRob("zavrsi") '"Završi"
        If bp1 > 0 Then txtPor.Text = txtPor.Text & vbCrLf & resTek.GetStrRob("vneseni-stavki") & " " & bp1.ToString
        ' When Norrelor returns True, the order is opened through menu action a-gknal; otherwise a
        ' detailed report of the order is printed.
        If Norrelor("izberi-opcija", "", DaNe.Da, True, "x-azur", "x-pregled") Then
            MeniAktSite.MeniAkt("a-gknal", "DirNal" & wSifNal, wBrNal, Nothing, TekForm)
        Else
            PreglNalog("E", wSifNal, wBrNal, 1, KakovReport.Detalen, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, "")
        End If
    End Sub

    ''' <summary>
    ''' Writes each row as an analytic financial document through sp_ZacuvajAnFinDok. A row with a
    ''' zero Dolzi uses document code 303 and its own running number; any other row uses code 301
    ''' and a second running number. Both numbers start one above the last stored document of their
    ''' code.
    ''' </summary>
    Private Shared Sub VnesiAFDIzvod(ByVal wSifNal As String, ByVal wBrNal As String, ByVal wDatNal As Date, _
        ByRef txtPor As OpstTextBox, ByVal bZbVirPodat() As VirPodat, ByVal TekForm As System.Windows.Forms.Form)
        Dim i, bp As Integer
        Dim TekstObr As String = TekParam.ZemiStr("glk_def_oe_anf")
        Dim cmd As New SqlCommand
        Dim bbd As New BazaBrDok
        Dim tOE, tSifDok As String
        Dim Gr As Greski
        tSifDok = "303"
        tOE = "301"
        Dim broj_dob, broj_pobar As Integer
        ' The last stored number plus one, or 1 when Podigni finds no document. For example, if
        ' the last 301 document is 57, the first debit row gets number 58.
        If bbd.Podigni(TekstObr, tOE, PodigniOpcii.Postoecki, Gr) Then
            broj_dob = Konv.ObjVoInt(bbd.Broj_Dok) + 1
        Else
            broj_dob = 1
        End If
        If bbd.Podigni(TekstObr, tSifDok, PodigniOpcii.Postoecki, Gr) Then
            broj_pobar = Konv.ObjVoInt(bbd.Broj_Dok) + 1
        Else
            broj_pobar = 1
        End If

        For i = 0 To UBound(bZbVirPodat)
            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajAnFinDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", TekstObr))
                    ' Dolzi = 0 picks code 303, the pobar counter and Sifra_Za "1". For example,
                    ' with counters at 58 (301) and 12 (303), rows Dolzi 100, Dolzi 0/Pobaruva 40
                    ' and Dolzi 20 get 301/58, 303/12 and 301/59.
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(bZbVirPodat(i).Dolzi = 0, tSifDok, tOE)))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", IIf(bZbVirPodat(i).Dolzi = 0, broj_pobar, broj_dob)))
                    .Parameters.Add(New SqlParameter("@BrojDok", ""))
                    .Parameters.Add(New SqlParameter("@Sifra_Nal", wSifNal))
                    .Parameters.Add(New SqlParameter("@Broj_Nal", wBrNal))
                    .Parameters.Add(New SqlParameter("@Datum_Nal", wDatNal))
                    .Parameters.Add(New SqlParameter("@Kto", bZbVirPodat(i).Kto_Anal))
                    .Parameters.Add(New SqlParameter("@Sifra_Za", IIf(bZbVirPodat(i).Dolzi = 0, "1", "2")))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bZbVirPodat(i).Sifra_Kup))
                    .Parameters.Add(New SqlParameter("@Dolzi", bZbVirPodat(i).Dolzi))
                    .Parameters.Add(New SqlParameter("@Pobaruva", bZbVirPodat(i).Pobaruva))
                    .Parameters.Add(New SqlParameter("@Plateno_Dolzi", 0.0))
                    .Parameters.Add(New SqlParameter("@Plateno_Pobar", 0.0))
                    .Parameters.Add(New SqlParameter("@Dev_Dolzi", 0.0))
                    .Parameters.Add(New SqlParameter("@Dev_Pobaruva", 0.0))
                    .Parameters.Add(New SqlParameter("@Dev_Plat_Dolzi", 0.0))
                    .Parameters.Add(New SqlParameter("@Dev_Plat_Pobar", 0.0))
                    .Parameters.Add(New SqlParameter("@Kurs", 0.0))
                    .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                    ' The document date is the current day, not the row's Datum_Dok, while the
                    ' order date comes from wDatNal.
                    .Parameters.Add(New SqlParameter("@Datum_Dok", Today.Date))
                    .Parameters.Add(New SqlParameter("@Rok", Konv.ObjVoInt(0)))
                    .Parameters.Add(New SqlParameter("@Sifra_Oper", "0"))
                    .Parameters.Add(New SqlParameter("@Sifra_OpIz", "0"))
                    .Parameters.Add(New SqlParameter("@Danok1", "0"))
                    .Parameters.Add(New SqlParameter("@Danok2", "0"))
                    .Parameters.Add(New SqlParameter("@Opis", ""))
                    .Parameters.Add(New SqlParameter("@Broj_Kalk", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@OdNadvor", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@TipDevKalk", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@NovAnid", DBNull.Value))
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
                MsgBox(ex.ToString)
                txtPor.Text = "Ne e kreiran dokument"
            End Try
            ' The counter for the row's code advances even when the call failed, so each row keeps
            ' a distinct number within its code.
            If bZbVirPodat(i).Dolzi <> 0 Then
                broj_dob = broj_dob + 1
            Else
                broj_pobar = broj_pobar + 1
            End If
        Next
        ' The final message replaces the text of txtPor, so an earlier failure text set inside the
        ' loop is overwritten.
        txtPor.Text = resTek.GetStrRob("zavrsi") '"Završi"
        If bp > 0 Then txtPor.Text = txtPor.Text & vbCrLf & resTek.GetStrRob("vneseni-stavki") & " " & bp.ToString
        ' When Norrelor returns True, the order is shown for the same org unit, ordered by
        ' partner.
        If Norrelor("pregl-nalog", DaNe.Da) Then NalogFin("E", wSifNal, wBrNal, TekstObr, Podreduvanje.PoKomintent, DaNe.Ne, "", "")
    End Sub
    ''' <summary>
    ''' Header record of a statement, kept entirely as text. In the text format each field is a
    ''' fixed slice of one 107-character line, with widths 18, 10, 3 and four times 19, which add up
    ''' to exactly 107.
    ''' </summary>
    Public Structure Slog
        Public SkaDep As String
        Public Datum As String
        Public Broj As String
        Public PocSost As String
        Public VkDolzi As String
        Public VkPobaruva As String
        Public KrSost As String
    End Structure

    ''' <summary>
    ''' One statement line. In the text format it is cut from a 295-character line in which
    ''' characters 88–90 are skipped. Only Dolzi and Pobaruva are converted to decimals; every other
    ''' field stays as text.
    ''' </summary>
    Public Structure Stavki
        Public SkaDep As String
        Public Naziv As String
        Public SkaPlak As String  'Zemi posle " " samo broj, tuka pocetniot nula se zema zosto ne go zema vo file
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Provizija As String
        Public Datum As String
        Public Cel As String
        Public Sifra As String
        Public BrZadolz As String
        Public BrOdobr As String
        Public Nacin As String
    End Structure

    ''' <summary>
    ''' Booking row shared by both sources and both writers. AnID, NeZatvIznos and AnZatv are filled
    ''' only on the database path; rows built from files keep AnID and NeZatvIznos at 0 and leave
    ''' AnZatv unset.
    ''' </summary>
    Public Structure VirPodat
        Public Kto_Anal As String
        Public Sifra_Kup As String
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Opis As String
        Public Datum_Dok As Date
        Public Sifra_OE As Int32
        Public Sifra_Dok As Int32
        Public Broj_Dok As Int32
        Public AnID As Int32
        Public NeZatvIznos As Decimal
        Public AnZatv() As FinZatv
    End Structure

    ''' <summary>
    ''' Runs sp_PregledVirmani filtered only by paying bank and print-date range, with PodrediPo
    ''' "K". Each result row becomes a debit row on KtoDob for partner Sifra_Prim with Iznos as
    ''' Dolzi. ImaAnID is only ever set to True here, so the caller must start it at False.
    ''' </summary>
    Private Shared Function DajPodatOdVirm(ByRef bVirPodat() As VirPodat, ByVal wDatOd As Date, _
            ByVal wDatDo As Date, ByVal wSifBan As String, ByRef ImaAnID As Boolean, ByVal KtoDob As String) As Boolean
        Dim drVi As SqlDataReader
        Dim cmd As New SqlCommand
        Try
            Dim brS, ssDepoz As Integer
            brS = 100
            ' Initial capacity of 101 slots (indexes 0 to 100); the array grows in steps of 100.
            ReDim bVirPodat(brS)
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PregledVirmani"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Ban_Nal", wSifBan))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Ban_Prim", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Dat_Pec_Od", wDatOd))
                .Parameters.Add(New SqlParameter("@Dat_Pec_Do", wDatDo))
                .Parameters.Add(New SqlParameter("@Dat_Val_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Dat_Val_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Dat_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Dat_Dok_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Iznos_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Iznos_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Broj_Dok", DBNull.Value))
                .Parameters.Add(New SqlParameter("@KoiVirmani", DBNull.Value))
                .Parameters.Add(New SqlParameter("@PodrediPo", "K"))
                drVi = .ExecuteReader
            End With
            ssDepoz = -1
            Do While drVi.Read
                ssDepoz += 1
                ' For example, the 102nd row makes ssDepoz 101, which exceeds 100, so the array is
                ' resized to upper bound 200 with its contents kept.
                If ssDepoz > brS Then
                    brS += 100
                    ReDim Preserve bVirPodat(brS)
                End If
                bVirPodat(ssDepoz).Kto_Anal = KtoDob
                bVirPodat(ssDepoz).Sifra_Kup = Konv.ObjVoStr(drVi.Item("Sifra_Prim"))
                bVirPodat(ssDepoz).Dolzi = Konv.ObjVoDec(drVi.Item("Iznos"))
                bVirPodat(ssDepoz).Pobaruva = 0
                ' Convert.ToDateTime throws on a DBNull print date; the Catch below then turns
                ' that into a False result.
                bVirPodat(ssDepoz).Datum_Dok = Convert.ToDateTime((drVi.Item("Dat_Pec")))
                bVirPodat(ssDepoz).Sifra_OE = Konv.ObjVoInt(drVi.Item("Sifra_OE"))
                bVirPodat(ssDepoz).Sifra_Dok = Konv.ObjVoInt(drVi.Item("Sifra_Dok"))
                bVirPodat(ssDepoz).Broj_Dok = Konv.ObjVoInt(drVi.Item("Broj_Dok"))
                bVirPodat(ssDepoz).AnID = Konv.ObjVoInt(drVi.Item("AnID"))
                bVirPodat(ssDepoz).NeZatvIznos = Konv.ObjVoDec(drVi.Item("NeZatvIzn"))
                bVirPodat(ssDepoz).Opis = ""
                If bVirPodat(ssDepoz).AnID > 0 Then ImaAnID = True
            Loop
            drVi.Close()
            brS = ssDepoz
            ' Trims to the rows actually read; with no rows ssDepoz stays -1, which leaves an
            ' empty array.
            ReDim Preserve bVirPodat(brS)

        Catch ex As Exception
            ' The inner Try ignores a failure while closing the reader, so the query error is the
            ' one shown to the user.
            Try
                drVi.Close()
            Catch ex1 As Exception
            End Try
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Merges adjacent rows with the same Sifra_Kup into one row whose Dolzi is their sum.
    ''' Identifiers and date come from the first row of each run. Only neighbouring rows merge, so a
    ''' partner appearing in two separate runs yields two rows. Every source row with AnID &gt; 0
    ''' and an open amount adds an AnZatv entry holding the smaller of its Dolzi and NeZatvIznos.
    ''' </summary>
    Private Shared Sub SoberiVirPodatZaKup(ByVal bVirPodat() As VirPodat, ByRef bZbVirPodat() As VirPodat, ByVal KtoDob As String)
        Dim iSt, iSta As Integer
        iSta = -1
        Dim TekSifKup As String
        Dim pretSifKup As String = ""
        Dim iDrSta As Integer
        TekSifKup = ""
        ' The input length is an upper bound on the number of groups; the array is trimmed to the
        ' real count at the end.
        ReDim bZbVirPodat(UBound(bVirPodat))
        For iSt = 0 To UBound(bVirPodat)
            TekSifKup = bVirPodat(iSt).Sifra_Kup
            If TekSifKup <> pretSifKup Then
                iSta += 1
                bZbVirPodat(iSta).Sifra_Kup = bVirPodat(iSt).Sifra_Kup
                bZbVirPodat(iSta).Dolzi = 0
                bZbVirPodat(iSta).Datum_Dok = bVirPodat(iSt).Datum_Dok
                bZbVirPodat(iSta).Sifra_OE = bVirPodat(iSt).Sifra_OE
                bZbVirPodat(iSta).Sifra_Dok = bVirPodat(iSt).Sifra_Dok
                bZbVirPodat(iSta).Broj_Dok = bVirPodat(iSt).Broj_Dok
                bZbVirPodat(iSta).AnID = bVirPodat(iSt).AnID
                bZbVirPodat(iSta).NeZatvIznos = bVirPodat(iSt).NeZatvIznos
                bZbVirPodat(iSta).Kto_Anal = KtoDob
                bZbVirPodat(iSta).Opis = ""
                ' Each new group starts with an empty AnZatv, so ReDim Preserve below can grow it
                ' from index 0.
                ReDim bZbVirPodat(iSta).AnZatv(-1)
                iDrSta = -1
                pretSifKup = TekSifKup
            End If
            bZbVirPodat(iSta).Dolzi += bVirPodat(iSt).Dolzi
            ' For example, partner A with rows Dolzi 100 (AnID 5, open 60) and 50 (AnID 7, open
            ' 80) becomes one row with Dolzi 150 and AnZatv [(5, 60), (7, 50)].
            If bVirPodat(iSt).AnID > 0 AndAlso bVirPodat(iSt).NeZatvIznos > 0 Then
                iDrSta += 1
                ReDim Preserve bZbVirPodat(iSta).AnZatv(iDrSta)
                bZbVirPodat(iSta).AnZatv(iDrSta).AnID = bVirPodat(iSt).AnID
                bZbVirPodat(iSta).AnZatv(iDrSta).IznZaZatv = bVirPodat(iSt).Dolzi
                If bVirPodat(iSt).NeZatvIznos < bVirPodat(iSt).Dolzi Then
                    bZbVirPodat(iSta).AnZatv(iDrSta).IznZaZatv = bVirPodat(iSt).NeZatvIznos
                End If
            End If
        Next
        ReDim Preserve bZbVirPodat(iSta)
    End Sub

    ''' <summary>
    ''' Checks the order before booking. An empty code or a number below 1 stops the run. A missing
    ''' order is created through SrvGlk.KreirajNalog, and a Zacuvano result returns True at once
    ''' without the item count check. An order already marked sts_kniz "D" is refused. When the
    ''' order already has GStav items, Norrelor must confirm before the run continues.
    ''' </summary>
    Private Shared Function Proverki(ByVal SifNal As String, ByVal TekBrNal As Integer, ByRef DatNal As Date, ByRef txZaPoraki As OpstTextBox) As Boolean
        Dim Naloz As New BazaNalozi
        If SifNal = "" Then
            Call Por("VnSifNal")
            ' Exit Function leaves the Boolean result at its default value, False.
            Exit Function
        End If
        If TekBrNal < 1 Then
            Call Por("VnBrNal")
            Exit Function
        End If
        With Naloz
            .Sifra_Nal = SifNal
            .Broj_Nal = TekBrNal
            Dim Gr As Greski
            Dim Podignat As Boolean
            Podignat = .Podigni(True, PodigniOpcii.Postoecki, Gr)
            If Not Podignat Then
                Dim rez As SrvGlk.RezAzStavkaGlk
                rez = SrvGlk.KreirajNalog(SifNal, TekBrNal.ToString, DatNal, True)
                If rez = SrvGlk.RezAzStavkaGlk.Zacuvano Then Return True
                ' Results other than these two fall through to the existing-items check below.
                If rez = SrvGlk.RezAzStavkaGlk.NeEZacuvanoGreska Then Return False
            Else
                If .sts_kniz = "D" Then
                    txZaPoraki.Text = resTek.GetStrRob("proknal")
                    Return False
                Else
                    ' DatNal is ByRef, so an existing order's own date replaces the date the user
                    ' entered.
                    DatNal = .Datum_Nal
                End If
            End If
        End With
        Dim cmd As New SqlCommand("SELECT Count(*) FROM GStav Where Sifra_Nal=@Sifra_Nal AND Broj_Nal=@Broj_Nal", cn)
        cmd.Parameters.Add(New SqlParameter("@Sifra_Nal", SifNal))
        cmd.Parameters.Add(New SqlParameter("@Broj_Nal", TekBrNal))

        ' A non-zero count means the order already holds items, and the new rows will be added to
        ' them.
        Dim bnal As Integer = Konv.ObjVoInt(cmd.ExecuteScalar)
        If bnal > 0 Then
            Dim ResNorrelor As ResN = ResNorrelorDaj()
            Dim ppros As String = ResNorrelor.GetStrRob("prodolzi")
            If Norrelor("knizvogstav", ppros, DaNe.Ne) = False Then
                Return False
            End If
        End If
        ' Clears the message box only when every check passed.
        txZaPoraki.Text = ""
        Return True
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifNal
    End Sub
    ''' <summary>
    ''' Validates an order number given as text. It fails only when the number is below 1 and the
    ''' moraazsobrnal parameter is "D"; for example, "0" fails with "D" and passes with any other
    ''' value.
    ''' </summary>
    Private Shared Function Proverki(ByVal TekBrNal As String) As Boolean
        Dim BrNal As Integer
        BrNal = Konv.TxtVoInt(TekBrNal)
        If BrNal < 1 Then
            Dim uslb As String = TekParam.ZemiStr("moraazsobrnal")
            If uslb = "D" Then
                Call Por("MoraBrNal")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Tries to lock the order through SrvGlk. Greska and Zafaten both report the reason and return
    ''' False, while every other status returns True. DoEvents lets pending window messages be
    ''' processed before the call.
    ''' </summary>
    Private Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean
        System.Windows.Forms.Application.DoEvents()
        Dim st As SrvGlk.ZafatenNalog
        st = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        If st = SrvGlk.ZafatenNalog.Greska OrElse _
            st = SrvGlk.ZafatenNalog.Zafaten Then
            Call JaviNemozeNalog(txtZaPor, st, Sifra_Nal, Broj_Nal)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Appends to the message box rather than replacing its text, so messages already shown stay
    ''' visible.
    ''' </summary>
    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            txtZaPor.Text &= "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica"
        Else
            If wStatus = SrvGlk.ZafatenNalog.Greska Then
                txtZaPor.Text &= "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal
            End If
        End If

    End Sub


    ''' <summary>
    ''' Copies an order's date into txtDatNal once both the code and the number are filled in; when
    ''' Podigni returns False, the date is left unchanged. Both Validated handlers call it, so the
    ''' date follows whichever field was changed last.
    ''' </summary>
    Private Sub NajdiDatNal()
        If txtSifNal.Text = "" Then Exit Sub
        If txtBrNal.Text = "" Then Exit Sub
        Dim mNal As New BazaNalozi
        Dim grem As Greski
        Dim pod1 As Boolean = mNal.Podigni(txtSifNal.Text, Konv.TxtVoInt(txtBrNal.Text), PodigniOpcii.PostoiNepostoi, grem)
        If pod1 Then
            txtDatNal.Value = mNal.Datum_Nal
        End If
    End Sub

    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        Call NajdiDatNal()
    End Sub


    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        Call NajdiDatNal()
    End Sub

    ''' <summary>
    ''' On entering an empty number field with the code already set, suggests the next number for
    ''' that code.
    ''' </summary>
    Private Sub txtBrNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        If txtBrNal.Text = "" AndAlso txtSifNal.Text <> "" Then
            txtBrNal.Text = BazaNalozi.SledenBrojOdBrNal(txtSifNal.Text)
        End If
    End Sub


    ''' <summary>
    ''' Only an OK result changes Pateka, so cancelling the dialog keeps the file chosen before.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        OFD.InitialDirectory = "C:\Izvodi"
        If OFD.ShowDialog() = DialogResult.OK Then
            Pateka = OFD.FileName
        End If

    End Sub

    Private Sub cmdPecGreski_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecGreski.Click
    End Sub

    ''' <summary>
    ''' Picks a reader by the checked radio button; rbTut and rbOhr share the Excel reader. If no
    ''' reader ran, or it stopped before sizing its arrays, bStavki stays Nothing and
    ''' SmestiStavkiVoStructure returns False.
    ''' </summary>
    Private Function ProcitajStavOdFile(ByRef bZbVirPodat() As VirPodat, _
                ByVal wDatNal As Date, ByVal wKtoKup As String, ByVal wKtoDob As String) As Boolean
        ProcitajStavOdFile = True
        Dim bStavki() As Stavki
        Dim bSlog() As Slog

        If Not rbKom.Checked AndAlso Not rbSto.Checked AndAlso Not rbTut.Checked AndAlso Not rbOhr.Checked Then
            MsgBox("Izberete banka od koja sakate da vcitate file!")
        ElseIf rbKom.Checked = True Then
            Call ProcitajFileKom(bStavki, bSlog)
        ElseIf rbSto.Checked = True Then
            Call ProcitajFileSto(bStavki, bSlog)
        ElseIf rbTut.Checked = True OrElse rbOhr.Checked = True Then
            Call ProcitajFileTutOhr(bStavki, bSlog)
        End If
        Return SmestiStavkiVoStructure(bZbVirPodat, bStavki, bSlog, wDatNal, wKtoDob, wKtoKup)
    End Function

    ''' <summary>
    ''' Filters the parsed lines and turns them into booking rows. Lines with both amounts at zero,
    ''' with a non-empty code outside the allowed list, or without exactly one matching partner are
    ''' dropped. Kept lines go to the supplier account when Dolzi is non-zero and to the customer
    ''' account otherwise. Their date is the order date and BrOdobr becomes the description.
    ''' </summary>
    Private Function SmestiStavkiVoStructure(ByRef bZbVirPodat() As VirPodat, ByRef wStavki() As Stavki, ByRef wSlog() As Slog, _
            ByVal wDatNal As Date, ByVal wKtoDob As String, ByVal wKtoKup As String) As Boolean
        Dim brGreska As Integer = 0
        If wStavki Is Nothing Then Return False
        ' An empty parsed array counts as success with nothing to book.
        If UBound(wStavki) < 0 Then
            ReDim bZbVirPodat(-1)
            Return True
        End If
        Dim iSt, iSta As Integer
        Dim Odobri As Boolean
        Dim ImaNeNajdKup As Boolean = False
        iSta = -1
        ReDim bZbVirPodat(UBound(wStavki))
        For iSt = 0 To UBound(wStavki)
            Odobri = True
            If wStavki(iSt).Dolzi = 0 AndAlso wStavki(iSt).Pobaruva = 0 Then
                Odobri = False
            ElseIf wStavki(iSt).Sifra <> "" AndAlso Array.IndexOf(acSifriPlakZemiOdAvtIzvod, wStavki(iSt).Sifra) < 0 Then
                Odobri = False
            End If
            Dim sifkup As String
            If Odobri = True Then
                ' The amount passed is Dolzi + Pobaruva; it is used only in the not-found message.
                Odobri = NajdiKomintPoSmetka(wStavki(iSt).SkaPlak, sifkup, wStavki(iSt).Naziv, _
                                             wStavki(iSt).Dolzi + wStavki(iSt).Pobaruva)
                If sifkup = "" Then Odobri = False
                ' Any line whose partner lookup fails raises the flag that triggers the
                ' confirmation question after the loop.
                If Not Odobri Then ImaNeNajdKup = True
            End If
            If Odobri Then
                iSta += 1
                If wStavki(iSt).Dolzi <> 0 Then
                    bZbVirPodat(iSta).Kto_Anal = wKtoDob
                Else
                    bZbVirPodat(iSta).Kto_Anal = wKtoKup
                End If
                bZbVirPodat(iSta).Sifra_Kup = sifkup
                bZbVirPodat(iSta).Dolzi = wStavki(iSt).Dolzi
                bZbVirPodat(iSta).Pobaruva = wStavki(iSt).Pobaruva
                bZbVirPodat(iSta).Datum_Dok = wDatNal
                bZbVirPodat(iSta).Opis = wStavki(iSt).BrOdobr
                bZbVirPodat(iSta).Sifra_OE = 0
                bZbVirPodat(iSta).Sifra_Dok = 0
                bZbVirPodat(iSta).Broj_Dok = 0
                bZbVirPodat(iSta).AnID = 0
                bZbVirPodat(iSta).NeZatvIznos = 0
            End If

        Next
        ' Trims to the kept rows; the upper bound is -1 when none survive.
        ReDim Preserve bZbVirPodat(iSta)
        If ImaNeNajdKup = True Then
            ' When Norrelor returns False, the whole booking is abandoned even though some lines
            ' matched.
            If Not Norrelor("ImaNedost", DaNe.Ne) Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Looks up a partner by account number through sp_NajdiKomintPoSmetka, which returns the code
    ''' and the match count as output parameters. Zero or several matches add a line to TekstPoraki
    ''' and return False; exactly one match returns True with wSifKup set.
    ''' </summary>
    Private Function NajdiKomintPoSmetka(ByVal wSmetka As String, ByRef wSifKup As String, ByVal wNazivKup As String, ByVal wIznos As Decimal) As Boolean
        Dim cmd As New SqlCommand
        ' The code is cleared first, so every failure path leaves it empty for the caller's check.
        wSifKup = ""
        Dim BrZapisiNadSm As Integer = 0
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiKomintPoSmetka"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Smetka", wSmetka))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SqlDbType.Char, 6))
                .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@KlkZapisi", SqlDbType.Int))
                .Parameters("@KlkZapisi").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                BrZapisiNadSm = Konv.ObjVoInt(.Parameters("@KlkZapisi").Value)
                wSifKup = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value)
            End With
            If BrZapisiNadSm > 1 Then
                TekstPoraki.Text &= "Ima " & BrZapisiNadSm.ToString & " komintenti so smetka " & wSmetka & vbCrLf
                Return False
            End If
            If BrZapisiNadSm = 0 Then
                TekstPoraki.Text &= "Smetkata " & wSmetka & " ne e vnesena kaj ni eden komintent (" & wNazivKup.Trim & ") IZNOS " & wIznos.ToString & vbCrLf
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads the text statement in two passes, both using the system default encoding: first the
    ''' header file at PatekaSlog, then the item file at Pateka. Arrays start with 1001 slots and
    ''' grow by 50. A line of the wrong length only shows a message, and slicing is still attempted.
    ''' </summary>
    Private Sub ProcitajFileKom(ByRef wStavki() As Stavki, ByRef wSlog() As Slog)
        Dim sSlog As StreamReader
        Dim s2 As StreamReader
        Dim txt As String
        Dim iSlog, iStavki, brSlog, brStavki As Integer
        txt = ""
        iSlog = -1
        iStavki = -1
        brSlog = 1000
        brStavki = 1000
        If Pateka = "" Then
            MsgBox("Izberete pateka na file!")
            Exit Sub
        End If
        PatekaSlog = Replace(Pateka, "DownIzvod", "VDownIzvod")
        ReDim wStavki(brStavki)
        ReDim wSlog(brSlog)
        TekstPoraki.Text = ""
        Try
            ' A missing header file or a short header line throws; this Catch swallows it
            ' silently, and the item file is still read.
            sSlog = New StreamReader(PatekaSlog, System.Text.Encoding.Default)
            Do While sSlog.Peek() >= 0
                txt = sSlog.ReadLine
                iSlog += 1
                If txt.Length <> 107 Then MsgBox("Greska vo redot" & iSlog)
                If iSlog > brSlog Then
                    brSlog += 50
                    ReDim Preserve wSlog(brSlog)
                End If
                With wSlog(iSlog)
                    .SkaDep = txt.Substring(0, 18)
                    .Datum = txt.Substring(18, 10)
                    .Broj = txt.Substring(28, 3)
                    .PocSost = txt.Substring(31, 19)
                    .VkDolzi = txt.Substring(50, 19)
                    .VkPobaruva = txt.Substring(69, 19)
                    .KrSost = txt.Substring(88, 19)
                End With

            Loop
            ReDim Preserve wSlog(iSlog)
        Catch ex As Exception
        Finally
            If Not (sSlog Is Nothing) Then sSlog.Close()
        End Try
        Try
            s2 = New StreamReader(Pateka, System.Text.Encoding.Default)
            Do While s2.Peek() >= 0
                txt = s2.ReadLine
                ' DoEvents keeps the form responsive while a long file is read.
                Application.DoEvents()
                iStavki += 1
                If txt.Length <> 295 Then MsgBox("Greska vo redot" & iStavki)
                If iStavki > brStavki Then
                    brStavki += 50
                    ReDim Preserve wStavki(brStavki)
                End If
                With wStavki(iStavki)
                    .SkaDep = txt.Substring(0, 18)
                    .Naziv = txt.Substring(18, 70)
                    .SkaPlak = txt.Substring(91, 15)
                    ' Amount slices are converted to decimals here. The other fields keep their
                    ' raw padded text, so SkaPlak keeps its spaces when it is passed to the
                    ' partner lookup.
                    .Dolzi = Konv.ObjVoDec(txt.Substring(106, 19))
                    .Pobaruva = Konv.ObjVoDec(txt.Substring(125, 19))
                    .Provizija = txt.Substring(144, 19)
                    .Datum = txt.Substring(163, 10)
                    .Cel = txt.Substring(173, 70)
                    .Sifra = txt.Substring(243, 3)
                    .BrZadolz = txt.Substring(246, 24)
                    .BrOdobr = txt.Substring(270, 24)
                    .Nacin = txt.Substring(294, 1)
                End With
            Loop
            TekstPoraki.Text &= "Procitav izvod so " + Konv.ObjVoStr(iStavki + 1) + " stavki" & Chr(13) & Chr(10)
            ' On an exception this trim is skipped, and the array keeps its grown length with
            ' empty trailing entries; those have zero amounts and are dropped later.
            ReDim Preserve wStavki(iStavki)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not (s2 Is Nothing) Then s2.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads an Excel statement through Excel interop, using the first worksheet only. Rows 1–3 are
    ''' header rows, one Slog each: row 1 fills SkaDep, Datum and Broj from cell A1; row 2 fills
    ''' PocSost (B) and KrSost (D); row 3 fills VkDolzi (B) and VkPobaruva (D). From row 4 on, every
    ''' row with a value in column A becomes a Stavki entry.
    ''' </summary>
    Private Sub ProcitajFileTutOhr(ByRef wStavki() As Stavki, ByRef wSlog() As Slog)
        Dim objExcel As Excel.Application
        Dim objBook As Excel.Workbook
        Dim objSheet As Excel.Worksheet
        Dim objRange As Excel.Range
        Dim brZapis, iStavki, iSlog, maxRazmer, maxKolona, br1 As Integer
        objExcel = New Excel.Application
        brZapis = 1000
        iStavki = -1
        iSlog = -1
        ReDim wStavki(brZapis)
        ReDim wSlog(brZapis)
        br1 = 0
        TekstPoraki.Text = ""
        If Pateka = "" Then
            MsgBox("Izberete pateka na file!")
            Exit Sub
        End If
        Try
            objBook = objExcel.Workbooks.Open(Pateka)
            objSheet = objBook.Worksheets(1)
            maxRazmer = objSheet.Rows.Count
            maxKolona = objSheet.Columns.Count
            For i As Integer = 1 To maxRazmer
                objRange = objSheet.Cells(i, 1)
                ' Blank cells in column A are skipped without using an array slot; the sixth blank
                ' in a row ends the scan. For example, if rows 10–15 are blank, the loop stops at
                ' row 15.
                If Konv.ObjVoStr(objRange.Value).Trim = "" Then
                    br1 += 1
                    If br1 > 5 Then
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    br1 = 0
                End If
                If i < 4 Then
                    iSlog += 1
                    For j As Integer = 1 To 5
                        objRange = objSheet.Cells(i, j)
                        If i = 1 And j = 1 Then
                            ' Account, date and number are all cut from the single A1 text at
                            ' fixed offsets 46, 25 and 18. This also sets wSkaDep and wDatum,
                            ' which the item rows below depend on.
                            DodajPoleVoSlog(wSlog(iSlog), 1, objRange.Value)
                            DodajPoleVoSlog(wSlog(iSlog), 2, objRange.Value)
                            DodajPoleVoSlog(wSlog(iSlog), 3, objRange.Value)
                        ElseIf i = 2 And j = 2 Then
                            DodajPoleVoSlog(wSlog(iSlog), 4, objRange.Value)
                        ElseIf i = 2 And j = 4 Then
                            DodajPoleVoSlog(wSlog(iSlog), 7, objRange.Value)
                        ElseIf i = 3 And j = 2 Then
                            DodajPoleVoSlog(wSlog(iSlog), 5, objRange.Value)
                        ElseIf i = 3 And j = 4 Then
                            DodajPoleVoSlog(wSlog(iSlog), 6, objRange.Value)
                        End If
                    Next
                Else
                    iStavki += 1
                    If iStavki > brZapis Then
                        brZapis += 1000
                        ReDim Preserve wStavki(brZapis)
                    End If
                    ' Columns A–G map to Naziv, SkaPlak, the signed amount, Sifra, Cel, BrOdobr
                    ' and BrZadolz. Column H is read but not used; that step instead copies the
                    ' header account and date into SkaDep and Datum.
                    For j As Integer = 1 To 8
                        objRange = objSheet.Cells(i, j)
                        If j = 1 Then
                            'Datum
                            DodajPoleVoStavki(wStavki(iStavki), 2, objRange.Value)
                        ElseIf j = 2 Then
                            'Opis , opis1
                            DodajPoleVoStavki(wStavki(iStavki), 3, objRange.Value)
                        ElseIf j = 3 Then
                            'Opis2
                            DodajPoleVoStavki(wStavki(iStavki), 4, objRange.Value)
                        ElseIf j = 4 Then
                            'Opis3
                            DodajPoleVoStavki(wStavki(iStavki), 5, objRange.Value)
                        ElseIf j = 5 Then
                            'Opis4
                            DodajPoleVoStavki(wStavki(iStavki), 8, objRange.Value)
                        ElseIf j = 6 Then
                            'Brojka
                            DodajPoleVoStavki(wStavki(iStavki), 10, objRange.Value)
                        ElseIf j = 7 Then
                            'Dat Val
                            DodajPoleVoStavki(wStavki(iStavki), 11, objRange.Value)
                        Else
                            'Smetka
                            'Sifra-PartH  
                            'TIP
                            DodajPoleVoStavki(wStavki(iStavki), 1, wSkaDep)  'Smetka
                            DodajPoleVoStavki(wStavki(iStavki), 7, wDatum)
                        End If
                    Next
                End If
                Application.DoEvents()
            Next
            ReDim Preserve wStavki(iStavki)
            TekstPoraki.Text &= "Procitav izvod so " + Konv.ObjVoStr(iStavki - 3 + 1) + " stavki" & Chr(13) & Chr(10)
            'Dodadeno ova zatoa sto ima vo excel prazni redovi pa zatoa go brojam duplo otkolku treba.
            objBook.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Quit runs whether the read succeeded or not, and a failure while quitting is ignored
            ' so that the references are still released.
            objBook = Nothing
            Try
                objExcel.Quit()
            Catch exQ As Exception
            End Try
            objExcel = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Stores one value in a Stavki field chosen by number, converting it with Konv. Numbers 6, 9
    ''' and any unlisted number change nothing, and the result is never set, so it is always False.
    ''' </summary>
    Private Function DodajPoleVoStavki(ByRef wStavki As Stavki, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean
        Dim tData As Decimal
        If wKoePole = 1 Then
            'sifra na plakjanje
            wStavki.SkaDep = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 2 Then
            'naziv na plakanje
            wStavki.Naziv = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 3 Then
            'Sifra na partih
            wStavki.SkaPlak = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 4 Then
            'dolzi, pobaruva
            tData = Konv.ObjVoDec(wVredn)
            ' A signed amount is split by its sign: -150 becomes Dolzi 150, and 200 becomes
            ' Pobaruva 200. Zero lands in Pobaruva as 0, and the line is later dropped as empty.
            If tData < 0 Then
                wStavki.Dolzi = tData * -1
            Else
                wStavki.Pobaruva = tData
            End If
            Exit Function
        End If
        If wKoePole = 5 Then
            'tip
            wStavki.Sifra = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 6 Then
            'smetka
            Exit Function
        End If
        If wKoePole = 7 Then
            'datum
            wStavki.Datum = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 8 Then
            'cel na transakcija
            wStavki.Cel = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 9 Then
            'sifra na deponent
        End If
        If wKoePole = 10 Then
            'broj na sredstvo
            wStavki.BrOdobr = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 11 Then
            'broj na sredstvo
            wStavki.BrZadolz = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
        If wKoePole = 12 Then
            wStavki.Nacin = Konv.ObjVoStr(wVredn)
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Stores one header value in a Slog field chosen by number. Fields 1–3 cut fixed slices from
    ''' the same text, and fields 1 and 2 also set the shared wSkaDep and wDatum. Any exception,
    ''' such as a text too short to cut, is swallowed and leaves the field unset.
    ''' </summary>
    Private Function DodajPoleVoSlog(ByRef wSlog As Slog, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean
        Try
            If wKoePole = 1 Then
                'sifra na deponent
                wSlog.SkaDep = Konv.ObjVoStr(wVredn).Substring(46, 17)
                wSkaDep = Konv.ObjVoStr(wVredn).Substring(46, 17)
                Exit Function
            End If
            If wKoePole = 2 Then
                'datum
                wSlog.Datum = Konv.ObjVoStr(wVredn).Substring(25, 10)
                wDatum = Konv.ObjVoStr(wVredn).Substring(25, 10)
                Exit Function
            End If
            If wKoePole = 3 Then
                'broj na valuta
                wSlog.Broj = Konv.ObjVoStr(wVredn).Substring(18, 3)
                Exit Function
            End If
            If wKoePole = 4 Then
                'pocetna sostojba
                wSlog.PocSost = Konv.ObjVoStr(wVredn)
                Exit Function
            End If
            If wKoePole = 5 Then
                'vkupno dolzi
                wSlog.VkDolzi = Konv.ObjVoStr(wVredn)
                Exit Function
            End If
            If wKoePole = 6 Then
                'vkupno pobaruva
                wSlog.VkPobaruva = Konv.ObjVoStr(wVredn)
                Exit Function
            End If
            If wKoePole = 7 Then
                'krajna sostojba
                wSlog.KrSost = Konv.ObjVoStr(wVredn)
                Exit Function
            End If
        Catch ex As Exception
        End Try

    End Function

    Private Sub ProcitajFileSto(ByRef wStavki() As Stavki, ByRef wSlog() As Slog)
    End Sub
End Class
