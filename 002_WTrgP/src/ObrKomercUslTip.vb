' Same conditions screen as the per-customer one, but keyed on a code chosen in a "TipKomint"
' combo box. No record is loaded or saved here. When the selection is validated, the latest
' conditions date for that code is looked up. The button opens MaskUslKomercPer for type "T" with
' that date. Processing and cancelling both just reset the screen.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrKomercUslTip
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider

#Region " Deklaracii na materijalni podatoci "

    Private lblKanalProd As New System.Windows.Forms.Label
    ''' <summary>
    ''' Lists the "TipKomint" codes, each shown as code and name.
    ''' </summary>
    Private WithEvents lstKanalProd As New OpstBridanoComboBox("TipKomint", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblDatumOpstiUslovi As New Label
    Private txtDatumOpstiUslovi As New DatumTextBox
    Private lblOpsti As New Label
    Private WithEvents cmdOpsti As New Button

    ''' <summary>
    ''' Pole_KeyPress sets this flag and BlanPolinja clears it. While it is set, the combo box is
    ''' disabled.
    ''' </summary>
    Private bCepnato As Boolean
#End Region

    Private grboxOsn As New GroupBox
    Private grboxUsl As New GroupBox
    Private grBoxDogovor As New GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#End Region

#Region " Preemini "

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        'Nacrtaj Ekran
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 380, TekProm.fontTekNum, 9, 500)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-kanalprod", 35, lblKanalProd, lstKanalProd)
        ZavrsiGroup(624)

        NovGroup(grboxUsl)
        DodPole("opsti-uslovi", 8, lblDatumOpstiUslovi, txtDatumOpstiUslovi)
        DodPoleDesnoBezLbl(15, cmdOpsti, lblDatumOpstiUslovi, 25)
        ZavrsiGroup(624)

        cmdOpsti.Text = resTek.GetStrRob("pregled-izmena")
        cmdOpsti.TabStop = False

        DodajHandleri()
        DefContainer()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 30
        Width = Width + 260
        BlanPolinja()
    End Sub

    Protected Overrides Function TocnaVisina() As Int32
        Return 550
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Nothing is saved here: the edits are made in the mask, so processing only resets the screen,
    ''' the same as cancelling.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        BlanPolinja()
        ActiveControl = lstKanalProd
    End Sub
    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
        ActiveControl = lstKanalProd
    End Sub
#End Region

    ''' <summary>
    ''' Builds the same entry as the per-customer screen, except that Tip_Sif_Kup is "T" and the
    ''' code comes from the parameter.
    ''' </summary>
    Private Sub DajUslKomercPerRabatRok(ByVal wSifTipKup As String)

        Dim mDefUslKomerc As DefUslKomerc
        mDefUslKomerc.VlIzl = "I"
        mDefUslKomerc.Tip_Sif_Kup = "T"
        mDefUslKomerc.Sif_Kup_Gen = wSifTipKup
        mDefUslKomerc.Tip_Sif_Art = ""
        If TekParam.PodelArtZaRabat <> "" Then
            mDefUslKomerc.Tip_Sif_Art = TekParam.PodelArtZaRabat
        End If
        mDefUslKomerc.VnesiCena = "N"
        mDefUslKomerc.VnesiMalCena = "N"
        mDefUslKomerc.VnesiMarza = "N"
        mDefUslKomerc.VnesiUces = "D"
        mDefUslKomerc.VnesiRok = "D"
        mDefUslKomerc.VnesiDodUces = "N"
        mDefUslKomerc.Periodicen = "N"
        mDefUslKomerc.Datum_Od = txtDatumOpstiUslovi.Value

        Dim MojaMaska As MaskUslKomercPer
        Dim MojaBaza As New BazaUslKomercPer
        MojaMaska = New MaskUslKomercPer(MojaBaza, AktMoznost, mDefUslKomerc, True)
        MojaMaska.Ednokraten = True

        MojaMaska.MdiParent = oForm
        MojaMaska.Show()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = lstKanalProd
    End Sub

#Region "Dogenerirani nastani na forma"

#Region " Control Validating "

    Private Sub lstKanalProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKanalProd.Validated
        TekstPoraki.Text = ""
        OvozmKontroli(False)
        NajdiPoslDatumOpstiUslovi()
        ' They come back on only when the lookup left no message.
        OvozmKontroli(TekstPoraki.Text = "")
    End Sub

    Private Sub NajdiPoslDatumOpstiUslovi()
        Try
            Dim cmdNajdiPoslDatum As New System.Data.SqlClient.SqlCommand
            With cmdNajdiPoslDatum
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajMaxDatumUslKomerc"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Tip", lstKanalProd.SelektiranaSifra))
                .Parameters.Add(New SqlParameter("@Datum", SqlDbType.DateTime))
                .Parameters.Item("@Datum").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                txtDatumOpstiUslovi.Value = ObjVoDate(.Parameters.Item("@Datum").Value)

                If txtDatumOpstiUslovi.Value = DefDatum Then
                    txtDatumOpstiUslovi.Value = Date.Today
                End If
            End With
        Catch ex As Exception
            TekstPoraki.Text = ex.Message
        End Try
    End Sub

    Private Function CistoPotvrdi() As Boolean
        ' Returns True without checking anything.
        Return True
    End Function

    ''' <summary>
    ''' Leaves the selection and the date as they are; it only clears the flag and re-enables the
    ''' combo box.
    ''' </summary>
    Private Sub BlanPolinja()
        bCepnato = False
        lstKanalProd.Enabled = True
    End Sub
    Private Sub OvozmKontroli(ByVal wOvozm As Boolean)
        cmdOpsti.Enabled = wOvozm
        cmdObrabotka.Enabled = wOvozm
    End Sub
#End Region

#Region " Upravuvanje so polinja "
    Private Sub cmdOpsti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpsti.Click
        OvozmKontroli(False)
        Dim wSifKup As String = lstKanalProd.SelektiranaSifra()
        ' The mask opens only when TxtVoInt of the selected code is above zero. For example, "3"
        ' gives 3 and opens it, while a code giving 0 shows a message instead.
        If TxtVoInt(wSifKup) > 0 Then
            DajUslKomercPerRabatRok(lstKanalProd.SelektiranaSifra)
        Else
            MsgBox("Nema sto da se raboti")
        End If

        OvozmKontroli(True)
    End Sub

#End Region

#End Region

#Region " Internal Methods "
    Private Sub DodajHandleri()

    End Sub

    ''' <summary>
    ''' Same lock as on the per-customer screen: the first letter, digit, punctuation mark or
    ''' surrogate character disables lstKanalProd until BlanPolinja runs.
    ''' </summary>
    Private Sub Pole_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If bCepnato Then Exit Sub
        If Char.IsLetterOrDigit(e.KeyChar) OrElse Char.IsPunctuation(e.KeyChar) OrElse Char.IsSurrogate(e.KeyChar) Then
            bCepnato = True
            lstKanalProd.Enabled = False

        End If

    End Sub

#End Region

End Class
