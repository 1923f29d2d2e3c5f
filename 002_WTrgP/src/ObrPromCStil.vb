' Changes one price level for every article of a style, either to a fixed new price or by a
' percentage of each article's first price with rounding. NacrtajEkran builds the fields and a
' radio button for each price level enabled by the KoiCeniStil parameter, and DrugoLoad titles and
' preselects those buttons. IzvrsiObrabotka checks the input and calls PromCenaStil. PromCenaStil
' loads the style's articles through sp_stil_siteart and passes each row to SmeniCena_1_Art, which
' works out the price, calls sp_Stil_PromCenaArt and appends a line to the message box.
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrPromCStil

    Dim GreskaProv As New ErrorProvider

    Dim lblStilTXT As New Label
    Dim lblImeStilTXT As New Label
    Private WithEvents txtStilTXT As New TugaSifra("StilTXT", 20, lblImeStilTXT, True, Nothing, True)

    Dim lblProcZgol As New Label
    Dim txtProcZgol As New NumTextBox
    Dim lblZaokr As New Label
    Dim lblZaokOpis As New Label
    Dim txtZaokr As New NumTextBox

    Dim lblCena1 As New Label
    Private WithEvents txtCena1 As New NumTextBox

    Private bAltIme2_Opis As String = TekParam.ZemiStr("altime2_opis").Trim()
    Private bStilVlezen As String

    Private bKoiCeniStil As String = TekParam.ZemiStr("KoiCeniStil").Trim()
    Private bDaliCena1 As Boolean = False
    Private bDaliCena2 As Boolean = False
    Private bDaliCena3 As Boolean = False

    Private rdbCena1 As New OpstRadioButton
    Private rdbCena2 As New OpstRadioButton
    Private rdbCena3 As New OpstRadioButton
    Private grpRadio As System.Windows.Forms.GroupBox = New GroupBox

    Sub New(ByVal AktMoznost As String, ByVal wStilVlezen As String)
        MyBase.New("", AktMoznost)
        bStilVlezen = wStilVlezen
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Each digit found anywhere in the parameter enables that level, so "13" enables levels 1
        ' and 3, and other characters are ignored.
        If bKoiCeniStil.IndexOf("1") > -1 Then
            bDaliCena1 = True
        End If

        If bKoiCeniStil.IndexOf("2") > -1 Then
            bDaliCena2 = True
        End If

        If bKoiCeniStil.IndexOf("3") > -1 Then
            bDaliCena3 = True
        End If

    End Sub
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim bDaliGaKazuva As Boolean = True
        Dim bZaokr10 As Integer = TekParam.CeniFixKolku
        Dim bCena1Txt As String

        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        KonfSirinaLevPanel = 600

        NovContainer(pnlLev)


        ' With an empty parameter no radio group is built, and IzvrsiObrabotka keeps its default
        ' of level 1.
        If bKoiCeniStil.Trim <> "" Then

            NovGroupRadio(grpRadio, pnlLev, "prazen")

            If bDaliCena1 = bDaliGaKazuva Then
                DodPoleRadio("prazen", rdbCena1)
            End If
            If bDaliCena2 = bDaliGaKazuva Then
                DodPoleRadio("prazen", rdbCena2)
            End If
            If bDaliCena3 = bDaliGaKazuva Then
                DodPoleRadio("prazen", rdbCena3)
            End If

            ZavrsiGroupRadio(300)
        End If


        NovBezGroup()

        NadoluTekMe(0.7)

        DodPoleOpisMe(EkranOpst.PrefixNeKod + bAltIme2_Opis, 10, lblStilTXT, txtStilTXT, lblImeStilTXT, 5)

        txtStilTXT.Text = bStilVlezen
        txtStilTXT.FontLatinSet()

        NadoluTekMe(1)

        DodPoleMe("novacena", 8, lblCena1, Me.txtCena1)

        NadoluTekMe(1)

        DodPoleMe("m-proczgol", 6, lblProcZgol, Me.txtProcZgol)
        DodPoleOpisMe("m-zaokr", 4, lblZaokr, txtZaokr, lblZaokOpis, 20)

        ' The hint matches SmeniCena_1_Art, where 0, 1 and 2 mean decimal places and larger values
        ' mean rounding to that multiple.
        Me.lblZaokOpis.Text = "0,1-decimali; 10-na desetki; 100; 1000"

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()


    End Sub


    Protected Overrides Sub DrugoLoad()


        ' The message area sits just below the rounding field, where the per-article log lines
        ' appear.
        Me.TekstPoraki.Top = Me.lblZaokr.Top + 30
        Me.TekstPoraki.Width = Me.pnlLev.Width - 10

        Parkiraj()

        Me.rdbCena1.Text = TekParam.CenaNaslov1
        Me.rdbCena2.Text = TekParam.CenaNaslov2
        Me.rdbCena3.Text = TekParam.CenaNaslov3
        ' Level 1 is chosen when it is enabled or when no level is enabled; otherwise the first
        ' enabled of levels 2 and 3 is chosen.
        If bDaliCena1 Or Not (bDaliCena2 Or bDaliCena3) Then
            Me.rdbCena1.Checked = True
        ElseIf bDaliCena2 Then
            Me.rdbCena2.Checked = True
        Else
            Me.rdbCena3.Checked = True
        End If

    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim NovaCena As Decimal = Konv.TxtVoDec(txtCena1.Text)
        Dim Procent As Decimal = Konv.TxtVoDec(txtProcZgol.Text)
        Dim Stil As String = txtStilTXT.Text.Trim
        Dim Zaokr As Integer = Konv.TxtVoInt(txtZaokr.Text)

        ' Stays 1 when there is no radio group.
        Dim bKojaCena As Integer = 1

        If bKoiCeniStil.Trim <> "" Then
            If Me.rdbCena1.Checked Then
                bKojaCena = 1
            ElseIf Me.rdbCena2.Checked Then
                bKojaCena = 2
            ElseIf Me.rdbCena3.Checked Then
                bKojaCena = 3
            End If
        End If

        TekstPoraki.Text = ""

        If Stil = "" Then
            Msg.Kazi("ne-vnesen-stil")
            Return
        End If

        ' Exactly one of percent and new price must be given: percent 0 with price 0 is rejected
        ' here, and a nonzero percent with a positive price is rejected below.
        If Procent = 0 And NovaCena <= 0 Then
            Msg.Kazi("ne-vnesena-cena-ili-proc")
            Return
        End If

        If Procent <> 0 And NovaCena > 0 Then
            Msg.Kazi("ne-vnesena-cena-ili-proc")
            Return
        End If

        ' The style and new price are cleared only when every article was updated.
        If PromCenaStil(Stil, NovaCena, Procent, Zaokr, Me.TekstPoraki, bKojaCena) Then
            BlanPolinja(True)
        End If
        Parkiraj()

    End Sub

    Private Sub Parkiraj()
        ActiveControl = txtStilTXT
    End Sub

    ''' <summary>
    ''' A positive wNovaCena is written unchanged; otherwise the price is wPocCena raised by
    ''' wZgolProc percent, not the current price. For example, 123.40 at 10% gives 135.74, which
    ''' wZaokr 1 rounds to 135.7 and wZaokr 10 rounds to 140 (13.574 rounds to 14, times 10).
    ''' Math.Round rounds midpoints to even by default, so 2.5 becomes 2.
    ''' </summary>
    Private Shared Function SmeniCena_1_Art(ByVal wSifArt As String, ByVal wTekCena As Decimal, ByVal wPocCena As Decimal, ByVal wNovaCena As Decimal, ByVal wZgolProc As Decimal, ByVal wZaokr As Integer, ByVal txtPor As OpstTextBox, ByVal KojaCena As Integer) As Boolean

        Dim cmd As New SqlClient.SqlCommand

        If wNovaCena <= 0 Then
            wNovaCena = wPocCena * (1 + (wZgolProc / 100))

            Select Case wZaokr
                Case 0, 1, 2
                    wNovaCena = Math.Round(wNovaCena, wZaokr)
                Case Else
                    wNovaCena = Math.Round(wNovaCena / wZaokr, 0) * wZaokr

            End Select


        End If

        Try
            With cmd
                .Connection = ModPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Stil_PromCenaArt"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@StaraCena", wTekCena))
                .Parameters.Add(New SqlClient.SqlParameter("@NovaCena", wNovaCena))

                ' The level number is sent as text.
                .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", Konv.ObjVoStr(KojaCena)))

                .ExecuteNonQuery()
            End With


            With txtPor
                ' Each processed article adds one line with its first, current and new price, so
                ' the box builds up a log of the whole run.
                .Text = txtPor.Text + wSifArt + " Prva cena:" + wPocCena.ToString("0.00") + "  Tekovna cena:" + wTekCena.ToString("0.00") + "  Nova cena " + wNovaCena.ToString("0.00") + vbCrLf

            End With

            ' Lets the message box repaint between articles during a long run.
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            MsgBox(ex.Message)
            ' False makes PromCenaStil stop at this article.
            Return False
        End Try

        Return True

    End Function

    Protected Overrides Sub NaknPoPotv()
        Parkiraj()
    End Sub

#Region "Private funkcii"


    Private Sub BlanPolinja(ByVal IArtikal As Boolean)
        Me.txtCena1.Text = ""

        If IArtikal Then
            txtStilTXT.Text = ""
            lblImeStilTXT.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Shared, so it can run without this form. It returns True only when every article of the
    ''' style was updated. It returns False when loading fails, when the style has no articles, or
    ''' at the first article that fails.
    ''' </summary>
    Public Shared Function PromCenaStil(ByVal wStil As String, ByVal wNovaCena As Decimal, ByVal wZgolProc As Decimal, ByVal wZaokr As Integer, ByVal txtPor As OpstTextBox, Optional ByVal bKojaCena As Integer = 1) As Boolean

        Dim dt As New DataTable
        Dim cmdPom As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim VkBroj As Integer
        Dim IBroj As Integer
        Dim IdnaArt As Boolean
        Dim i As Integer
        Dim dtr As DataRow

        Try
            With cmdPom
                .Connection = ModPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_stil_siteart"


                .Parameters.Add(New SqlClient.SqlParameter("@Stil", wStil))



            End With

            da.SelectCommand = cmdPom
            da.Fill(dt)

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try


        If dt Is Nothing Then
            Return False
        End If


        VkBroj = dt.Rows.Count

        ' A style with no articles is reported to the user and counts as a failure, so the fields
        ' are not cleared.
        If VkBroj = 0 Then
            Msg.Kazi("nema-nisto-za-rabota")
            Return False
        End If

        IdnaArt = True

        ' Rows are handled in the order the procedure returns them, and Exit For leaves every
        ' later row unchanged.
        For i = 0 To VkBroj - 1
            dtr = dt.Rows(i)

            If Not SmeniCena_1_Art(Konv.ObjVoStr(dtr("Sifra_Art")), Konv.ObjVoDec(dtr("TekCena")), Konv.ObjVoDec(dtr("PocCena")), wNovaCena, wZgolProc, wZaokr, txtPor, bKojaCena) Then
                IdnaArt = False
                Exit For
            End If
            dtr = Nothing

        Next

        Return IdnaArt


    End Function
#End Region

End Class
