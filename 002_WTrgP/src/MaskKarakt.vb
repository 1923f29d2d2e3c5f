' Edits one WTrgP.BazaKarakt record through a form: the constructor hands the object to the base
' form and keeps it WithEvents, so its DodeliOdObj event copies the object's fields into the text
' boxes. NacrtajEkran lays out the fields with the base helpers, and each box's Validated handler
' writes the edited value back into the object, cleaning some values first. OdPocetok resets the
' object, repaints the boxes and returns focus to the code box.
Option Strict Off
Option Explicit On 
Public Class MaskKarakt

    Private WithEvents MoiKarakt As WTrgP.BazaKarakt

    Public Sub New(ByVal LokObj As WTrgP.BazaKarakt, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        MoiKarakt = LokObj
        ' Created after InitializeComponent and after MoiKarakt is set, because this Kluc receives
        ' both the object and the four navigation buttons.
        txtSifra = New Kluc("Karakterist", 4, MoiKarakt, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 350, TekProm.fontTekNum, 9)
        SetirajParamForma(WTrgP.TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole("Sifra", 4, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        NadoluTek(1)
        DodPole("m-skroznaka", 14, lblSkrOzn, txtSkrOzn)

        DodPole("p-br_decimali", 3, lblMaxDec, txtMaxDec)
        DodPole("def-vredn", 7, lblDefVredn, txtDefVredn)

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub
    Protected Overrides Sub OdPocetok()
        MoiKarakt.Odnovo()
        ' Called directly so the boxes show the reset values at once instead of waiting for the
        ' event.
        MoiKarakt_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub
    Private Sub MoiKarakt_DodeliOdObj() Handles MoiKarakt.DodeliOdObj
        With MoiKarakt
            txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra_Karakt), 3)
            txtIme.Text = .ImeKarakt
            txtSkrOzn.Text = .SkrOzn
            txtMaxDec.Text = .MaxDec.ToString
            ' The format shows up to six decimals and drops trailing zeros, so 2.50 shows as "2.5"
            ' and 3 as "3".
            txtDefVredn.Text = .DefVredn.ToString("0.######")
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKarakt.ImeKarakt = txtIme.Text
    End Sub

    Private Sub txtSkrOzn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrOzn.Validated
        Const Fnotnik As String = """"
        ' Trims, lowercases, removes spaces and turns the listed punctuation, including the double
        ' quote, into underscores; " Kg/M 2 " becomes "kg/m 2", then "kg/m2", then "kg_m2".
        MoiKarakt.SkrOzn = txtSkrOzn.Text.Trim.ToLower.Replace(" ", "").Replace("+", "_").Replace("-", "_").Replace("/", "_").Replace("*", "_").Replace("(", "_").Replace(")", "_").Replace(".", "_").Replace(",", "_").Replace(":", "_").Replace(";", "_").Replace("'", "_").Replace(Fnotnik, "_")
        ' Writes the cleaned value back so the user sees what was stored.
        txtSkrOzn.Text = MoiKarakt.SkrOzn
    End Sub

    Private Sub txtMaxDec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxDec.Validated
        MoiKarakt.MaxDec = Konv.TxtVoInt(txtMaxDec.Text)
        ' Echoes the parsed number, so text that does not parse is replaced by whatever TxtVoInt
        ' returned.
        txtMaxDec.Text = MoiKarakt.MaxDec.ToString
    End Sub

    Private Sub txtDefVredn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDefVredn.Validated
        ' Unlike the decimals box, this box keeps the typed text and is reformatted only on the
        ' next DodeliOdObj.
        MoiKarakt.DefVredn = Konv.TxtVoDec(txtDefVredn.Text)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-drgpodel", "a-preggr", "a-podgr", "a-pregpgr"}
    End Function
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglKarakt("G")
    End Sub

End Class
