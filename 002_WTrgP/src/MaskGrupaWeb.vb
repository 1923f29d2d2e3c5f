''' <summary>
''' Edits one web-group record held in a BazaGrupaWeb object, showing its code and name. The code
''' box is a Kluc control tied to the object and to the four navigation buttons. The object's
''' DodeliOdObj event fills both fields, and OdPocetok also calls the handler after Odnovo. Only the
''' name is written back, when its box is validated.
''' </summary>
Public Class MaskGrupaWeb

    Private WithEvents MoiGrupiWeb As BazaGrupaWeb

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaGrupaWeb, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MoiGrupiWeb = LokObj
        ' The designer's code box is replaced with a Kluc bound to the object and the navigation
        ' buttons.
        txtSifra = New Kluc("GrupaWeb", 3, MoiGrupiWeb, _
                           cmdNazad, cmdNapred, cmdPrv, cmdPosleden)


    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("m-sif_grweb", 3, lblSifra, txtSifra)
        DodPole("m-ime_grweb", 30, lblIme, txtIme)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' When the setting is "L", the name box switches to the numeric font and keeps its current
        ' size.
        If TekParam.P_KirLatGrupi = "L" Then
            txtIme.Font = _
            New System.Drawing.Font(TekProm.fontTekNum, txtIme.Font.Size)
        End If

        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()

        MoiGrupiWeb.Odnovo()
        MoiGrupiWeb_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub

    Private Sub MoiGrupiWeb_DodeliOdObj() Handles MoiGrupiWeb.DodeliOdObj

        With MoiGrupiWeb
            txtSifra.Text = .Sifra_GrWeb
            txtIme.Text = .Ime_GrWeb
        End With

    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiGrupiWeb.Ime_GrWeb = txtIme.Text
    End Sub


#Region "Meni"

    ''' <summary>
    ''' This form has no left-menu entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim DefMen() As String = {}
        Return DefMen
    End Function

#End Region

End Class
