''' <summary>
''' Two parameter forms use the same layout steps. The first takes an organizational-unit code, a
''' document-type code and a date range, and it is the only form here with a report name. The second
''' takes a unit code from its caller and writes it into the box during NacrtajEkran. It can also
''' replace the code label with special text. The constructor that takes no special text leaves the
''' label as it is.
''' </summary>
Public Class NorrelorOrgTipDat

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' Both code boxes are created before InitializeComponent, each with its own label as a
        ' second argument.
        txtSifOe = New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, Nothing)
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "FORMIRAWE NA PRENOSNICA"
    End Function 'ImeIzvestaj

    Protected Overrides Sub NacrtajEkran()
        With Me
            .GreskaProv.ContainerControl = Me
            .OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
            .SetirajParamForma(TipoviMaski.Mala)
            .NovContainer(.pnlLev)
            .NovBezGroup()
            .NadoluTekMe(0.01)
            .DodPoleOpisMe("p-OE", 4, .lblSifOe, .txtSifOe, .lblImeOe, 20)
            .DodPoleOpisMe("m-SifDok", 4, .lblSifDok, .txtSifDok, .lblImeDok, 20)
            ' The two date boxes are each given a width of 10.
            .DodPoleMe("p-poc_datum", 10, .lblDatOd, .txtDatOd)
            .DodPoleMe("p-dat_kraj", 10, .lblDatDo, .txtDatDo)
            .ZavrsiNovBezGroup()

            .NovContainer(Me.pnlDesen)
            .DefContainer()
        End With
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOe
    End Sub
End Class

Public Class NorrelorOrg

    Private bSifOe As String
    ''' <summary>
    ''' Starting as empty means the two-argument constructor skips the label override in
    ''' NacrtajEkran.
    ''' </summary>
    Dim bSpecTekst As String = ""

    Public Sub New(ByVal AktMoznost As String, ByVal wSifOe As String, ByVal wSpecTekst As String)
        MyBase.New("", AktMoznost)
        txtSifOe = New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
        ' The preset code is only stored here; it reaches the text box later, when NacrtajEkran
        ' runs.
        bSifOe = wSifOe
        bSpecTekst = wSpecTekst 'specijalen tekst da go vnese namesto lblSifOe.Tekst koj pred toa go vnesuva
        InitializeComponent()
    End Sub
    Public Sub New(ByVal AktMoznost As String, ByVal wSifOe As String)
        MyBase.New("", AktMoznost)
        txtSifOe = New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
        bSifOe = wSifOe
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""   ' Treba da dade prazno ako ne gi zema podatocite od tretata forma
    End Function

    Protected Overrides Sub NacrtajEkran()
        With Me
            .GreskaProv.ContainerControl = Me
            .OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
            .SetirajParamForma(TipoviMaski.Mala)
            .NovContainer(.pnlLev)
            .NovBezGroup()
            .NadoluTekMe(0.01)
            ' The stored code goes into the box before the field is added, so the field is laid
            ' out already filled.
            .txtSifOe.Text = bSifOe
            .DodPoleOpisMe("p-OE", 4, .lblSifOe, .txtSifOe, .lblImeOe, 20)
            ' This runs after DodPoleOpisMe, so the special text is the label's final value; empty
            ' text keeps the label unchanged.
            If bSpecTekst <> "" Then 'go vnesuva specijalen tekst naogyg na Sifra _OE=_____
                .lblSifOe.Text = bSpecTekst
            End If

            .ZavrsiNovBezGroup()

            .NovContainer(Me.pnlDesen)
            .DefContainer()
        End With
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOe
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The height is fixed at 250, lower than the 300 used by the plan form.
        Return 250
    End Function

End Class
