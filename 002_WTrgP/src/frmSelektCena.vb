' Shows price rows from a supplied DataTable and returns one of two kinds of choice. Accepting a
' grid row or clicking btnOdberi stores that row's ID in OdbranCenId. The two other buttons store
' "R" or "A" in RedAkc and leave OdbranCenId empty. The constructor positions the window, and
' PopolniOdTabela names the columns, fills the grid through PopolniOdDobienCmd, sizes the window
' and then lays out the buttons. Escape closes the form with both properties still empty, so the
' caller tells the outcomes apart by checking which one is non-empty.
Imports System.Data.SqlClient

Public Class frmSelektCena

    Public Sub New(ByVal tblPrik As DataTable)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
        PopolniOdTabela(tblPrik)

    End Sub

    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 300
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Shared across instances of this form only, and separate from the counter in
    ''' frmSelektBrMarkica.
    ''' </summary>
    Private Shared KojPoRed As Integer = 0
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Private Shared KonfOffSlednaFormaX As Integer = 40
    Private Shared KonfOffSlednaFormaY As Integer = 40
    Private Shared KonfOffSlednaFormaXMin As Integer = 5
    Private Shared KonfOffSlednaFormaYMin As Integer = 5
    Private Shared KonfMaxSledniFormiNadolu As Integer = 5
    Private Shared KonfMaxSledniFormi As Integer = 10

    ''' <summary>
    ''' Only one of these two is set before the form closes, and Escape sets neither.
    ''' </summary>
    Private sOdbranCenId As String = ""
    Private sRedAkc As String = ""

    Private sPolinja() As String
    Private sImeNsl() As String
    Private sVred() As String

    Private Sub NacrtajEkran()
        KeyPreview = True

        NajdiLocation()
        Size = New Size(450, 450)
        Text = ""
        GreskaProv.ContainerControl = Me

    End Sub

    Private Sub PopolniOdTabela(ByVal tblPrik As DataTable)

        lsvMatic = New WTrgP.NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 800, VisinaGrid, Nothing, _
                                        False, New Font(fontTekLat, 11), New Font(fontTekLat, 11))
        lsvMatic.TabIndex = 0
        With lsvMatic
            .GridLines = True
        End With

        Dim selCmd As SqlClient.SqlDataReader
        Dim KrajPolinja As Integer

        Try
            KrajPolinja = 7

            ' Eight entries, indices 0 to 7, and every one is used by the columns and row values.
            ReDim Preserve sPolinja(KrajPolinja)
            ReDim Preserve sImeNsl(KrajPolinja)

            ' sPolinja(0) is also the key CistoOdberi reads back from the selected row.
            sPolinja(0) = "SmCenArtProdId"
            sImeNsl(0) = "ID"
            sPolinja(1) = "Vazi_Od"
            sImeNsl(1) = resTek.GetStrRob("vazi-od")
            sPolinja(2) = "Vazi_Do"
            sImeNsl(2) = resTek.GetStrRob("vazi-do")
            sPolinja(3) = "CenaProd"
            sImeNsl(3) = resTek.GetStrRob("p-prod_cena")
            sPolinja(4) = "TipRedAkc"
            sImeNsl(4) = resTek.GetStrRob("krt-redakc")
            sPolinja(5) = "SmCenArtProdAktiven"
            sImeNsl(5) = resTek.GetStrRob("m-aktiven")
            sPolinja(6) = "SmCenArtProdGrupenID"
            sImeNsl(6) = resTek.GetStrRob("krt-id-grupen-cen")
            sPolinja(7) = "OpisCenArtProd"
            sImeNsl(7) = resTek.GetStrRob("krt-ime-grupen-cen")

            PopolniOdDobienCmd(tblPrik)

            Me.Controls.Add(lsvMatic)
            Me.Controls.Add(txtIdCena)
            Me.Controls.Add(txtVaziOd)
            Me.Controls.Add(txtVaziDo)
            Me.Controls.Add(txtCena)
            Me.Controls.Add(txtRedAkc)
            Me.Controls.Add(txtAktiven)
            Me.Controls.Add(txtGrupenID)
            Me.Controls.Add(txtGrupenOpis)
            lsvMatic.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            ' For example, if SirinaPoKoloni returns 770 (the column widths
            ' 80+100+100+150+70+70+70+130), the form becomes 770+10+40 = 820 wide.
            Me.Width = lsvMatic.SirinaPoKoloni + XOffPocetokGrid + XOffDesnoPoGrid
            ' Must run after the grid is placed, because the buttons are positioned from
            ' lsvMatic's Left, Top and Height.
            NacrtajKopcinja()
            ' Focus starts on the price text box rather than the first column.
            Me.ActiveControl = txtCena

        Catch exc As Exception
            MessageBox.Show(exc.GetBaseException.ToString & " " & exc.Message)

            If selCmd IsNot Nothing AndAlso Not selCmd.IsClosed Then selCmd.Close()
        End Try

    End Sub

    Private Sub NacrtajKopcinja()
        Dim offx As Integer = 40
        With btnOdberi
            ' With the grid at (10,10) and height 300, this button sits at (50,320). The next two
            ' follow at x = 50+200+40 = 290 and x = 530, all on the same row.
            .Location = New Point(lsvMatic.Left + offx, lsvMatic.Top + lsvMatic.Height + 10)
            .Font = New Font(fontTekNum, 11)
            .Size = New Size(200, 50)
            .Text = resTek.GetStrRob("izmena-odbran-cenovnik")
            ' TabStop is False on every button, so Tab stays within the grid and its text boxes.
            .TabStop = False
            ' Anchored only to the bottom, so the buttons keep their distance from the bottom edge
            ' when the form is resized.
            .Anchor = AnchorStyles.Bottom
        End With
        Me.Controls.Add(btnOdberi)

        With btnNovRedoven
            .Location = New Point(btnOdberi.Left + btnOdberi.Width + offx, btnOdberi.Top)
            .Font = btnOdberi.Font
            .Size = btnOdberi.Size
            .Text = resTek.GetStrRob("nov-red-cenovnik")
            .TabStop = False
            .Anchor = AnchorStyles.Bottom
        End With
        Me.Controls.Add(btnNovRedoven)

        With btnNovAkciski
            .Location = New Point(btnNovRedoven.Left + btnNovRedoven.Width + offx, btnOdberi.Top)
            .Font = btnOdberi.Font
            .Size = btnOdberi.Size
            .Text = resTek.GetStrRob("nov-akc-cenovnik")
            .TabStop = False
            .Anchor = AnchorStyles.Bottom
        End With
        Me.Controls.Add(btnNovAkciski)

    End Sub

    Private Sub PopolniOdDobienCmd(ByVal tblPrik As DataTable)

        Dim KrajImeNsl As Integer = UBound(sImeNsl)
        Dim ima As Boolean = False
        Dim brRedici As Integer
        Dim dDat As Date
        Dim zapis As DataRow
        Dim j As Integer

        With lsvMatic

            .PocniCrtanje()

            .DodajKolona(sPolinja(0), sImeNsl(0), txtIdCena, 80, False, Nothing)
            .DodajKolona(sPolinja(1), sImeNsl(1), txtVaziOd, 100, False, Nothing)
            .DodajKolona(sPolinja(2), sImeNsl(2), txtVaziDo, 100, False, Nothing)
            .DodajKolona(sPolinja(3), sImeNsl(3), txtCena, 150, False, Nothing)
            .DodajKolona(sPolinja(4), sImeNsl(4), txtRedAkc, 70, False, Nothing)
            .DodajKolona(sPolinja(5), sImeNsl(5), txtAktiven, 70, False, Nothing)
            .DodajKolona(sPolinja(6), sImeNsl(6), txtGrupenID, 70, False, Nothing)
            .DodajKolona(sPolinja(7), sImeNsl(7), txtGrupenOpis, 130, False, Nothing)

        End With

        ima = False
        ' Sized from sImeNsl, so it holds exactly one slot per column (0 to 7).
        ReDim sVred(UBound(sImeNsl))

        brRedici = tblPrik.Rows.Count
        ' An empty table skips the loop, and the grid is still finished with headers only.
        For j = 0 To brRedici - 1 Step 1

            ima = True
            zapis = tblPrik.Rows(j)

            sVred(0) = ObjVoStr(zapis("SmCenArtProdID")).Trim
            dDat = ObjVoDate(zapis("Vazi_Od"))
            ' Both dates pass through ObjVoDate and are shown in the current culture's short date
            ' format.
            sVred(1) = CType(dDat, Date).ToShortDateString
            dDat = ObjVoDate(zapis("Vazi_Do"))
            sVred(2) = CType(dDat, Date).ToShortDateString
            sVred(3) = ObjVoStr(zapis("CenaProd")).Trim
            sVred(4) = ObjVoStr(zapis("TipRedAkc")).Trim
            sVred(5) = ObjVoStr(zapis("SmCenArtProdAktiven")).Trim
            sVred(6) = ObjVoStr(zapis("SmCenArtProdGrupenID")).Trim
            sVred(7) = ObjVoStr(zapis("OpisCenArtProd")).Trim

            zapis = Nothing

            lsvMatic.DodajRedica(sVred)
        Next

        lsvMatic.ZavrsiCrtanje()
        lsvMatic.Pocni()

    End Sub

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno
        ' Accepting a row has the same effect as clicking btnOdberi.
        CistoOdberi()
    End Sub

    Public ReadOnly Property OdbranCenId() As String
        Get
            Return sOdbranCenId
        End Get
    End Property

    Public ReadOnly Property RedAkc() As String
        Get
            Return sRedAkc
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    Private Sub NajdiLocation()

        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If
        Dim offx As Integer = (KojPoRed - 1) * KonfOffSlednaFormaX
        Dim offy As Integer = ((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY

        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(KonfPocX + offx, KonfPocY + offy)

    End Sub

    Private Sub CistoOdberi()
        ' Takes the ID from the current grid row through its field name. sRedAkc stays empty,
        ' which marks this as a choice of an existing row.
        sOdbranCenId = Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim
        Close()
    End Sub

    Private Sub btnOdberi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOdberi.Click
        CistoOdberi()
    End Sub

    Private Sub btnNovRedoven_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNovRedoven.Click
        ' OdbranCenId stays empty here, so the caller sees only RedAkc = "R".
        sRedAkc = "R"
        Close()
    End Sub

    Private Sub btnNovAkciski_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNovAkciski.Click
        ' Same as btnNovRedoven, but it marks the choice with "A".
        sRedAkc = "A"
        Close()
    End Sub

End Class
