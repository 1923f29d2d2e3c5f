' Builds and wires a data transfer screen: NacrtajEkran positions the controls, fills their
' captions from resTek.GetStrRob and adds them to the form. It then calls ZemiPostavenost, which
' reads configuration row counts and asks the stored procedure sp_NajdiMozePrenosKonfDrBaza,
' through OdrZaTabela, which tables may move in each direction, so it can check or hide the
' matching checkboxes. A web service call then fills txtOznDrugObj. The two start buttons both run
' Raboti, with "N" or "Z", while PostapkataVoTek is set. NacrtajEkran only creates lvwStatus and
' its columns, so every other control must already exist and cn must be open before it runs.
Imports System.Data.SqlClient
Imports System.Windows.Forms


Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Lays out the whole screen, then loads settings from the database and the web service, so it
    ''' must run once, before the form is shown.
    ''' </summary>
    Private Sub NacrtajEkran()

        ' With KeyPreview on, the form receives key events before the control that has focus.
        Me.KeyPreview = True
        Me.BackColor = Color.WhiteSmoke
        '
        'cmdPocni
        '
        cmdPocni.Location = New System.Drawing.Point(5, 5)
        cmdPocni.Size = New System.Drawing.Size(70, 40)
        cmdPocni.TabIndex = 1
        cmdPocni.Text = resTek.GetStrRob("cmd-prenesi")
        '
        'chPratiDok
        '
        chPratiDok.Location = New System.Drawing.Point(80, 5)
        chPratiDok.Size = New System.Drawing.Size(70, 10)
        chPratiDok.Text = resTek.GetStrRob("p-matdok")
        ' The Dokr permission check in ZemiPostavenost may later hide or check this box, so its
        ' caption here is only the starting state.
        chPratiDok.BringToFront()
        '
        'chPratiNar
        '
        chPratiNar.Location = New System.Drawing.Point(80, 20)
        chPratiNar.Size = New System.Drawing.Size(70, 10)
        chPratiNar.Text = resTek.GetStrRob("m-naracki")

        '
        'chPratiArt
        '
        chPratiArt.Location = New System.Drawing.Point(152, 5)
        chPratiArt.Size = New System.Drawing.Size(70, 10)
        chPratiArt.Text = resTek.GetStrRob("meni-art")
        ' Both outgoing article and partner boxes start checked; the sub-code box next to them
        ' starts unchecked.
        chPratiArt.Checked = True

        '
        'chPratiKom
        '
        chPratiKom.Location = New System.Drawing.Point(152, 17)
        chPratiKom.Size = New System.Drawing.Size(70, 10)
        chPratiKom.Text = resTek.GetStrRob("meni-komint")
        chPratiKom.Checked = True

        '
        'chPratiPodSifr
        '
        chPratiPodSifr.Location = New System.Drawing.Point(152, 29)
        chPratiPodSifr.Size = New System.Drawing.Size(120, 10)
        chPratiPodSifr.Text = resTek.GetStrRob("m-pomsifr")
        '
        'lblSifDok
        '
        lblSifDok.Location = New System.Drawing.Point(5, 50)
        lblSifDok.Size = New System.Drawing.Size(32, 14)
        lblSifDok.Text = resTek.GetStrRob("m-tipdokskr")
        lblSifDok.Font = New System.Drawing.Font(TekProm.fontTekNum, 8)
        '
        'txtSifDok
        '
        txtSifDok.Location = New System.Drawing.Point(39, 50)
        txtSifDok.Size = New System.Drawing.Size(20, 11)
        txtSifDok.Font = New System.Drawing.Font(TekProm.fontTekNum, 8)

        '
        'lblImeDok
        '
        lblImeDok.Location = New System.Drawing.Point(60, 50)
        lblImeDok.Size = New System.Drawing.Size(40, 14)
        lblImeDok.Font = New System.Drawing.Font(TekProm.fontTekNum, 8)
        '
        'lblDatDo
        '
        lblDatDo.Location = New System.Drawing.Point(80, 43)
        lblDatDo.Size = New System.Drawing.Size(48, 16)
        lblDatDo.Text = resTek.GetStrRob("m-datdo")
        lblDatDo.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        '
        'txtDatDo
        '
        txtDatDo.Location = New System.Drawing.Point(130, 43)
        txtDatDo.Size = New System.Drawing.Size(60, 16)

        ' Small read-only-style box to the right of the date, filled at the end of NacrtajEkran
        ' from the web service; TabStop is off so tabbing skips it.
        txtOznDrugObj.Location = New System.Drawing.Point(195, 43)
        txtOznDrugObj.Size = New System.Drawing.Size(15, 15)
        txtOznDrugObj.TabStop = False
        '
        'cmdZemi
        '
        With cmdZemi
            .Location = New System.Drawing.Point(280, 5)
            .Size = New System.Drawing.Size(70, 40)
            .Text = resTek.GetStrRob("cmd-zemimatic")
        End With

        '
        'chFinDok
        '
        chFinDok.Location = New System.Drawing.Point(360, 5)
        chFinDok.Size = New System.Drawing.Size(50, 14)
        chFinDok.Text = resTek.GetStrRob("p-findok")

        '
        'chZemiArt
        '
        chZemiArt.Checked = False
        chZemiArt.Location = New System.Drawing.Point(360, 20)
        chZemiArt.Size = New System.Drawing.Size(60, 14)
        chZemiArt.Text = resTek.GetStrRob("meni-art")
        chZemiArt.Checked = True

        '
        'chZemiKom
        '
        chZemiKom.Location = New System.Drawing.Point(360, 35)
        chZemiKom.Size = New System.Drawing.Size(70, 14)
        chZemiKom.Text = resTek.GetStrRob("meni-komint")
        chZemiKom.Checked = True

        '
        'chZemiPodSifrArt
        '
        chZemiPodSifrArt.Location = New System.Drawing.Point(360, 50)
        chZemiPodSifrArt.Size = New System.Drawing.Size(110, 14)
        chZemiPodSifrArt.Text = resTek.GetStrRob("p-pod_art")

        '
        'chZemiPodSifrKom
        '
        chZemiPodSifrKom.Location = New System.Drawing.Point(360, 65)
        chZemiPodSifrKom.Size = New System.Drawing.Size(117, 14)
        chZemiPodSifrKom.Text = resTek.GetStrRob("p-pod_kom")

        '
        'lblBrDena
        '
        lblBrDena.Location = New System.Drawing.Point(281, 60)
        lblBrDena.Size = New System.Drawing.Size(50, 26)
        lblBrDena.Text = resTek.GetStrRob("p-maticdena")
        lblBrDena.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        '
        'txtBrDena
        '
        txtBrDena.Location = New System.Drawing.Point(332, 60)
        txtBrDena.Size = New System.Drawing.Size(15, 16)
        ' Three characters allow values up to 999 days; the screen starts with 3.
        txtBrDena.MaxLength = 3
        txtBrDena.Text = "3"
        '
        'cmdKraj
        '
        cmdKraj.Location = New System.Drawing.Point(490, 80)
        cmdKraj.Size = New System.Drawing.Size(60, 25)
        cmdKraj.TabIndex = 1
        cmdKraj.Text = resTek.GetStrRob("cmd-kraj")
        '
        'lblStatus
        '
        With lblStatus
            .Location = New System.Drawing.Point(25, 65)
            .Size = New System.Drawing.Size(256, 20)
            ' Shared status line under the buttons; it starts with no text.
            .TextAlign = ContentAlignment.TopCenter
        End With

        '
        'lblGr
        '
        lblGr.Location = New System.Drawing.Point(17, 100)
        ' From here the screen has six rows of the same shape: a caption at x=17, a bar at x=100
        ' that is 320 wide, a short counter label at x=430 and a growing label at x=480, at y =
        ' 100, 116, 132, 148, 164 and 190.
        lblGr.Size = New System.Drawing.Size(80, 12)
        lblGr.Text = resTek.GetStrRob("Grupa") + "/" + resTek.GetStrRob("Podgrupa")

        '
        'stsGr
        '
        stsGr.Cursor = Cursors.Default
        stsGr.Location = New System.Drawing.Point(100, 100)
        stsGr.Size = New System.Drawing.Size(320, 12)
        stsGr.Step = 1
        '
        'lblStsGr
        '
        lblStsGr.Location = New System.Drawing.Point(430, 100)
        lblStsGr.Size = New System.Drawing.Size(40, 12)
        lblStsGr.Text = ""
        '
        'lblTekGr
        '
        lblTekGr.Location = New System.Drawing.Point(480, 100)
        ' AutoSize lets this label grow with whatever item name is written into it later.
        lblTekGr.AutoSize = True
        lblTekGr.Text = ""

        'lblDrZaArt
        lblDrZaArt.Location = New System.Drawing.Point(17, 116)
        lblDrZaArt.Size = New System.Drawing.Size(80, 12)
        lblDrZaArt.Text = resTek.GetStrRob("p-dr_podatArt")
        '
        'stsDrZaArt
        '
        stsDrZaArt.Location = New System.Drawing.Point(100, 116)
        stsDrZaArt.Size = New System.Drawing.Size(320, 12)
        stsDrZaArt.Step = 1
        '
        'lblStsDok
        '
        lblStsDok.Location = New System.Drawing.Point(430, 116)
        lblStsDok.Size = New System.Drawing.Size(40, 16)
        lblStsDok.Text = ""
        '
        'lblTekDok
        '
        lblTekDok.Location = New System.Drawing.Point(480, 116)
        lblTekDok.AutoSize = True
        lblTekDok.Text = ""

        'lblKatArt
        lblKatArt.Location = New System.Drawing.Point(17, 132)
        lblKatArt.Size = New System.Drawing.Size(80, 12)
        lblKatArt.Text = resTek.GetStrRob("meni-art")
        '
        'stsKatArt
        '
        stsKatArt.Location = New System.Drawing.Point(100, 132)
        stsKatArt.Size = New System.Drawing.Size(320, 12)
        stsKatArt.Step = 1
        '
        'lblStsArt
        '
        lblStsArt.Location = New System.Drawing.Point(430, 132)
        lblStsArt.Size = New System.Drawing.Size(40, 12)
        lblStsArt.Text = ""
        '
        'lblTekArt
        '
        lblTekArt.Location = New System.Drawing.Point(480, 132)
        lblTekArt.AutoSize = True
        lblTekArt.Text = ""


        'lblDrZaKom
        lblDrZaKom.Location = New System.Drawing.Point(17, 148)
        lblDrZaKom.Size = New System.Drawing.Size(80, 12)
        lblDrZaKom.Text = resTek.GetStrRob("p-dr_podatKom")

        '
        'stsDrZaKom
        '
        stsDrZaKom.Location = New System.Drawing.Point(100, 148)
        stsDrZaKom.Size = New System.Drawing.Size(320, 12)
        stsDrZaKom.Step = 1
        '
        'lblStsDrZaKom
        '
        lblstsDrZaKom.Location = New System.Drawing.Point(430, 148)
        lblstsDrZaKom.Size = New System.Drawing.Size(40, 16)
        lblstsDrZaKom.Text = ""
        '
        'lblTekRazl

        lblTekRazl.Location = New System.Drawing.Point(480, 148)
        lblTekRazl.AutoSize = True
        lblTekRazl.Text = ""
        '
        'lblKomint
        '
        lblKomint.Location = New System.Drawing.Point(17, 164)
        lblKomint.Size = New System.Drawing.Size(80, 12)
        lblKomint.Text = resTek.GetStrRob("meni-komint")
        '
        'stsKomint
        '
        stsKomint.Cursor = Cursors.Default
        stsKomint.Location = New System.Drawing.Point(100, 164)
        stsKomint.Size = New System.Drawing.Size(320, 12)
        stsKomint.Step = 1
        '
        'lblStsKom
        '
        lblStsKom.Location = New System.Drawing.Point(430, 164)
        lblStsKom.Size = New System.Drawing.Size(40, 12)
        lblStsKom.Text = ""
        '
        'lblTekKom
        '
        lblTekKom.Location = New System.Drawing.Point(480, 164)
        lblTekKom.AutoSize = True
        lblTekKom.Text = ""


        'lblNar
        lblNar.Location = New System.Drawing.Point(17, 190)
        lblNar.Size = New System.Drawing.Size(80, 12)
        lblNar.Text = resTek.GetStrRob("m-dok")
        '
        'stsNar
        '
        stsNar.Location = New System.Drawing.Point(100, 190)
        stsNar.Size = New System.Drawing.Size(320, 12)
        stsNar.Step = 1
        '
        'lblStsNar
        '
        lblStsNar.Location = New System.Drawing.Point(430, 190)
        lblStsNar.Size = New System.Drawing.Size(40, 16)
        lblStsNar.Text = ""
        '
        'lblTekNar
        '
        lblTekNar.Location = New System.Drawing.Point(480, 190)
        lblTekNar.AutoSize = True
        lblTekNar.Text = ""

        '
        'lvwStatus
        '
        lvwStatus = New System.Windows.Forms.ListView()
        cRBr = New System.Windows.Forms.ColumnHeader()
        SifOE = New System.Windows.Forms.ColumnHeader()
        SifDok = New System.Windows.Forms.ColumnHeader()
        BrDok = New System.Windows.Forms.ColumnHeader()
        SifPrima = New System.Windows.Forms.ColumnHeader()
        Status = New System.Windows.Forms.ColumnHeader()
        Opis = New System.Windows.Forms.ColumnHeader()

        lvwStatus.BorderStyle = BorderStyle.FixedSingle
        ' The order in this array sets the order of the columns in the list.
        lvwStatus.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {cRBr, SifOE, SifDok, BrDok, SifPrima, Status, Opis})
        lvwStatus.FullRowSelect = True
        lvwStatus.GridLines = True
        lvwStatus.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lvwStatus.Location = New System.Drawing.Point(17, 245)
        lvwStatus.MultiSelect = False
        lvwStatus.Name = "lvwStatus"
        lvwStatus.Size = New System.Drawing.Size(500, 185)
        lvwStatus.View = System.Windows.Forms.View.Details
        cRBr.Text = "R.Br."
        cRBr.Width = 40
        SifOE.Text = "OE"
        SifOE.Width = 40
        SifDok.Text = "Tip dok."
        SifDok.Width = 60
        BrDok.Text = "Br.dok."
        BrDok.Width = 70
        SifPrima.Text = "Prima"
        SifPrima.Width = 60
        Status.Text = "Sts"
        Status.Width = 40
        Opis.Text = "Opis"
        ' The widths add up to 40+40+60+70+60+40+390 = 700 pixels against a 500-pixel list, so the
        ' list can be scrolled sideways to read Opis.
        Opis.Width = 390

        '
        'PrefDokVoDrFirma
        '
        Me.Size = New System.Drawing.Size(570, 470)
        ' Only controls in this array appear on the form. chSamoOsnPod is added here without being
        ' placed in this method.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {cmdPocni, cmdKraj, cmdZemi, lblStatus, lblStsGr, lblStsKom, _
                                                      lblStsArt, lblStsDok, lblStsNar, lblstsDrZaKom, lblGr, _
                                                      lblKomint, lblKatArt, lblDrZaArt, lblNar, _
                                                      lblDrZaKom, stsGr, stsKomint, stsKatArt, _
                                                      stsDrZaArt, stsNar, stsDrZaKom, _
                                                      lblTekGr, lblTekKom, lblTekArt, lblTekDok, lblTekNar, lblTekRazl, _
                                                      lblDatDo, txtDatDo, lblBrDena, txtBrDena, _
                                                      chPratiDok, chPratiNar, chPratiArt, chPratiKom, chPratiPodSifr, lblSifDok, txtSifDok, _
                                                      lblImeDok, chFinDok, chZemiArt, chZemiKom, chZemiPodSifrArt, chZemiPodSifrKom, chSamoOsnPod, _
                                                      lvwStatus, txtOznDrugObj})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Prenos i prevzemanje podatoci"
        ' Controls with no font of their own take this 10-point form font; the labels set to 8 or
        ' 9 points above keep their own size.
        Me.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)


        ' This runs outside the Try below, so a database error here propagates out of
        ' NacrtajEkran.
        ZemiPostavenost()

        ' Any failure of the web service call is swallowed, so the form still opens and
        ' txtOznDrugObj keeps its previous text.
        Try
            Dim KojObjLok As String = ""
            Dim Ws As New WebRefSrv.wTrgSrv()
            ' KojObjLok is passed as an argument, and whatever it holds after the call is shown in
            ' txtOznDrugObj.
            Ws.OznakaKojObjSum(KojObjLok)
            txtOznDrugObj.Text = KojObjLok
        Catch ex As Exception
        End Try

        ' Focus starts on the first start button.
        Me.ActiveControl = cmdPocni
    End Sub

    ''' <summary>
    ''' Sets the default organisation unit, stores two configuration row counts in form fields and
    ''' decides, for each of three tables, whether its checkbox starts checked or is hidden.
    ''' </summary>
    Private Sub ZemiPostavenost()
        txtSifOE.Text = TekParam.DefOrg

        Dim cmdVo As New SqlClient.SqlCommand("SELECT Count(*) FROM KonfNasObjMatic", cn)
        ' Both Count(*) queries use cn directly and need it to be open already; unlike
        ' OdrZaTabela, these calls are not wrapped in a Try.
        ZapisiKonfObjMatic = Konv.ObjVoInt(cmdVo.ExecuteScalar())

        Dim cmdVo1 As New SqlClient.SqlCommand("SELECT Count(*) FROM KonfDokPrenos", cn)
        ZapisiKonfObj = Konv.ObjVoInt(cmdVo1.ExecuteScalar())

        Dim Vleci As Boolean
        Dim Turni As Boolean
        ' With no rows in KonfDokPrenos, the permission checks are skipped and all three
        ' checkboxes keep their layout defaults: visible and unchecked.
        If ZapisiKonfObj > 0 Then
            ' Turni is passed as OdrZaTabela's Zemi argument, which is set from the @Vleci output,
            ' and Vleci is passed as Prati, which is set from @Turni. So here Turni is True when
            ' the procedure returns "D" in @Vleci.
            If OdrZaTabela("AnFinDok", Turni, Vleci) Then
                If Turni Then
                    chFinDok.Checked = True
                Else
                    ' When the lookup throws, OdrZaTabela returns False, so this whole If is
                    ' skipped and the box stays visible and unchanged, instead of being hidden.
                    chFinDok.Visible = False
                End If
            End If
            If OdrZaTabela("Naracki", Turni, Vleci) Then
                If Vleci Then
                    chPratiNar.Checked = True
                Else
                    chPratiNar.Visible = False
                End If
            End If

            If OdrZaTabela("Dokr", Turni, Vleci) Then
                If Vleci Then
                    chPratiDok.Checked = True
                    ' Sets the date box to two days before the current date, and only when
                    ' outgoing documents are allowed.
                    txtDatDo.Value = DateTime.Today.AddDays(-2)
                Else
                    chPratiDok.Visible = False
                End If
            End If
        End If
    End Sub

    Private Function OdrZaTabela(ByVal ImeTabela As String, ByRef Zemi As Boolean, ByRef Prati As Boolean) As Boolean
        Dim ImaRet As Boolean = True

        Dim Ret As Integer = 0
        Dim cmd As New SqlCommand
        ' Both flags are cleared before the Try, so the caller sees False for both when the
        ' procedure fails.
        Zemi = False
        Prati = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiMozePrenosKonfDrBaza"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", ImeTabela))
                .Parameters.Add(New SqlClient.SqlParameter("@KojObj", TekParam.ImeOvojObj))
                ' Both flags are one-character output parameters. Any value other than "D",
                ' including NULL converted by Konv.ObjVoStr, leaves the matching flag False.
                .Parameters.Add(New SqlClient.SqlParameter("@Vleci", SqlDbType.Char, 1))
                .Parameters("@Vleci").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Turni", SqlDbType.Char, 1))
                .Parameters("@Turni").Direction = ParameterDirection.Output

                ' ExecuteNonQuery fills the output parameters; they are read only after it
                ' returns.
                .ExecuteNonQuery()

                Dim VleciS As String = Konv.ObjVoStr(.Parameters("@Vleci").Value)
                Dim TurniS As String = Konv.ObjVoStr(.Parameters("@Turni").Value)
                If VleciS = "D" Then Zemi = True
                If TurniS = "D" Then Prati = True

            End With

        Catch
            ImaRet = False
        End Try

        Return ImaRet
    End Function


    Private Sub PrefDokVoObj_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Places the form near the top-left of the screen each time it loads.
        Me.Location = New Point(10, 40)
    End Sub

    ''' <summary>
    ''' Runs Raboti in mode "N" on the UI thread. While it runs, PostapkataVoTek is True and this
    ''' button and cmdKraj are disabled, so they cannot be clicked again until it returns.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocni.Click
        PostapkataVoTek = True
        cmdPocni.Enabled = False
        cmdKraj.Enabled = False
        Raboti("N")
        cmdPocni.Enabled = True
        cmdKraj.Enabled = True
        PostapkataVoTek = False
    End Sub

    ''' <summary>
    ''' Same pattern as cmdPocni_Click, but it calls Raboti with "Z" and disables cmdZemi instead of
    ''' cmdPocni.
    ''' </summary>
    Private Sub cmdZemi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZemi.Click
        PostapkataVoTek = True
        cmdZemi.Enabled = False
        cmdKraj.Enabled = False
        Raboti("Z")
        cmdZemi.Enabled = True
        cmdKraj.Enabled = True
        PostapkataVoTek = False
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        Me.Close()
    End Sub


#End Region
End Class
