''' <summary>
''' Edits a title, a confirmation number and a guarantee number that the caller passes in. KojaFirma
''' is read once in the constructor. When it equals "CD", NacrtajEkran adds two more fields and
''' TocnaVisina returns the larger height, so the layout and the height always follow the same
''' check. DrugoLoad then makes the title field and the form taller.
''' </summary>
Public Class NorrelorNaslovIzv
    Inherits NorrelorOpst

    Private bNaslov, bPotvrda, bGarancBr As String
    Private KojaFirma As String

    Public Sub New(ByVal AktMoznost As String, ByVal wNaslov As String, ByVal wPotvrda As String, ByVal wGarancBr As String)
        MyBase.New("", AktMoznost)

        ' Read once here. Both NacrtajEkran and TocnaVisina test this value.
        KojaFirma = TekParam.ZemiStr("KojaFirma").Trim
        bNaslov = wNaslov
        bPotvrda = wPotvrda
        bGarancBr = wGarancBr
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1 / 100)
        txtNaslov.Text = bNaslov
        txtPotvrda.Text = bPotvrda
        txtGarancBr.Text = bGarancBr
        DodPoleMe("broj-potvrda", 15, lblPotvrda, txtPotvrda)
        DodPoleMe("mp-garancija", 15, lblGarancBr, txtGarancBr)
        ' Only the "CD" case gets txtBroj and txtDatum, and they start without values.
        If KojaFirma = "CD" Then
            DodPoleMe("broj", 15, lblBroj, txtBroj)
            DodPoleMe("datum", 8, lblDatum, txtDatum)
        End If
        DodPoleMe("m-opis", 30, lblNaslov, txtNaslov)

        txtNaslov.TabStop = True
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPotvrda
        ' The title box and the form each grow by the same 60, so the taller box still fits. The
        ' width grows by 160.
        With txtNaslov
            .Height = .Height + 60
        End With
        Me.Height = Me.Height + 60
        Me.Width = Me.Width + 160
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' The height follows the same KojaFirma check that added the extra fields.
        If KojaFirma = "CD" Then
            Return 350
        Else
            Return 250
        End If
    End Function

End Class
