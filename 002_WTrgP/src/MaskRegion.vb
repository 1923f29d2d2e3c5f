' Edits a single BazaGRegion record on a small form with a code field and a name field. The
' constructor hands the record to MaskOpst and binds the code field to a Kluc that drives the four
' navigation buttons. When the record raises DodeliOdObj, its ImeRegion is copied into txtIme.
' When txtIme is validated, its text is written back to the record.
Option Strict On
Option Explicit On 

Public Class MaskRegion
    Inherits MaskOpst

    Private WithEvents MojRegion As BazaGRegion

    Private sPoraka As String = ""

    '////////////////////////////////
    'Overrides
    '////////////////////////////////
    Public Sub New(ByVal LokObj As BazaGRegion, ByVal AktMoznost As String)
        'Objektot se prenesuva od menito
        'znaci od lokalniot (baza) vo Basic...

        MyBase.New(LokObj, AktMoznost)

        'Ova zadolzitelno mora da go napravi vo partial class-ata na Maskata
        InitializeComponent()
        MojRegion = LokObj
        ' Kluc is created only after InitializeComponent has built the navigation buttons and
        ' after MojRegion is set, because it receives both; its length 5 matches the field width
        ' passed to DodPole.
        txtSifra = New Kluc("GRegion", 5, MojRegion, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-region", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 5, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)

    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub


    Protected Overrides Sub OdPocetok()
        'znaci ova za prv tekoven, pri Alt+9
        MojRegion.Odnovo()
        ' The handler is called directly after Odnovo so that txtIme shows the reset record.
        MojRegion_DodeliOdObj()
        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra
    End Sub

    Private Sub MojRegion_DodeliOdObj() Handles MojRegion.DodeliOdObj

        With MojRegion
            txtIme.Text = .ImeRegion
        End With
    End Sub

    '/////////////////////////////////////
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' This runs only on Validated, so the record takes the name after the field has passed
        ' validation.
        MojRegion.ImeRegion = txtIme.Text
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregregion", "a-komint", "a-pregkomint"}
    End Function

End Class
