' Edits one BazaRabKalendar object through a small form with a date box and a one-character text
' box. NacrtajEkran builds the layout, and values flow from the object into the boxes through
' MojRabKalendar_DodeliOdObj. Each box writes back to the object when it is validated. OdPocetok
' resets the object and then refreshes the boxes from it.
Option Strict Off
Option Explicit On
Partial Public Class MaskRabKalendar

    Inherits WTrgP.MaskOpst
    Private GreskaProv As New ErrorProvider

    Private WithEvents txtSto As New StrTextBox(1, "", False, GreskaProv)
    Private WithEvents txtDatum As New DatumTextBox

    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event reaches the handler below; it is set
    ''' in the constructor.
    ''' </summary>
    Private WithEvents MojRabKalendar As BazaRabKalendar

    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As WTrgP.BazaRabKalendar, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        MojRabKalendar = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        ' Gives the shared error provider this form as its container, so error icons from txtSto
        ' appear here.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-tipkup", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(Me.grboxOsn)
        DodPole("m-den", 8, lblDatum, txtDatum)
        DodPoleOpis("m-vidden", 2, lblSto, txtSto, lblOpis, 10)
        ZavrsiGroup(624)
        txtDatum.DelOdKluc = True
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatum
        lblOpis.Text = resTek.GetStrRob("p-opis")
    End Sub
    Protected Overrides Sub OdPocetok()
        ' Resets first, then copies the reset values into the boxes.
        MojRabKalendar.Odnovo()
        MojRabKalendar_DodeliOdObj()
        If txtDatum.Visible And txtDatum.Enabled Then Me.ActiveControl = txtDatum
    End Sub
    Private Sub MojRabKalendar_DodeliOdObj() Handles MojRabKalendar.DodeliOdObj
        With MojRabKalendar
            txtSto.Text = .Sto
        End With
    End Sub

    Private Sub txtSto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSto.Validated
        ' Stored upper-cased; the box keeps the typed case until the next refresh.
        MojRabKalendar.Sto = txtSto.Text.ToUpper
    End Sub
    Protected Overrides Function DefMeniLevo() As String()

    End Function

    Protected Overrides Sub CistPregled()
        IzvEdnost.PreglRabKalendar("G")
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        ' The object gets the date only once the box passes validation.
        MojRabKalendar.Datum = txtDatum.Value
    End Sub
End Class
