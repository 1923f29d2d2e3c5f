''' <summary>
''' Edits one BazaGrDiviz record on a MaskOpst form that has two fields, a code and a name. Data
''' comes in when the object raises DodeliOdObj, and its handler copies Gr_Div and ImeGrDiv into the
''' boxes. Only the name goes back to the object, when its box is validated. OdPocetok resets the
''' object with Odnovo and refreshes the boxes, and the preview is built from the current code text.
''' </summary>
Public Class MaskGrDiviz

    Inherits MaskOpst

    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifra, lblIme As New Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private grboxOsn As New GroupBox
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojGrDiviz As BazaGrDiviz

    Public Sub New(ByVal LokObj As BazaGrDiviz, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojGrDiviz = LokObj

        ' Built here instead of at declaration because it needs the base form's navigation
        ' buttons, which exist only after MyBase.New and InitializeComponent.
        txtSifra = New Kluc("GrDiviz", 6, MojGrDiviz, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim Fnt10A As New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-gr_Diviz", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("Sifra", 10, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub OdPocetok()
        MojGrDiviz.Odnovo()
        ' Called directly so the boxes show the reset values even when no DodeliOdObj event
        ' arrives.
        MojGrDiviz_DodeliOdObj()
        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If

    End Sub
    Private Sub MojGrDiviz_DodeliOdObj() Handles MojGrDiviz.DodeliOdObj
        With MojGrDiviz
            txtSifra.Text = .Gr_Div
            txtIme.Text = .ImeGrDiv
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrDiviz.ImeGrDiv = txtIme.Text

    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        Return True
    End Function
    Protected Overrides Sub CistPregled()
        Dim sAkt As String = txtSifra.Text
        IzvMatic.PregGrDiviz("G", sAkt)

    End Sub

End Class
