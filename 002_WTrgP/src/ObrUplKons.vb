''' <summary>
''' A Windows Forms screen that lists documents of type "18" up to a chosen date, optionally for one
''' organisational unit, lets the user mark rows with "+" and then writes a new status on every
''' marked document. The grid is filled by PopolniGrid from sp_Daj_Nepl_Kons, and IzvrsiObrabotka
''' reads the marks back and passes the keys to DokZaSpremanje, which calls sp_Stavi_Spck_Stat once
''' per document. The constructor's Status decides the mode: "U" reads documents in status "F" and
''' moves marked ones to "P", while "P" only shows data, pre-marks rows whose Dokr_Stat is "K" and
''' writes nothing. The bGridAktiven flag, set by Enter handlers, records whether focus is in the
''' grid or in the filter fields and controls F4 and preview navigation. F4 or the link label opens
''' the current row's document through IzvMater.FakturaKalkulacija.
''' </summary>
Public Class ObrUplKons
    Inherits ObrOpst

    'vo ova ne mozam da pregazam nakolku ja ima i ObrKEN
    Private DokZaPopravka() As Fakturi

    ''' <summary>
    ''' One error provider is shared by both TugaSifra lookup boxes, and NacrtajEkran sets its
    ''' ContainerControl to this form.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private bGridAktiven As Boolean
    Private bTipDokOdjava As String = "18"
    ''' <summary>
    ''' bZemiOdStatus is the status the grid query filters on and bStaviStatus is the status written
    ''' to marked documents, and both are set only when the constructor receives "U", so for any
    ''' other status they stay Nothing.
    ''' </summary>
    Private bZemiOdStatus, bStaviStatus As String
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Oe As New WTrgP.TugaSifra("OrgEd", Me.lblImeOe, GreskaProv, True)
    Private lblSifra_Dok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Dok As New WTrgP.TugaSifra("TipDok", Me.lblImeDok, GreskaProv, True)
    Private lblDatDo As New System.Windows.Forms.Label
    Private WithEvents txtDatDo As New WTrgP.DatumTextBox
    Private lblPredlozi As New System.Windows.Forms.Label
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private WithEvents lblPrikDok As New System.Windows.Forms.LinkLabel
    Private lblRaspredeleni As New System.Windows.Forms.Label
    Private chRaspredeleni As New WTrgP.OpstCheckBox
    Private lblNeraspredeleni As New System.Windows.Forms.Label
    Private chNeraspredeleni As New WTrgP.OpstCheckBox

    Private WithEvents txtOk As New WTrgP.OpstTextBox
    Private WithEvents txtCelBr As New WTrgP.OpstTextBox
    Private WithEvents txtDatDok As New WTrgP.OpstTextBox
    Private WithEvents txtKomint As New WTrgP.OpstTextBox
    Private WithEvents txtImeKup As New WTrgP.OpstTextBox
    Private WithEvents txtMesto As New WTrgP.OpstTextBox
    Private WithEvents txtIznos As New WTrgP.NumTextBox(System.Windows.Forms.HorizontalAlignment.Right)
    Private WithEvents txtSifOe As New WTrgP.OpstTextBox
    Private WithEvents txtSifDok As New WTrgP.OpstTextBox
    Private WithEvents txtBrDok As New WTrgP.OpstTextBox
    Private grBoxOsn As New System.Windows.Forms.GroupBox
    Private bStatus As String = ""
    ''' <summary>
    ''' Created in NacrtajEkran rather than here because its construction flag depends on bStatus,
    ''' which is known only after the constructor runs.
    ''' </summary>
    Private WithEvents lstFra As WTrgP.NasLstEd

    ''' <summary>
    ''' bStatus and the two derived statuses are stored before InitializeComponent, e.g. Status "U"
    ''' gives bZemiOdStatus "F" and bStaviStatus "P".
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal Status As String)
        MyBase.New("", AktMoznost)

        bStatus = Status
        If bStatus = "U" Then
            bZemiOdStatus = "F"
            bStaviStatus = "P"
        End If

        Me.InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim lstGridFont As New System.Drawing.Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-azurdok", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        Me.NovContainer(Me.pnlLev)
        Me.NovGroup(Me.grBoxOsn)
        Me.DodPoleOpis("p-OE", 3, lblSifra_Oe, txtSifra_Oe, Me.lblImeOe, 30)
        Me.DodPole("p-zakl_so", 8, lblDatDo, Me.txtDatDo)
        Me.DodPole("prazen", 10, lblPredlozi, Me.cmdPredlozi)
        Me.cmdPredlozi.Text = modPrv.resTek.GetStrRob("cmd-predlozi")
        Me.DodPoleDesnoBezLbl(14, lblPrikDok, Me.lblPredlozi, 35)
        Me.lblPrikDok.Text = modPrv.resTek.GetStrRob("F4-prikdok")

        Me.ZavrsiGroup(624)

        Dim PeronskiEdit As Boolean
        If bStatus = "P" Then
            PeronskiEdit = False
        Else
            PeronskiEdit = True
        End If
        ' The seventh argument is False in "P" mode and True otherwise, and the same grid font is
        ' used for both font arguments.
        lstFra = New WTrgP.NasLstEd("fra", 5, 110, 360, 300, Nothing, PeronskiEdit, lstGridFont, lstGridFont) 'raboti ama tromava

        With lstFra
            .PocniCrtanje()
            ' The first column is the one-character mark column, and txtOk.MaxLength is set to 1
            ' further down to match.
            .DodajKolona("oklst", "+", txtOk, 20, False, Nothing)
            .DodajKolona("celbrlst", modPrv.resTek.GetStrRob("broj"), Me.txtCelBr, 100, True, Nothing)
            .DodajKolona("datdoklst", modPrv.resTek.GetStrRob("m-datdok"), Me.txtDatDok, 80, True, Nothing)
            .DodajKolona("kuplst", modPrv.resTek.GetStrRob("m-komint"), Me.txtKomint, 60, True, Nothing)
            .DodajKolona("imekuplst", modPrv.resTek.GetStrRob("Ime"), Me.txtImeKup, 200, True, Nothing)
            .DodajKolona("mestolst", modPrv.resTek.GetStrRob("m-mesto"), Me.txtMesto, 80, True, Nothing)
            .DodajKolona("iznoslst", modPrv.resTek.GetStrRob("m-iznos"), Me.txtIznos, 90, True, Nothing)
            ' These last three columns have zero width and keep the raw unit, type and number,
            ' which IzvrsiObrabotka and PrikFra read back instead of parsing the combined number
            ' shown in the second column.
            .DodajKolona("oelst", modPrv.resTek.GetStrRob("m-oe"), Me.txtSifOe, 0, True, Nothing)
            .DodajKolona("doklst", modPrv.resTek.GetStrRob("m-TipDok"), Me.txtSifDok, 0, True, Nothing)
            .DodajKolona("brdoklst", modPrv.resTek.GetStrRob("m-brdok"), Me.txtBrDok, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so the grid never refuses a row change.
            .PostaviCallBackRutini(New WTrgP.NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {Me.lstFra, Me.txtOk, Me.txtSifOe, Me.txtSifDok, Me.txtBrDok, Me.txtDatDok, Me.txtKomint, Me.txtIznos})

        Me.txtOk.MaxLength = 1

        ' Hooks the Enter events that keep bGridAktiven in step with where focus is.
        Me.DodajHandleri()

        Me.NovContainer(Me.pnlDesen)
        Me.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 330

        ' By default the query date is today, so the first load covers documents dated up to the
        ' current day.
        txtDatDo.Value = Date.Today

        Me.chRaspredeleni.Text = " " + modPrv.resTek.GetStrRob("raspredelen")
        Me.chRaspredeleni.Checked = True

        Me.chNeraspredeleni.Text = " " + modPrv.resTek.GetStrRob("neraspredelen")
        Me.chNeraspredeleni.Checked = True


        With Me.grBoxOsn
            .Width = .Width + 140
        End With


        With Me.lstFra
            .Top = .Top + 65
            .Left = .Left + 10
        End With

        With Me.TekstPoraki
            .Top = .Top + 240
            .Height = .Height - 40
        End With
        Me.TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        ' Focus passes through txtOk and then ends on the organisational unit filter, which is
        ' where the user starts.
        Me.ActiveControl = Me.txtOk
        Me.ActiveControl = Me.txtSifra_Oe
    End Sub

    ''' <summary>
    ''' Reloads the grid from the database using the current filters and builds one display row per
    ''' record.
    ''' </summary>
    Private Sub PopolniGrid()
        Dim bozo As String
        Dim TabrWeb As Decimal
        Dim CrPodatoci() As String
        Dim BrojDok As String, OeDokultat As String, ImeKup As String, SifraOE As String
        Dim SifraDok As String
        Dim reader As SqlClient.SqlDataReader
        Dim comm As New SqlClient.SqlCommand

        With comm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Daj_Nepl_Kons"
            .Parameters.Clear()
            ' A blank unit code is sent as DBNull instead of an empty string.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", IIf(Me.txtSifra_Oe.Text.Trim = "", DBNull.Value, Me.txtSifra_Oe.Text.Trim)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", bTipDokOdjava))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", Me.txtDatDo.Value))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Spck_Stat", bZemiOdStatus))
            reader = .ExecuteReader()
        End With

        With Me.lstFra
            .PocniCrtanje()
            .BrisiLista()
            While reader.Read
                SifraOE = System.Convert.ToString(reader.Item("Sifra_Oe"))
                SifraDok = System.Convert.ToString(reader.Item("Sifra_Dok"))
                BrojDok = System.Convert.ToString(reader.Item("Broj_Dok"))
                OeDokultat = UnvFormat.OeDokBroj(SifraOE, SifraDok, BrojDok)

                ImeKup = Konv.ObjVoStr(reader.Item("ImeKup")).Trim
                ' The amount is formatted with "###,###,###.00", e.g. 1234.5 shows as "1,234.50"
                ' and 0.5 shows as ".50" because a leading zero is suppressed by "#".
                TabrWeb = Konv.ObjVoDec(reader.Item("Toc200"))

                ' The mark is blank for every row except in "P" mode, where rows whose Dokr_Stat
                ' is "K" show "+".
                bozo = ""
                If bStatus = "P" Then
                    If Konv.ObjVoStr(reader.Item("Dokr_Stat")) = "K" Then
                        bozo = "+"
                    End If
                End If

                CrPodatoci = New String() { _
                    bozo, _
                    OeDokultat, _
                       Format(Convert.ToDateTime(reader.Item("Datum_Dok")), "dd/MM/yyyy"), _
                        Convert.ToString(reader.Item("Sifra_Kup")), _
                        ImeKup, _
                        Konv.ObjVoStr(reader.Item("ImeGrad")).Trim, _
                        Format(TabrWeb, "###,###,###.00"), _
                                SifraOE, SifraDok, BrojDok}
                .DodajRedica(CrPodatoci)

            End While

            ' The reader is closed once all rows are read, so the shared connection cn is free for
            ' later commands on this screen.
            reader.Close()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

    End Sub

    ''' <summary>
    ''' Filter fields set bGridAktiven to False on Enter, and grid cell boxes set it to True.
    ''' </summary>
    Private Sub DodajHandleri()
        'NEKOJ OD VLEZNITE EDIT BOKSOVI KOI SE VO FORMATA
        AddHandler txtSifra_Oe.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Dok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter
        AddHandler chRaspredeleni.Enter, AddressOf Pole_Enter
        AddHandler chNeraspredeleni.Enter, AddressOf Pole_Enter

        AddHandler txtOk.Enter, AddressOf Pole_Enter1
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter1
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter1
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter1
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter1
        AddHandler txtKomint.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is allowed only while focus last entered a filter field rather than
        ' the grid.
        If bGridAktiven Then Return False Else Return True
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 630
    End Function

    ''' <summary>
    ''' Loads the grid and puts focus on the mark column so marking can start straight away.
    ''' </summary>
    Private Sub cmdPredlozi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click
        PopolniGrid()
        Me.ActiveControl = Me.txtOk
    End Sub

    ''' <summary>
    ''' Collects every row marked "+" and sends the whole set to DokZaSpremanje in one call, and in
    ''' "P" mode it only shows a message and clears the grid.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        If bStatus = "P" Then
            TekstPoraki.Text = "(samo pregled)"
            IzbrisiGrid()
            Exit Sub
        End If

        Dim i, j, BrNaFakt As Integer
        Dim Poraki As String
        Dim wOk As Boolean
        Dim wTekPoraki As String

        BrNaFakt = Me.lstFra.BrojNaRedici
        ' The array is first sized to hold every row and then trimmed to the marked count, e.g.
        ' with 5 rows and rows 2 and 4 marked, j ends at 1 and two entries remain.
        ReDim DokZaPopravka(BrNaFakt)
        j = -1

        ' Grid rows are addressed from 1, while the array is filled from 0.
        For i = 1 To BrNaFakt Step 1
            If lstFra.Pole("oklst", i) = "+" Then
                j = j + 1
                DokZaPopravka(j).Sifra_Oe = lstFra.Pole("oelst", i)
                DokZaPopravka(j).Sifra_Dok = lstFra.Pole("doklst", i)
                DokZaPopravka(j).Broj_Dok = lstFra.Pole("brdoklst", i)
            End If
        Next i

        ' When nothing is marked, j is -1, so this leaves an empty array and the else branch shows
        ' the "no documents" text.
        ReDim Preserve DokZaPopravka(j)

        If j >= 0 Then 'ima bar eden dokument
            Poraki = ""
            ' The message built by DokZaSpremanje is followed by the localized success or failure
            ' text.
            wOk = DokZaSpremanje(DokZaPopravka, Me.bStaviStatus, Poraki)
            If wOk Then
                wTekPoraki = Poraki + Chr(13) + Chr(10) + modPrv.resTek.GetStrRob("uspesno")
            Else
                wTekPoraki = Poraki + Chr(13) + Chr(10) + modPrv.resTek.GetStrRob("neuspesno")
            End If

            TekstPoraki.Text = wTekPoraki
        Else
            TekstPoraki.Text = "NEMA DOKUMENTI ZA ZATVARAWE "
        End If

        ' The grid is cleared in both outcomes, so it must be reloaded with cmdPredlozi before
        ' another run.
        IzbrisiGrid()

    End Sub

    ''' <summary>
    ''' One command object is reused, and its parameters are cleared on each pass. The first
    ''' exception stops the loop and appends its message, and documents before it have already been
    ''' sent.
    ''' </summary>
    Private Shared Function DokZaSpremanje(ByVal DokZaPopravka() As Fakturi, ByVal wStatDok As String, ByRef Poraki As String) As Boolean

        Dim br As Integer = UBound(DokZaPopravka)
        Dim i As Integer
        Dim comm As New SqlClient.SqlCommand

        Try
            For i = 0 To br
                With comm
                    .Connection = cn
                    ' The timeout comes from TekOpc.TimeOutStd for each call.
                    .CommandTimeout = TekOpc.TimeOutStd()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Stavi_Spck_Stat"
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", DokZaPopravka(i).Sifra_Oe))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", DokZaPopravka(i).Sifra_Dok))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Dok", DokZaPopravka(i).Broj_Dok))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Spck_Stat", wStatDok))
                    .ExecuteNonQuery()
                End With
            Next i

        Catch ex As Exception
            Poraki = Poraki + " " + ex.Message
            Return False
        End Try

        ' A line break separates any existing text from the localized "vneseno" text.
        If Poraki <> "" Then Poraki = Poraki + Chr(13) + Chr(10)
        Poraki = Poraki + modPrv.resTek.GetStrRob("vneseno")
        Return True

    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    'Vo ova - pecatewe i kolku od se za pecatewe stavi ja + vo kolonata FRA/OK List
    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOk.KeyPress

        ' In "P" mode keys are ignored here, so marks loaded from Dokr_Stat cannot be changed.
        If bStatus = "P" Then Exit Sub

        Dim wVal As String

        wVal = e.KeyChar

        ' "+" or "." marks the row and "-" clears it to a space, and both consume the key and move
        ' to the next row. Other keys reach the box unchanged.
        If wVal = "+" Or wVal = "." Then
            Me.txtOk.Text = "+"
            e.Handled = True
            Me.lstFra.OdiVoNarednaRedica()
        ElseIf wVal = "-" Then
            Me.txtOk.Text = " "
            e.Handled = True
            Me.lstFra.OdiVoNarednaRedica()
        End If

    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        ' Editing the unit filter clears the result text of the previous run.
        Me.TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' Empties the grid and redraws it without taking focus, as after processing.
    ''' </summary>
    Private Sub IzbrisiGrid()
        With lstFra
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
        End With
    End Sub

    Private Sub Forma_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' F4 without Alt opens the document only while the grid is active, but the key is marked
        ' handled either way.
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then Me.PrikFra()
            e.Handled = True
        End If
    End Sub

#Region "Labels se pritiskaat"

    Private Sub lblPrikDok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPrikDok.Click
        PrikFra()
    End Sub

    ''' <summary>
    ''' Reads the key of the current row from the hidden columns and shows a message if no row is
    ''' current or the row has no unit code.
    ''' </summary>
    Private Sub PrikFra()
        If Not (lstFra.TekovnaRedica > 0) Then
            MsgBox("Nema selektiran dokument")
            Exit Sub
        End If

        Dim SifraOE As String = lstFra.Pole("oelst").Trim
        Dim SifraDok As String = lstFra.Pole("doklst").Trim
        Dim BrojDok As String = lstFra.Pole("brdoklst").Trim
        If SifraOE = "" Then
            MsgBox("Nema selektiran dokument")
            Exit Sub
        End If

        Try
            ' The same call is made again if it throws ArithmeticException, and any other
            ' exception is shown in a message box.
            IzvMater.FakturaKalkulacija("E", SifraOE, SifraDok, BrojDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
        Catch ex As System.ArithmeticException
            IzvMater.FakturaKalkulacija("E", SifraOE, SifraDok, BrojDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
            Exit Sub
        End Try
    End Sub


#End Region 'Labels se pritiskaat.


#Region " TYPES "

    ''' <summary>
    ''' Holds the key of one document for DokZaSpremanje, and Sifra_Prev is not filled on this
    ''' screen.
    ''' </summary>
    Private Structure Fakturi
        Public Sifra_Oe As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
        Public Sifra_Prev As String
    End Structure

#End Region

End Class
