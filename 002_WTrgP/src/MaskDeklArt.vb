' Edits one declaration record held in a BazaDeklArt object: an article code and a label,
' declaration text, packaging category, article name, instructions, a list of label elements, a
' list of customers (code and name), and an optional picture kept as bytes. NacrtajEkran builds
' the layout with the MaskOpst helpers. MojDeklArt_DodeliOdObj copies the object into the controls
' and the two lists, and each text box's Validated handler writes its value back. ProveriStavki
' collects the non-blank list rows into the object. Two flags track whether focus is in a list
' editor, and the picture has its own tab with a context menu.
Imports System.IO

Public Class MaskDeklArt
    Inherits MaskOpst
#Region "Forma"
    ''' <summary>
    ''' One error provider shared by the article code, label and customer code boxes. Its
    ''' ContainerControl is set to the form in NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    Dim grboxKluc As New System.Windows.Forms.GroupBox
    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim grboxKup As New System.Windows.Forms.GroupBox
    Dim grboxOzn As New System.Windows.Forms.GroupBox

#Region "konstrukt"
    ''' <summary>
    ''' The object is stored in MojDeklArt, which is declared WithEvents, so its DodeliOdObj event
    ''' reaches this form. The base constructor receives the same object and the mode string.
    ''' </summary>
    Sub New(ByVal LokObj As BazaDeklArt, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'ova treba da e pred da sredi promenlivata MojObj
        MojDeklArt = LokObj

    End Sub
#End Region 'konstrukt
#Region "Var"

#End Region 'Var
#Region "Nacrtaj"
    'vo Private Sub InitializeComponent() e nacrtana samo forma
    'Da se nema smenlivite, events, sozdadeni obekti, CONST
    'treba da se napravi moduel kade sto ke se deklarira ova
    'Komp 1 2 3 4 5 6 7890 12345 678901234 12345678 901234567890
    'Deklar   Date row1  row2  Lice1    Pozn1     Lice2    Pozn2    
    ' komentarite gore odgovaraat na pred raskazot dolu
    'Probaj se sekoja labela da ima naslov tocno kraj pole sto ja pretstavuva

    'Site da bidat tocni poleto da zavrsuva vo istoto mesto
    'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dnvbgen/html/vbentabstops.asp
    'Se koristat Const, pogolemiot string se spravuva na pocetok

    Dim lblSifra_Art As New System.Windows.Forms.Label
    Dim lblImeArt As New System.Windows.Forms.Label
    Dim lblOzn As New System.Windows.Forms.Label
    Dim lblDeklTekst As New System.Windows.Forms.Label
    Dim lblSifra_KatPak As New System.Windows.Forms.Label
    Dim lblImeKatPak As New System.Windows.Forms.Label
    Dim lblImeArtikl As New System.Windows.Forms.Label
    Dim lblUpatstvo As New System.Windows.Forms.Label
    Dim lblOzn_Elem As New System.Windows.Forms.Label
    Dim lblSifra_Kup As New System.Windows.Forms.Label
    Dim lblOznaki As New System.Windows.Forms.Label
    Dim lblKupuvaci As New System.Windows.Forms.Label
    Dim lblPrazna As New System.Windows.Forms.Label

    ''' <summary>
    ''' Set by the Enter handlers. bGridAktiven is True while the label element editor has focus,
    ''' and bGridAktiven1 while the customer code editor has focus. Both start True, so
    ''' MozePreviewNavig refuses until a plain field has been entered.
    ''' </summary>
    Private bGridAktiven As Boolean = True
    Private bGridAktiven1 As Boolean = True

    ''' <summary>
    ''' lblImeArt is passed here and is also laid out beside this box by DodPoleOpis.
    ''' </summary>
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv, False)
    Private WithEvents txtOzn As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtDeklTekst As New OpstTextMultBox("")
    Private WithEvents txtSifra_KatPak As New TugaSifra("TipKatPakuv", 4, lblImeKatPak, Nothing, True)
    Private WithEvents txtImeArtikl As New StrTextBox(80, "", True, Nothing)
    Private WithEvents txtUpatstvo As New OpstTextMultBox("")
    ''' <summary>
    ''' Column editor for the only column of lstOzn. It is not placed by DodPole but added straight
    ''' to the main tab page.
    ''' </summary>
    Private WithEvents txtOzn_Elem As New OpstTextBox
    Private WithEvents txtImeKup As New OpstTextBox
    ''' <summary>
    ''' Column editor for the customer code. It is given txtImeKup, which is also the editor of the
    ''' name column in lstKup.
    ''' </summary>
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, txtImeKup, GreskaProv, False)
    Private WithEvents lstOzn As NasLstEd
    Private WithEvents lstKup As NasLstEd

#Region "prevod"

#End Region 'prevod


    Protected Overrides Sub NacrtajEkran()
        ' Fonts for the list rows and column headers of both lists.
        Dim fontLst As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fontLstKol As New System.Drawing.Font(TekProm.fontTek, 10)
        Dim fontLstColNum As New System.Drawing.Font(TekProm.fontTekNum, 10)

        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovTabCelAnchorGore(MojTabCel, 530) 'For all

        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)
        KonfPrvGoreY = 5


        NovGroup(grboxKluc)
        DodPoleOpis("p-art", 6, lblSifra_Art, txtSifra_Art, lblImeArt, 30)
        DodPole("m-ozn", 15, lblOzn, txtOzn)
        ZavrsiGroup(700)

        NovGroup(grboxOsn)
        DodPole("m-deklteskt", 39, lblDeklTekst, txtDeklTekst)
        ' DodPole places the declaration text box first, then it is enlarged to a 600 by 120 area.
        ' Instructions get the same treatment further down.
        txtDeklTekst.Height = 120 ' "LISTA"
        txtDeklTekst.Width = 600
        txtDeklTekst.TabStop = True
        txtDeklTekst.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        NadoluTekMe(4)

        DodPoleOpis("m-sifkatpak", 3, lblSifra_KatPak, txtSifra_KatPak, lblImeKatPak, 20)

        DodPole("m-imeart", 53, lblImeArtikl, txtImeArtikl)
        txtImeArtikl.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)

        DodPole("m-upatstvo", 39, lblUpatstvo, txtUpatstvo)
        txtUpatstvo.Height = 120 ' "LISTA"
        txtUpatstvo.Width = 600
        txtUpatstvo.TabStop = True
        txtUpatstvo.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        NadoluTekMe(4)

        ZavrsiGroup(1000)


#Region "Lista"
        'Ozn_Elem(0)... Will be put in lstOzn, the same for lstKup

        NovBezGroup()

        DodPoleMe("m-sodrzozn", 25, lblOznaki, lblPrazna)
        DodPoleMeDesno("m-sodrzkup", 25, lblKupuvaci, lblPrazna)
        ' lblPrazna only fills the control slot of the two heading rows, and zero width keeps it
        ' from showing.
        lblPrazna.Width = 0

        ' Placed 210 pixels below the top of the instructions box, which is 120 high, so the lists
        ' sit under it. lstOzn is 110 wide with one column 100 wide.
        lstOzn = New NasLstEd("prazen", lblOznaki.Left + 170, txtUpatstvo.Top + 210, 110, 100, Nothing, True, fontLst, fontLstKol)
        With lstOzn
            .PocniCrtanje()
            .DodajKolona("ozn", modPrv.resTek.GetString("m-ozn"), txtOzn_Elem, 100, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            ' Called once, while lstOzn is being drawn and before Pocni. It hooks Enter on the
            ' plain fields and on the list editors, so the grid flags follow focus.
            DodajHandleri()

            .Pocni()
        End With

        ' The column editors become children of the same tab page as their list.
        MojTabOsnPod.Controls.AddRange(New System.Windows.Forms.Control() {lstOzn, txtOzn_Elem})
        ' The customer heading is moved 160 right of lstOzn, and lstKup is then placed 170 right
        ' of that heading.
        lblKupuvaci.Left = lstOzn.Left + 160

        ' Width 410 fits the code column of 100 plus the name column of 300.
        lstKup = New NasLstEd("prazen", lblKupuvaci.Left + 170, txtUpatstvo.Top + 210, 410, 100, Nothing, True, fontLst, fontLstKol)
        With lstKup
            .PocniCrtanje()
            .DodajKolona("sifkup", modPrv.resTek.GetString("m-sifkup"), txtSifra_Kup, 100, False, Nothing)
            .DodajKolona("imekup", modPrv.resTek.GetString("m-imekup"), txtImeKup, 300, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()

            .Pocni()
        End With

        MojTabOsnPod.Controls.AddRange(New System.Windows.Forms.Control() {lstKup, txtSifra_Kup, txtImeKup})

        ZavrsiNovBezGroup()


        ' The second tab holds only the picture box, set up by NacrtajSlika.
        NovTabEden("p-slika", MojTabSlika, MojTabCel)
        NovContainer(MojTabSlika)

        NacrtajSlika()
#End Region 'Lista

        txtSifra_Art.DelOdKluc = True
        txtOzn.DelOdKluc = True

    End Sub

#Region "Dodavaj hendleri"
    Private Sub DodajHandleri()

        'Podeseno grid ne piskori vo pole od listi
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter
        AddHandler txtOzn.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_KatPak.Enter, AddressOf Pole_Enter
        AddHandler txtImeArtikl.Enter, AddressOf Pole_Enter
        AddHandler txtUpatstvo.Enter, AddressOf Pole_Enter

        ' Only the code editor of lstKup sets bGridAktiven1. Entering txtImeKup changes neither
        ' flag.
        AddHandler txtOzn_Elem.Enter, AddressOf Pole_Enter1

        AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter2

    End Sub

    ''' <summary>
    ''' For a plain field both flags are cleared, so MozePreviewNavig returns True.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven1 = False
    End Sub
  
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven1 = False
    End Sub

    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven1 = True
    End Sub

#End Region 'Dodavaj hendleri
#End Region 'Nacrtaj

#Region "Funckii"

    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the article code. The width becomes 1100 although OpstiPodatociForma was
        ' given 550, and the picture context menu is filled here.
        Me.ActiveControl = txtSifra_Art
        Me.Width = 1100


        SrediDesnoMeniSlika()

    End Sub
    ''' <summary>
    ''' Fixed height reported to the base form.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 640
    End Function

#End Region 'Funckii
 
#Region "Akcii"

    ''' <summary>
    ''' Starts a new record. The picture box is cleared, the object is reset with Odnovo, and the
    ''' controls are refilled by calling the DodeliOdObj handler directly.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        pboxSlika.Image = Nothing
        MojDeklArt.Odnovo()

        MojDeklArt_DodeliOdObj()

        MojTabOsnPod.Select()
        ActiveControl = txtSifra_Art

    End Sub
    Private Sub TxtOzn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOzn.KeyDown

        ' F12 opens the frmMatic picker for the current article code and puts the chosen value
        ' into the label box.
        If e.KeyCode = Keys.F12 Then
            Dim mtc As New frmMatic("DEKLART", txtSifra_Art.Text, "S") 'artikli
            mtc.ShowDialog()

            Dim StrOdbrano As String = mtc.Odbrano
            If StrOdbrano <> "" Then
                ' Only the first word of the chosen line is kept, so "AB12 text" becomes "AB12".
                ' If the space is at position 0 the string is not split and only Trim applies.
                Dim poz As Integer = StrOdbrano.IndexOf(" ")
                If poz > 0 Then
                    StrOdbrano = StrOdbrano.Split(" "c)(0)
                End If

                txtOzn.Text = StrOdbrano.Trim
                ' Enter is sent as if typed, so the box handles the picked value like normal
                ' input.
                SendKeys.Send(Microsoft.VisualBasic.ChrW(Keys.Enter))

            End If
        End If

    End Sub

    ''' <summary>
    ''' The same picker as TxtOzn_KeyDown, but it fills the editor of the label element list.
    ''' </summary>
    Private Sub TxtOzn_Elem_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOzn_Elem.KeyDown

        If e.KeyCode = Keys.F12 Then
            Dim mtc As New frmMatic("DEKLART", txtSifra_Art.Text, "S") 'artikli
            mtc.ShowDialog()

            Dim StrOdbrano As String = mtc.Odbrano
            If StrOdbrano <> "" Then
                Dim poz As Integer = StrOdbrano.IndexOf(" ")
                If poz > 0 Then
                    StrOdbrano = StrOdbrano.Split(" "c)(0)
                End If

                txtOzn_Elem.Text = StrOdbrano.Trim
                SendKeys.Send(Microsoft.VisualBasic.ChrW(Keys.Enter))

            End If
        End If

    End Sub


#Region "Dodeli"

    ''' <summary>
    ''' Bound record. Its DodeliOdObj event refreshes every control on the form.
    ''' </summary>
    Private WithEvents MojDeklArt As BazaDeklArt
    ''' <summary>
    ''' Copies each scalar field to its control, then copies the two arrays into the form's own
    ''' Ozn_Elem and StavkiKup. Each copy takes UBound + 1 elements, so an upper bound of 2 copies
    ''' three. The lists are then rebuilt from those copies.
    ''' </summary>
    Private Sub MojDeklArt_DodeliOdObj() Handles MojDeklArt.DodeliOdObj
        'Sito sto sakas od objektot da go dodeli na kontrolite
        Dim LokUbOzn As Integer
        Dim LokUbKup As Integer
        With MojDeklArt
            txtSifra_Art.Text = Convert.ToString(.Sifra_Art)
            txtOzn.Text = Convert.ToString(.Ozn)

            txtDeklTekst.Text = Convert.ToString(.DeklTekst)
            txtSifra_KatPak.Text = Convert.ToString(.Sifra_KatPak)
            txtImeArtikl.Text = Convert.ToString(.ImeArt)

            txtUpatstvo.Text = Convert.ToString(.Upatstvo)

            LokUbOzn = UBound(.Ozn_Elem)
            ReDim Ozn_Elem(LokUbOzn)
            Array.Copy(.Ozn_Elem, Ozn_Elem, LokUbOzn + 1)


            LokUbKup = UBound(.StavkiKup)
            ReDim StavkiKup(LokUbKup)
            Array.Copy(.StavkiKup, StavkiKup, LokUbKup + 1)

        End With

        Dim StrStavka() As String
        Dim StrStavki() As String

#Region "PopuniLsta"
        ' Each list is cleared and refilled with one row per array element, followed by one empty
        ' row for new input.
        lstOzn.PocniCrtanje()
        lstOzn.BrisiLista()
        For i As Integer = 0 To LokUbOzn
            ReDim StrStavka(0)
            StrStavka(0) = Ozn_Elem(i)
            StrStavki = StrStavka
            lstOzn.DodajRedica(StrStavki)
        Next i
        lstOzn.DodajRedica()
        lstOzn.ZavrsiCrtanjeBezFokus()
        lstOzn.PocniBezFokus()

        lstKup.PocniCrtanje()
        lstKup.BrisiLista()
        For i As Integer = 0 To LokUbKup
            ReDim StrStavka(1)
            StrStavka(0) = StavkiKup(i).Sifra_Kup
            StrStavka(1) = StavkiKup(i).ImeKup

            StrStavki = StrStavka
            lstKup.DodajRedica(StrStavki)
        Next i
        lstKup.DodajRedica()
        lstKup.ZavrsiCrtanjeBezFokus()
        lstKup.PocniBezFokus()

#End Region 'PopuniLsta

        ' Shows the picture from the object's bytes, or clears the box when there are none.
        PodigniSlika()

    End Sub 'MojDeklArt_DodeliOdObj
#End Region 'Dodeli

    ''' <summary>
    ''' The outcome is whatever ProveriStavki returns, and ProveriStavki always returns True after
    ''' pushing the list contents into the object.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim LokFunkOK As Boolean

        LokFunkOK = ProveriStavki()
        Return LokFunkOK

    End Function

    ''' <summary>
    ''' Form-side copies of the two list arrays. MojDeklArt_DodeliOdObj fills them and ProveriStavki
    ''' rebuilds them before assigning them to the object.
    ''' </summary>
    Dim Ozn_Elem() As String
    Dim StavkiKup() As BazaDeklArt.StaKup

    ''' <summary>
    ''' Rebuilds both arrays from the list rows, read with 1-based indices i + 1, and skips rows
    ''' whose first column is blank after Trim. For example, rows "A", "" and "B" give ReDim
    ''' Ozn_Elem(3); br ends at 1, and ReDim Preserve Ozn_Elem(1) leaves {"A", "B"}. If every row is
    ''' blank, br stays -1 and the array becomes empty. With zero rows, the arrays from the last
    ''' DodeliOdObj are kept.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim br As Integer
        Dim LokBrOzn As Integer
        Dim LokBrKup As Integer
        Dim LokPole As String

        LokBrOzn = lstOzn.BrojNaRedici
        LokBrKup = lstKup.BrojNaRedici

        If LokBrOzn > 0 Then
            ReDim Ozn_Elem(LokBrOzn)
            br = -1
            For i = 0 To LokBrOzn - 1
                LokPole = lstOzn.Pole("ozn", i + 1).Trim
                If LokPole <> "" Then
                    br = br + 1
                    Ozn_Elem(br) = LokPole
                End If
            Next i
            ReDim Preserve Ozn_Elem(br)
        End If

        If LokBrKup > 0 Then
            ReDim StavkiKup(LokBrKup)
            br = -1
            For i = 0 To LokBrKup - 1
                LokPole = lstKup.Pole("sifkup", i + 1).Trim
                If LokPole <> "" Then
                    br = br + 1
                    StavkiKup(br).Sifra_Kup = LokPole

                    ' The name is taken from the same row only when its code is non-blank. A row
                    ' with a name but no code is dropped.
                    StavkiKup(br).ImeKup = lstKup.Pole("imekup", i + 1).Trim
                End If
            Next i
            ReDim Preserve StavkiKup(br)
        End If

        MojDeklArt.Ozn_Elem = Ozn_Elem
        MojDeklArt.StavkiKup = StavkiKup

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is allowed only while focus was last entered on a plain field, not on
        ' a list editor.
        If bGridAktiven OrElse bGridAktiven1 Then Return False
        Return True
    End Function

    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojDeklArt.Sifra_Art = txtSifra_Art.Text
    End Sub

    Private Sub txtOzn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOzn.Validated
        ' The label is trimmed and upper-cased both on screen and in the object.
        txtOzn.Text = txtOzn.Text.Trim.ToUpper
        MojDeklArt.Ozn = txtOzn.Text.Trim
    End Sub

    Private Sub txtDeklTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeklTekst.Validated
        MojDeklArt.DeklTekst = txtDeklTekst.Text
    End Sub

    Private Sub txtSifra_KatPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_KatPak.Validated
        MojDeklArt.Sifra_KatPak = txtSifra_KatPak.Text
    End Sub

    Private Sub txtImeArtikl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeArtikl.Validated
        MojDeklArt.ImeArt = txtImeArtikl.Text.Trim
    End Sub

    Private Sub txtUpatstvo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUpatstvo.Validated
        MojDeklArt.Upatstvo = txtUpatstvo.Text
    End Sub

#Region "Slika"

    ''' <summary>
    ''' Clears both the shown image and the bytes on the object, so the record saves without a
    ''' picture.
    ''' </summary>
    Private Sub CistoBrisiSlika(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pboxSlika.Image = Nothing
        MojDeklArt.Slika = Nothing
    End Sub
    
    ''' <summary>
    ''' Lets the user pick an image file and reads the whole file into a byte array sized by its
    ''' length. The image is shown first, and the bytes are stored on the object only afterwards. A
    ''' file that Image.FromStream rejects therefore leaves MojDeklArt.Slika unchanged. A length
    ''' above Integer.MaxValue makes Convert.ToInt32 throw, which the general handler reports.
    ''' </summary>
    Private Sub CistoZemiSlika(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ImgDialog As New OpenFileDialog

        Try
            'Set the Filter to control which file types to select
            ImgDialog.Filter = "Image Files(*.jpg, *.jpeg, *.bmp, *.gif, *.png, *.ico)|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico|All files (*.*)|*.*"
        Catch exe As ArgumentException
            'Handle error
            MsgBox("Argument exception: " & vbCrLf & exe.Message, MsgBoxStyle.Critical)
        End Try

        If ImgDialog.ShowDialog = DialogResult.OK Then
            Dim strFile As String = ImgDialog.FileName.Trim
            If Not System.IO.File.Exists(strFile) Then
                MsgBox("Datotekata ne postoi", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Try
                Using fsNewFile As New FileStream(strFile, FileMode.Open, FileAccess.Read)
                Dim fiInfo As FileInfo
                fiInfo = New FileInfo(strFile)

                Dim lngLen As Long = fiInfo.Length
                Dim intFLen As Integer = Convert.ToInt32(lngLen)
                Dim bytImg(intFLen - 1) As Byte
                fsNewFile.Read(bytImg, 0, intFLen)
                pboxSlika.Image = Image.FromStream(New MemoryStream(bytImg))
                fsNewFile.Close()

                MojDeklArt.Slika = bytImg
                End Using

            Catch exe As IOException
                MsgBox("IOException" & vbCrLf & exe.Message, MsgBoxStyle.Exclamation)
            Catch ex As Exception
                'Handle error
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub

    Private Sub PodigniSlika()

        Try
            ' A Nothing value means there is no picture. Otherwise the bytes are decoded. A decode
            ' failure is reported, and the box keeps whatever it showed before.
            If MojDeklArt.Slika Is Nothing Then
                pboxSlika.Image = Nothing
                Exit Sub
            End If

            Dim ms As MemoryStream = New MemoryStream(MojDeklArt.Slika)
            pboxSlika.Image = Image.FromStream(ms)

        Catch ex As IOException
            MsgBox("IOException" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        Catch ex As Exception
            'Handle error
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

#Region "Slika Elemeti za kontrola"
    Private WithEvents pboxSlika As New System.Windows.Forms.PictureBox
    Private WithEvents DesnoMeniSlika As New System.Windows.Forms.ContextMenu

#End Region 'Slika Elemeti za kontrola

#Region "Slika Specialni komponenti"
    Private WithEvents MojTabSlika As New OpstEdenTabPage("")
    Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
#End Region 'Slika Specialni komponenti

    ''' <summary>
    ''' Four context menu items: load, delete, enlarge and shrink. The menu is attached to the
    ''' picture box. A left click also opens the file picker through pboxSlika_MouseDown.
    ''' </summary>
    Private Sub SrediDesnoMeniSlika()

        With Me.DesnoMeniSlika.MenuItems
            Dim DesnoMeniZemiSlika As New MenuItem("Stavi slika", New EventHandler(AddressOf CistoZemiSlika))
            Dim DesnoMeniBrisiSlika As New MenuItem("Brisi slika", New EventHandler(AddressOf CistoBrisiSlika))
            Dim DesnoMeniZgolemiSlika As New MenuItem("Zgolemi", New EventHandler(AddressOf ZgolemiSlika))
            Dim DesnoMeniNamaliSlika As New MenuItem("Namali", New EventHandler(AddressOf NamaliSlika))

            .Add(DesnoMeniZemiSlika)
            .Add(DesnoMeniBrisiSlika)

            .Add(DesnoMeniZgolemiSlika)
            .Add(DesnoMeniNamaliSlika)

        End With  'Me.DesnoMeniSlika.MenuItems
        pboxSlika.ContextMenu = Me.DesnoMeniSlika

    End Sub
    Private Sub pboxSlika_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pboxSlika.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            CistoZemiSlika(Nothing, Nothing)
        End If

    End Sub 'pboxSlika_MouseDown
    Private Sub ZgolemiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        LokSlikaGolema()
    End Sub

    Private Sub NamaliSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        LokSlikaMala()
    End Sub

    Private Sub LokSlikaMala()

        With pboxSlika
            ' Small mode is 200 by 120 at the top of the tab. Large mode in LokSlikaGolema is 340
            ' by 200, starting 270 down.
            .Location = New System.Drawing.Point(15, 20)
            .Size = New System.Drawing.Size(200, 120)
            .BringToFront()
        End With

    End Sub
    Private Sub LokSlikaGolema()

        With pboxSlika
            .Location = New System.Drawing.Point(15, 270)
            .Size = New System.Drawing.Size(340, 200)
            .BringToFront()
        End With

    End Sub

    ''' <summary>
    ''' The picture starts in small mode and is stretched to fill the box, whatever its own size.
    ''' </summary>
    Private Sub NacrtajSlika()

        MojTabSlika.Controls.Add(pboxSlika)
        With pboxSlika
            LokSlikaMala()
            .BorderStyle = BorderStyle.FixedSingle
            .SizeMode = PictureBoxSizeMode.StretchImage
            .TabStop = False
            .BackColor = Color.Gray
        End With

    End Sub
#End Region 'Slika


#End Region 'Akcii

#End Region 'Forma

End Class 'MaskDeklArt
