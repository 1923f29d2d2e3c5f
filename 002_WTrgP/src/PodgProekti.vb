''' <summary>
''' A parameter form whose fields and action depend on the mode string held in sKojIzv, which is set
''' through KojIzv. NacrtajEkran reads that mode to choose which labelled inputs go on the left
''' panel. DrugoLoad and NaknPoPotv both put focus on the date box in mode "S" and on the
''' project-number box otherwise. IzvrsiPrikaz reads the same inputs and hands them to PregDogovReal
''' or PecSituacija, so the layout and the dispatch must agree on the mode.
''' </summary>
Public Class PodgProekti : Inherits PodgOpst
    Protected GreskaProv As New ErrorProvider
    Dim sKojIzv As String
    Dim lblDatum As New Label
    Dim WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblCh As New Label
    Dim chSite As New OpstCheckBox
    Dim lblBrProekt As New Label
    Dim WithEvents txtBrProekt As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblBrSituacija As New Label
    Dim WithEvents txtBrSituacija As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fontTekGolemi As New Font(TekProm.fontTekNum, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)

        ' Mode "P" adds the project-number field before the date and checkbox, any other non-empty
        ' mode shows only the date and checkbox, and an empty mode shows project and situation
        ' numbers instead.
        If sKojIzv <> "" Then
            If sKojIzv = "P" Then
                DodPoleMe("m-brproekt", 5, lblBrProekt, txtBrProekt)
            End If
            DodPoleMe("p-zakl_so", 8, lblDatum, txtDatum)
            DodPoleMe("prazen", 9, lblCh, chSite)
        Else
            DodPoleMe("m-brproekt", 5, lblBrProekt, txtBrProekt)
            DodPoleMe("br-situacija", 5, lblBrSituacija, txtBrSituacija)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        If sKojIzv = "S" Then
            Me.ActiveControl = txtDatum
        Else
            Me.ActiveControl = txtBrProekt
        End If

        chSite.Text = resTek.GetStrRob("p-check")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "S" Then
            Me.ActiveControl = txtDatum
        Else
            Me.ActiveControl = txtBrProekt
        End If
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Dat$ = ""
        ' A checked box leaves Dat empty, so a typed date is ignored; for example, a checked box
        ' with a date typed still passes "".
        If Not chSite.Checked Then Dat = txtDatum.Text

        ' Mode "P" stops with a message when the project number is blank, mode "S" always passes
        ' an empty project number, and every other mode, empty included, goes to PecSituacija
        ' unchecked.
        If sKojIzv = "P" Then
            If txtBrProekt.Text = "" Then
                MsgBox("Vnesete broj na proekt")
            Else
                PregDogovReal("G", txtBrProekt.Text, Dat, sKojIzv)
            End If
        ElseIf sKojIzv = "S" Then
            PregDogovReal("G", "", Dat, sKojIzv)
        Else
            PecSituacija(KadeIzv, txtBrProekt.Text, txtBrSituacija.Text)
        End If
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' ReDim with upper bound 11 gives twelve slots, indices 0 through 11; slot 0 is empty and slot
    ''' 5 holds a single space.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniTmp$()
        ReDim MeniTmp(11)
        MeniTmp(0) = ""
        MeniTmp(1) = "a-sledproekti"
        MeniTmp(2) = "a-preglproekti"
        MeniTmp(3) = "a-proekt"
        MeniTmp(4) = "a-real-proekt"
        MeniTmp(5) = " "
        MeniTmp(6) = "a-pec-situacija"
        MeniTmp(7) = "a-pregl-dog-realiz"
        MeniTmp(8) = "a-spec-dog-realiz"
        MeniTmp(9) = "h-F8p"
        MeniTmp(10) = "h-F11"
        MeniTmp(11) = "h-F12"
        Return MeniTmp
    End Function

End Class
