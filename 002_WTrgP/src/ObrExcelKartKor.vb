' Imports users from an Excel workbook into the user table, assigning each the card type, limit
' and buyer entered on the form. NacrtajEkran builds the option group with the file path, limit,
' buyer code and card type fields. IzvrsiObrabotka checks that the card type, limit and buyer are
' filled before calling ProtrcajZapameti. That routine walks the first worksheet row by row and
' asks ProveriKartica whether each row already exists. Rows that do not exist are saved through
' BazaKartKor, and every outcome is written to TekstPoraki.
Imports Microsoft.Office.Core
Imports EXC = Excel
Imports System.Data.SqlClient

Public Class ObrExcelKartKor
    Inherits ObrOpst

    ''' <summary>
    ''' Shared by both TugaSifra lookups so their validation errors show on this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Default folder shown in the path box, which the browse dialog then opens in.
    ''' </summary>
    Private PatekaZaFajlovi As String = "C:\Kart"

    Private lblArt As New Label
    Private chArt As New OpstCheckBox
    Private lblKalk As New Label
    Private WithEvents chKalk As New OpstCheckBox

    Private dirBrowser As New OpenFileDialog

    Private grboxOpc As New GroupBox
    Private lblPateka As New Label
    Private WithEvents txtPatekaXLS As New OpstTextBox
    Private WithEvents cmdBrowFile As New Button
    Private lblLimit As New Label
    Private WithEvents txtLimit As New NumTextBox("+0")
    Private lblSifKup As New Label
    Private lblImeKup As New Label
    ''' <summary>
    ''' Buyer code lookup, six characters wide, that writes the matching name into lblImeKup.
    ''' </summary>
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)

    Private lblSifra_TipKartKor As New Label
    Private lblIme_TipKartKor As New Label
    Private WithEvents txtSifra_TipKartKor As New TugaSifra("TipKartKor", 4, lblIme_TipKartKor, GreskaProv)

    Dim wSifra_TipKartKor As String = "008"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Lays out the controls in order with the inherited layout helpers, so each DodPole call is
    ''' placed below or beside the one before it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)

        NovBezGroup()
        KonfPrvGoreY = 30
        NovGroup(Me.grboxOpc)

        DodPole("prazen", 22, Me.lblPateka, txtPatekaXLS)
        Me.lblPateka.Text = "File :"
        Me.lblPateka.AutoSize = True
        Me.txtPatekaXLS.Font = New Font(TekProm.fontTekNum, 9)
        txtPatekaXLS.Text = PatekaZaFajlovi
        ' Moves the path box 100 pixels left of where DodPole placed it, leaving room for the long
        ' path.
        txtPatekaXLS.Location = New Point(Me.txtPatekaXLS.Location.X - 100, Me.txtPatekaXLS.Location.Y)

        ' Puts the browse button beside the path field; TabStop is off so tabbing skips from the
        ' path to the limit.
        DodPoleDesnoBezLbl(6, Me.cmdBrowFile, lblPateka, 30)
        With Me.cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        NadoluTek(1)

        DodPole("m-limit", 8, Me.lblLimit, txtLimit)

        DodPoleOpis("m-kupuvac", 6, Me.lblSifKup, txtSifKup, Me.lblImeKup, 30)

        DodPoleOpis("m-tipkor", 4, Me.lblSifra_TipKartKor, txtSifra_TipKartKor, Me.lblIme_TipKartKor, 30)

        ZavrsiGroup(430)

        NadoluTekMe(1)

        NadoluTekMe(1)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)

        DefKontrola()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 400

    End Function

    ''' <summary>
    ''' Clears earlier messages and resets the background, so red means an error in this run only.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        TekstPoraki.Clear()

        TekstPoraki.BackColor = Color.White

        ' The path itself is not checked here, so a bad file surfaces as an exception message from
        ' ProtrcajZapameti.
        If txtSifra_TipKartKor.Text.Trim <> "" AndAlso txtLimit.Text.Trim <> "" AndAlso txtSifKup.Text.Trim <> "" Then
            ProtrcajZapameti(txtPatekaXLS.Text.Trim)
        Else
            TekstPoraki.AppendText("POPOLNETE GI SITE POLINJA !!!")
            TekstPoraki.BackColor = Color.Red
        End If

        DefKontrola()


    End Sub

    ''' <summary>
    ''' Returns focus to the path box after loading and after each run.
    ''' </summary>
    Private Sub DefKontrola()
        Me.ActiveControl = txtPatekaXLS
    End Sub

    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, _
                   ByVal e As System.EventArgs) Handles cmdBrowFile.Click

        With dirBrowser
            .RestoreDirectory = True
            ' Opens in whatever folder is typed in the path box, and the chosen file replaces that
            ' text only on OK.
            .InitialDirectory = txtPatekaXLS.Text
            .FileName = ""
            .Filter = "Excel files (*.xls)|*.xls"


            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                txtPatekaXLS.Text = .FileName
            End If
        End With

    End Sub

    ''' <summary>
    ''' Row 1 is treated as a header. Column 1 holds the number checked for duplicates, columns 2
    ''' and 3 form the name, and column 5 is the user code.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String) As Boolean
        Dim Excel As New EXC.ApplicationClass
        Dim wBroj, wI As Integer
        Dim Rng As EXC.Range, exbook As EXC.Workbook, exsheet As EXC.Worksheet
        wBroj = 0

        Dim wMatBr, wImeKorKlub, wSifraKor As String
        Dim MaxMatBr As Integer = 0
        Dim wRedovi As Integer
        Dim wKolona As Integer
        Dim wKalk As String
        Try
            exbook = Excel.Workbooks.Open(wImeFile)
            exsheet = exbook.Worksheets(1)

            ' Rows.Count is the sheet's full row count, so the loop ends through the blank-row
            ' rule rather than at the last used row.
            wRedovi = exsheet.Rows.Count
            wKolona = exsheet.Columns.Count

            For wI = 2 To wRedovi
                Rng = exsheet.Cells(wI, 1)

                wMatBr = Konv.ObjVoStr(Rng.Value).Trim
                ' Counts consecutive blank column-1 rows. If rows 10 to 15 are empty the counter
                ' reaches 6 at row 15 and the loop stops, while five blanks followed by data reset
                ' it to 0 and reading continues.
                If wMatBr = "" Then
                    MaxMatBr = MaxMatBr + 1
                    If MaxMatBr > 5 Then
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    MaxMatBr = 0
                End If

                Rng = exsheet.Cells(wI, 2)
                wImeKorKlub = Konv.ObjVoStr(Rng.Value).Trim

                Rng = exsheet.Cells(wI, 3)
                wKalk = Konv.ObjVoStr(Rng.Value).Trim

                'SE ZEMA SAMO BROJ NA KARTICA

                Rng = exsheet.Cells(wI, 5)
                wSifraKor = Konv.ObjVoStr(Rng.Value).Trim

                ' Counts rows that were read; it is not shown anywhere.
                wBroj = wBroj + 1


                Dim bazi2 As New BazaKartKor
                Dim PostojiKart As String = ""

                ' A False result means the check threw; the row is then skipped without saving,
                ' and the error is already logged.
                If ProveriKartica(wMatBr.Trim, wSifraKor, PostojiKart) = True Then
                    ' PSM means both the code and the number match an existing user, and PM means
                    ' the number exists under a different code.
                    If PostojiKart.Trim = "PSM" Then
                        TekstPoraki.AppendText("Korisnik so Sifra:" + wSifraKor + " ; i Mat.Br. :" + wMatBr + "..........Veke Postoi!!!" + vbNewLine)
                    ElseIf PostojiKart.Trim = "PM" Then
                        TekstPoraki.AppendText("Korisnik so Mat.Br. :" + wMatBr + "..........Veke Postoi no pod druga Sifra !!!" + vbNewLine)
                    Else
                        With bazi2
                            .Odnovo()
                            ' Clears the object, then loads the record by user code before the
                            ' fields below overwrite it.
                            .Podigni(wSifraKor.Trim, PodigniOpcii.PostoiNepostoi)
                        End With

                        bazi2.Sifra_OE = "1"
                        ' Joins columns 2 and 3 with a space, so "A" and "B" become "A B".
                        bazi2.ImeKor = wImeKorKlub + " " + wKalk
                        bazi2.SMesto = "Skopje"
                        bazi2.LK = wMatBr.Trim
                        bazi2.Aktiven = "D"

                        bazi2.Sifra_TipKartKor = Me.txtSifra_TipKartKor.Text.Trim
                        ' Limit, card type and buyer come from the form, so every row saved in one
                        ' run shares them.
                        bazi2.Nov_limit = Konv.ObjVoDec(Me.txtLimit.Text.Trim)
                        bazi2.Sifra_Kup = Me.txtSifKup.Text.Trim

                        Dim Greska1 As New Greski
                        ' A failed save logs the message from Greski and turns the log red, but
                        ' the remaining rows are still processed.
                        If bazi2.Zacuvaj(Greska1) = True Then
                            TekstPoraki.AppendText("Korisnik : " + wSifraKor + "..........NOV KORISNIK" + vbNewLine)
                        Else
                            TekstPoraki.AppendText("Korisnik : " + wSifraKor + "..........NOV GRESKA !!!! : " + Greska1.Poraka + vbNewLine)
                            TekstPoraki.BackColor = Color.Red
                        End If
                    End If

                    ' Lets the form repaint between rows so the log updates during a long import.
                    Application.DoEvents()
                End If
            Next

            exbook.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            exbook = Nothing
            Excel = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls sp_ProveriMaticen on the shared connection modPrv.cn and returns its code through
    ''' Postoi. The result is True if the call completed and False if it threw.
    ''' </summary>
    Private Function ProveriKartica(ByVal MatBr As String, ByVal Sifra_Kor As String, ByRef Postoi As String) As Boolean


        Dim mComm As New SqlCommand()
        Try

            With mComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProveriMaticen"
                .Connection = modPrv.cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@MatBr", MatBr))
                .Parameters.Add(New SqlParameter("@Sifra_Kor", Sifra_Kor))
                ' Output parameter of up to 10 characters carrying the procedure's status code.
                .Parameters.Add(New SqlParameter("@Postoi", SqlDbType.VarChar, 10))

                With .Parameters("@Postoi")
                    .Direction = ParameterDirection.Output
                    .Value = ""
                End With

                .ExecuteNonQuery()

                ' Convert.ToString turns a DBNull result into an empty string, which the caller
                ' treats as not existing.
                Postoi = Convert.ToString(.Parameters("@Postoi").Value).Trim

            End With
        Catch egreska As Exception
            TekstPoraki.AppendText("GRESKA : " + egreska.Message)
            Return False
        End Try


        Return True

    End Function

End Class
