' Composes and sends an e-mail through IBMail.PustiMail, with the recipient typed in or picked
' from customer addresses loaded from the Komint table, or, in "Jalvarex" mode, worked out from a
' range of user codes through a stored procedure. The mode string in KojEMail is read both when
' the fields are laid out and when sending. Attachments live in three parallel stores:
' arlAttachments, which goes to the mailer, the lstAttach list box and the semicolon-joined
' IBMail.FilesAttach string. A caller can preload a report file and subject through the shared
' AttIzvestaj and SubjIzvestaj before load, and NaknPoPotv clears all of this after a send.
Imports System.Data.SqlClient

Public Class PodgEMail

#Region "Definicija na kontrolite"
    ''' <summary>
    ''' Holds the MailAttachment objects and is created on the first attach. Its positions match
    ''' lstAttach item for item, which CistoBrisiAttach relies on when it removes by index.
    ''' </summary>
    Private arlAttachments As ArrayList
    ''' <summary>
    ''' Shared across every instance, so a caller sets it before showing the form. DodajAttIzvestaj
    ''' uses it at load, and BrisiPromenlivi resets it to "" so it is not attached again the next
    ''' time the form opens.
    ''' </summary>
    Public Shared AttIzvestaj As String = ""
    Public Shared SubjIzvestaj As String = ""
    ''' <summary>
    ''' "Jalvarex" switches to user-range recipients, "Izv" closes the form after sending, and any
    ''' other value uses the plain recipient combo box.
    ''' </summary>
    Private sKojEMail As String = ""
    ''' <summary>
    ''' Filled only by txtKor_Validated, and only for a user whose card type is "77". It is used
    ''' when the user range is incomplete.
    ''' </summary>
    Private To_Mail As String = ""

    Private WithEvents AttachMeni As New ContextMenu
    ''' <summary>
    ''' Built by DajPovekjeKorisnici as an empty array, or one entry per row with a valid address.
    ''' </summary>
    Private KoiMejlovi() As IBMail.EMails

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()        'Dovolen poziv za Windows Form Designer
    End Sub

#Region "Nacrtaj ekran for tocna EMAIL maska"
    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "Elektronska po{ta"
    End Function
	
	Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Sredna)
		Me.Controls.Add(cmdAttach)

		NovContainer(pnlLev)
		NovBezGroup()
		NadoluTekMe(0.01)

        DodPoleMe("od", 18, lblFrom, txtFrom)
        ' In "Jalvarex" mode two user-code fields, each with a label for the resolved address,
        ' take the place of the To combo box.
        If sKojEMail = "Jalvarex" Then
            DodPoleOpisMe("p-korisnik", 7, lblKor, txtKor, lblImeKor, 10)
            DodPoleMe("prazen", 1, lblMail, lblMailDod)
            DodPoleOpisMe("p-korisnik", 7, lblKorDo, txtKorDo, lblImeKorDo, 10)
            DodPoleMe("prazen", 1, lblMailDo, lblMailDodDo)
        Else
            DodPoleMe("do", 18, lblTo, cboTo)
        End If
        DodPoleMe("p-kopija_do", 48, lblCC, txtCC)
        DodPoleMe("p-nekopija_do", 48, lblBCC, txtBCC)
        DodPoleMe("p-naslov", 38, lblSubject, txtSubject)
        DodPoleMe("prazen", 38, lblBody, txtBody)
        NadoluTekMe(4)
        DodPoleMe("p-prik_files", 33, lblAttach, lstAttach)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub
#End Region

	Protected Overrides Sub DrugoLoad()

		Me.ActiveControl = txtFrom

		txtBody.Left = lblBody.Left
		txtBody.Height = 150
		txtBody.Width += 180 
		lblBody.SendToBack()

		txtFrom.Font = New Font("Tahoma",9)
		cboTo.Font = New Font("Tahoma",9)
		txtCC.Font = New Font("Tahoma",9)
		txtBCC.Font = New Font("Tahoma",9)
		txtSubject.Font = New Font("Tahoma",9)
		txtBody.Font = New Font("Tahoma",9)

		lstAttach.Font = New Font("Tahoma",9)
		lstAttach.Height = 60
		lstAttach.TabStop = False
        With cmdAttach
            .Text = resTek.GetString("p-prikaci")
            .TabIndex = 102
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            ' The attach button takes the place of cmdDodatni, which is hidden a few lines below.
            .Top = cmdDodatni.Top
            .Left = cmdDodatni.Left
            .Height = 40
            .Width = 80
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With

		cmdDodatni.Visible = False
		grpKadePrikazi.Visible = False
        cmdPrikazi.Text = resTek.GetString("p-isprati")


        ' These labels are widened by 300 and moved under the user-name labels so a full address
        ' fits. The form and the left panel are widened by 340 further down to make room.
        lblMailDod.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Bold)
        lblMailDod.Width += 300
        lblMailDod.Left = lblImeKor.Left
        lblMailDodDo.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Bold)
        lblMailDodDo.Width += 300
        lblMailDodDo.Left = lblImeKorDo.Left

        PopolniMail()
        ' The default sender comes from the MojMail key of EMail.xml, and only when that file
        ' exists; otherwise txtFrom stays empty.
        If System.IO.File.Exists("C:\ib\wtrg\Data\EMail.xml") Then
            txtFrom.Text = Konv.ObjVoStr(UnvFunkcii.ZemiOdXML("C:\ib\wtrg\Data\", "EMail.xml", "MojMail"))
        End If

        Me.Width += 340
        pnlLev.Width += 340
        SrediContMeni()
        ' Runs last because it writes to lstAttach and txtSubject, which must already be set up.
        DodajAttIzvestaj()
    End Sub

	Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.6)
    End Function

	Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtFrom
		BrisiPromenlivi()
        ' In "Izv" mode the form is a one-shot report sender, so it closes once the fields are
        ' cleared.
        If sKojEMail = "Izv" Then
            Me.Close()
        End If
    End Sub

    Private Sub BrisiPromenlivi()
        lstAttach.Items.Clear()
        To_Mail = ""
        lblMailDod.Text = ""
        lblMailDodDo.Text = ""

        AttIzvestaj = ""
        ' arlAttachments is still Nothing if nothing was ever attached.
        If arlAttachments IsNot Nothing Then
            arlAttachments.Clear()
        End If

        IBMail.FilesAttach = ""
    End Sub

#Region "PopolniMail"
    Private Sub PopolniMail()
        Dim KomInMail As SqlCommand = New SqlCommand
        Dim rdKomintMail As SqlDataReader
        Dim sKomintMail As String

        ' The empty first entry lets the combo box start with no recipient chosen.
        cboTo.Items.Add("")
        With KomInMail
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandText = "Select EMail from Komint where EMail<>''"

            rdKomintMail = .ExecuteReader
            While rdKomintMail.Read
                sKomintMail = Konv.ObjVoStr(rdKomintMail.Item("EMail"))
                ' The query already excludes empty strings. This check also drops any value that
                ' converts to an empty string.
                If sKomintMail <> "" Then
                    cboTo.Items.Add(sKomintMail)
                End If
            End While
        End With

        rdKomintMail.Close()
    End Sub
#End Region

#Region " Izvrsi Prikaz"
	Protected Overrides Sub IzvrsiPrikaz()

        Dim bUspeshno As Boolean = True

        If sKojEMail = "Jalvarex" Then
            IBMail.Sifra = txtKor.Text
        End If
        IBMail.Opis = sKojEMail

        If sKojEMail = "Jalvarex" Then
            ' Both user codes must be filled for a bulk send. Otherwise one mail goes to To_Mail,
            ' which stays empty if the lookup did not find a type "77" user.
            If txtKor.Text <> "" AndAlso txtKorDo.Text <> "" Then
                DajPovekjeKorisnici(txtKor.Text, txtKorDo.Text)
                If KoiMejlovi IsNot Nothing Then
                    ' UBound gives the last index. For 3 addresses it is 2, the loop runs from 0
                    ' to 2, and the message reports "od 3". An empty result gives -1, the loop
                    ' does not run, and the message reads "0 od 0".
                    Dim iVkupno As Integer = UBound(KoiMejlovi)
                    Dim iPoprateni As Integer = 0
                    Dim i As Integer
                    Dim bStatus As Boolean
                    For i = 0 To iVkupno
                        bStatus = IBMail.PustiMail(txtFrom.Text.Trim(), KoiMejlovi(i).EMailAdr, txtCC.Text.Trim(), _
                                                   txtBCC.Text.Trim(), txtSubject.Text.Trim(), _
                                                   txtBody.Text.Trim(), arlAttachments, DaNe.Ne)
                        ' bUspeshno is always True, so this counts the sends that succeeded.
                        If bStatus = bUspeshno Then
                            iPoprateni += 1
                        End If
                    Next i

                    MessageBox.Show("E-mail " & Format(iPoprateni, "#0") & " od " & Format(iVkupno + 1, "#0"))
                End If
            Else
                IBMail.PustiMail(txtFrom.Text.Trim(), To_Mail, txtCC.Text.Trim(), _
                                 txtBCC.Text.Trim(), txtSubject.Text.Trim(), _
                                 txtBody.Text.Trim(), arlAttachments, DaNe.Da)
            End If
        Else
            IBMail.PustiMail(txtFrom.Text.Trim(), cboTo.Text.Trim(), txtCC.Text.Trim(), _
                             txtBCC.Text.Trim(), txtSubject.Text.Trim(), _
                             txtBody.Text.Trim(), arlAttachments, DaNe.Da)
        End If
	End Sub
#End Region

    Private Sub cmdAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAttach.Click
        Dim OpenFileDialog1 As New OpenFileDialog()
        Dim str() As String

        With OpenFileDialog1
            .InitialDirectory = "C:\"
            .Filter = "All Files (*.*)|*.*|HTML Files (*.htm;*.html)|*.htm|Microsoft Mail Documents (*.msg)|*.msg|Word Documents (*.doc)|*.doc|Excel Files(*.xl*)|*.xl*|Excel Worksheets (*.xls)|*.xls|Excel Charts (*.xlc)|*.xlc|PowerPoint Presentations (*.ppt)|*.ppt|Text Files (*.txt)|*.txt"

            .FilterIndex = 1
            If .ShowDialog = DialogResult.OK Then
                ' When the list is first created, lstAttach and FilesAttach are cleared along with
                ' it, so the three attachment stores start empty together.
                If IsNothing(arlAttachments) Then
                    arlAttachments = New ArrayList()
                    lstAttach.Items.Clear()
                    IBMail.FilesAttach = ""
                End If
                arlAttachments.Add(New System.Web.Mail.MailAttachment(.FileName))
                
                str = .FileName.Split("\"c)
                Array.Reverse(str)
                lstAttach.Items.Add(.FileName)
                ' Each path is added with a trailing ";", for example "C:\a.txt;C:\b.doc;".
                IBMail.FilesAttach = IBMail.FilesAttach & .FileName.Trim & ";"
            End If
        End With
    End Sub

    Private Sub DodajAttIzvestaj()
        If AttIzvestaj <> "" Then
            If IsNothing(arlAttachments) Then
                arlAttachments = New ArrayList()
                lstAttach.Items.Clear()
                IBMail.FilesAttach = ""
            End If
            arlAttachments.Add(New System.Web.Mail.MailAttachment(AttIzvestaj))
            IBMail.FilesAttach = IBMail.FilesAttach & AttIzvestaj & ";"

            lstAttach.Items.Add(AttIzvestaj)
            ' The subject is replaced only when a report attachment was supplied.
            txtSubject.Text = SubjIzvestaj
        End If
    End Sub

    Private Sub txtSubject_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.Validated
        txtBody.Focus()
    End Sub

    Private Sub txtKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKor.Validated
        Dim bkk As New BazaKartKor
        Dim g As Greski

        lblMailDod.Text = ""
        To_Mail = ""
        ' The address is taken only if the user exists and has card type "77". Clearing first
        ' means an invalid code leaves no address from an earlier entry.
        If bkk.Podigni("1", txtKor.Text, PodigniOpcii.Postoecki, g) = True Then
            If bkk.Sifra_TipKartKor = "77" Then
                lblMailDod.Text = bkk.Email
                To_Mail = bkk.Email.Trim
            End If
        End If
    End Sub

    Private Sub txtKorDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKorDo.Validated
        Dim bkk As New BazaKartKor
        Dim g As Greski

        lblMailDodDo.Text = ""
        If bkk.Podigni("1", txtKorDo.Text, PodigniOpcii.Postoecki, g) = True Then
            If bkk.Sifra_TipKartKor = "77" Then
                lblMailDodDo.Text = bkk.Email
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls sp_PregledKorisnici for the user-code range with unit 1 and card type 77. Only rows
    ''' whose trimmed address passes IBMail.ValidateEmailAddress are kept, and the array grows by
    ''' one entry per accepted row.
    ''' </summary>
    Private Sub DajPovekjeKorisnici(ByVal SifraKorOd As String, ByVal SifraKorDo As String)
        Dim bdEMail As Boolean = True

        Dim uEMail As String = ""
        Dim rEMail As SqlDataReader
        Dim komEMail As SqlCommand = New SqlCommand
        Dim pom As Integer

        With komEMail
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PregledKorisnici"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", SifraKorOd))
            .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", SifraKorDo))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", 1))
            .Parameters.Add(New SqlParameter("@KorSoPromet", "S"))
            .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", 77))
        End With

        rEMail = komEMail.ExecuteReader
        pom = -1
        ' ReDim to -1 gives an empty array rather than Nothing, so IzvrsiPrikaz still enters its
        ' loop branch and reports zero sent.
        ReDim KoiMejlovi(pom)

        While rEMail.Read
            uEMail = Konv.ObjVoStr(rEMail.Item("EMail")).Trim
            If IBMail.ValidateEmailAddress(uEMail) = bdEMail Then
                pom = pom + 1
                ReDim Preserve KoiMejlovi(pom)
                KoiMejlovi(pom).Sifra = Konv.ObjVoStr(rEMail.Item("Sifra_Kor"))
                KoiMejlovi(pom).EMailAdr = Konv.ObjVoStr(rEMail.Item("EMail"))
            End If
        End While
        rEMail.Close()
    End Sub

    Private Sub SrediContMeni()
        With AttachMeni.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("cmd-brisi"), New System.EventHandler(AddressOf CistoBrisiAttach)))
        End With

        lstAttach.ContextMenu = AttachMeni

    End Sub

    ''' <summary>
    ''' SelectedIndex is -1 when nothing is selected, so nothing is removed then. The same index is
    ''' removed from arlAttachments because its order matches the list box.
    ''' </summary>
    Private Sub CistoBrisiAttach(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pom As Integer
        Dim Attach As String

        pom = lstAttach.SelectedIndex
        Attach = Konv.ObjVoStr(lstAttach.SelectedItem)
        If pom > -1 Then
            lstAttach.Items.RemoveAt(pom)
            arlAttachments.RemoveAt(pom)
        End If
    End Sub

    ''' <summary>
    ''' Reads and writes the mode string that drives the layout branch, the recipient logic and the
    ''' close-after-send behaviour.
    ''' </summary>
    Public Property KojEMail() As String
        Get
            KojEMail = sKojEMail
        End Get
        Set(ByVal Value As String)
            sKojEMail = Value
        End Set
    End Property

End Class
