''' <summary>
''' Changes a fixed price level by a percentage for one article, for one subgroup, or for all
''' articles when the DA/NE field says DA, which first asks the user to confirm. NacrtajEkran shows
''' a radio button only for price levels that have a title, and DrugoLoad selects level 1 when it
''' has a title or when no level has one. IzvrsiObrabotka requires a rounding value from 0 to 4 and
''' a percentage that is nonzero and above -100. It then passes the article and subgroup codes, or
''' nulls for all articles or for an empty field, to sp_PromRazlFix. Afterwards it clears both codes
''' and puts the result or error in the message area.
''' </summary>
Public Class ObrPromFixC

    Dim GreskaProv As New ErrorProvider

    Dim lblSifArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private WithEvents optCenaNsl1 As New OpstRadioButton
    Private WithEvents optCenaNsl2 As New OpstRadioButton
    Private WithEvents optCenaNsl3 As New OpstRadioButton
    Dim grboxKojaCena As New GroupBox

    Dim lblProcZgol As New Label
    Private WithEvents txtProcZgol As New NumTextBox
    Dim lblSite As New Label
    Dim lblDaNe As New Label
    Private WithEvents txtSite As New StrTextBox(2, "DANE", False, GreskaProv)
    Dim lblZaokr As New Label
    Dim lblZaokrKoi As New Label
    Private WithEvents txtZaokr As New NumTextBox(True)

#Region "Overrides"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "PROMENA NA FIKSNI CENI"
    End Function


    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim wCenaNaslova As String

        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.7)

        NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")
        wCenaNaslova = TekParam.CenaNaslov1.ToString.Trim

        If wCenaNaslova <> "" Then
            DodPoleRadio("prazen", Me.optCenaNsl1)
        End If

        wCenaNaslova = TekParam.CenaNaslov2.ToString.Trim

        If wCenaNaslova <> "" Then
            DodPoleRadio("prazen", optCenaNsl2)
        End If

        wCenaNaslova = TekParam.CenaNaslov3.ToString.Trim

        If wCenaNaslova <> "" Then
            DodPoleRadio("prazen", optCenaNsl3)
        End If

        ZavrsiGroupRadio(180)

        DodPoleOpisMe("p-art", 10, lblSifArt, Me.txtSifArt, Me.lblImeArt, 20)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)


        DodPoleMe("m-proczgol", 6, lblProcZgol, Me.txtProcZgol)
        DodPoleMe("site", 3, lblSite, Me.txtSite, lblDaNe, "p-da_ne")

        DodPoleMe("m-zaokr", 2, lblZaokr, Me.txtZaokr, lblZaokrKoi, "prazen")

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

        Me.optCenaNsl1.Font = New Font(TekProm.fontTek, 10)
        Me.optCenaNsl1.Text = TekParam.CenaNaslov1
        ' With no price title at all, level 1 is used.
        If TekParam.CenaNaslov1.ToString.Trim <> "" Or (TekParam.CenaNaslov2.ToString.Trim = "" And TekParam.CenaNaslov3.ToString.Trim = "") Then
            Me.optCenaNsl1.Checked = True
        ElseIf TekParam.CenaNaslov2.ToString.Trim <> "" Then
            Me.optCenaNsl2.Checked = True
        Else
            Me.optCenaNsl3.Checked = True
        End If

        Me.optCenaNsl2.Font = New Font(TekProm.fontTek, 10)
        Me.optCenaNsl2.Text = TekParam.CenaNaslov2

        Me.optCenaNsl3.Font = New Font(TekProm.fontTek, 10)
        Me.optCenaNsl3.Text = TekParam.CenaNaslov3

        Me.lblZaokrKoi.Text = "1, 2, 0"

        Me.txtSite.Text = "NE"
        Me.txtZaokr.Text = "0"

        Me.ActiveControl = txtSifArt
        Me.TekstPoraki.Height = 50
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim bZakluci As Boolean = True
        Dim cmd As New SqlClient.SqlCommand
        Dim bPromVoSite As Boolean
        Dim wKoiStilovi As String
        Dim dc As Decimal

        If Me.txtZaokr.Text.Trim = "" Then
            Me.TekstPoraki.Text = resTek.GetStrRob("vnesi") + " %"
            Return
        End If

        Dim bZaokrPom As Integer
        bZaokrPom = Konv.TxtVoInt(Me.txtZaokr.Text)

        If bZaokrPom < 0 Or bZaokrPom > 4 Then
            Me.TekstPoraki.Text = resTek.GetStrRob("m-zaokr") + "0 - 4"
            Return
        End If

        If Me.txtSite.Text = "DA" Then
            If Not Msg.Norrelor("prom_cenisite", DaNe.Ne) Then Return

        Else

            If Me.txtSifArt.Text = "" And txtPodg.Text = "" Then
                MsgBox("MORA DA SE VNESE ARTIKAL ILI PODGRUPA")
                Exit Sub
            End If
        End If
        dc = Konv.TxtVoDec(Me.txtProcZgol.Text)
        If dc = 0 Then
            Me.TekstPoraki.Text = "NEMA STO DA SE PROMENUVA %=0"

            Exit Sub
        End If

        If dc <= -100 Then
            Me.TekstPoraki.Text = "CENATA KE SE SVEDE NA 0 - NE E PROMENETO"
            Exit Sub
        End If

        If Me.optCenaNsl1.Checked = True Then
            wKoiStilovi = "1"
        ElseIf Me.optCenaNsl2.Checked = True Then
            wKoiStilovi = "2"
        ElseIf Me.optCenaNsl3.Checked = True Then
            wKoiStilovi = "3"
        End If

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromRazlFix"
                .Parameters.Clear()

                If Me.txtSite.Text = "DA" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", System.DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", IIf(txtSifArt.Text = "", DBNull.Value, txtSifArt.Text)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(txtPodg.Text = "", DBNull.Value, txtPodg.Text)))

                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Zaokruzi", txtZaokr.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", wKoiStilovi))
                .Parameters.Add(New SqlClient.SqlParameter("@Procent", Convert.ToDecimal(Me.txtProcZgol.Text)))

                .ExecuteNonQuery()
            End With
            TekstPoraki.Text = resTek.GetStrRob("uspesno")

        Catch ex As Exception
            TekstPoraki.Text = "Greska " + ex.Message
        End Try

        BlanPolinja()

        'BIDEJKI PARAMETRITE SE PRAZNI
        ActiveControl = txtSifArt
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArt
    End Sub

#End Region
#Region "Private funkcii"

    Private Sub BlanPolinja()
        Me.txtSifArt.Text = ""
        txtPodg.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"", "a-izv_prom_ceni", "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt", "a-kalk"}

    End Function
#End Region

End Class
