''' <summary>
''' Edits one BazaEdmeri object through a small form with a key box, a name box and a description
''' box. When the object raises DodeliOdObj, its Edmera, ImeEdmera and OpisEdmera values are copied
''' into the boxes. The name and description go back to the object, trimmed, when their boxes are
''' validated. Before accepting, the form checks the object's Edmera, not the box text.
''' </summary>
Public Class MaskEdmeri
	Inherits WTrgP.MaskOpst

#Region "PODATOCI"

    Private GreskaProv As ErrorProvider = New ErrorProvider
    ''' <summary>
    ''' Only the name box gets the error provider, and its third constructor argument differs from
    ''' the description box's.
    ''' </summary>
    Private WithEvents txtIme As WTrgP.StrTextBox = New WTrgP.StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtOpis As WTrgP.StrTextBox = New WTrgP.StrTextBox(30, "", True, Nothing)
    Private lblSifra As Label = New Label
    Private lblIme As Label = New Label
    Private lblOpis As Label = New Label
    Private grboxOsn As GroupBox = New GroupBox
    Private WithEvents txtSifra As Kluc
    Private WithEvents MoiEdMeri As BazaEdmeri

#End Region

#Region "CONSTRUCTOR"

    Public Sub New(ByVal LokObj As BazaEdmeri, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MoiEdMeri = LokObj
        ' The key box is created after MoiEdMeri is assigned, because it receives that same object
        ' (cast to BazaOpstObj) along with the form's four navigation buttons.
        txtSifra = New Kluc("EdMeriList", 10, CType(MoiEdMeri, WTrgP.BazaOpstObj), True, Me.cmdNazad, Me.cmdNapred, Me.cmdPrv, Me.cmdPosleden)
    End Sub

#End Region

#Region "BASEFORM METODI"

    Protected Overrides Sub NacrtajEkran()
        ' The provider is bound to this form so that its error icons appear beside this form's
        ' controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 8, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-opis", 30, lblOpis, txtOpis)
        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        If TekParam.P_KirLatGrupi = "L" Then
            ' When P_KirLatGrupi is "L", the name box switches to the numeric font family and
            ' keeps its current size.
            Me.txtIme.Font = New Font(TekProm.fontTekNum, Me.txtIme.Font.Size)
        End If
        Me.ActiveControl = Me.txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub OdPocetok()
        ' The handler is called directly after Odnovo, so the boxes refresh even if the object
        ' raises no event.
        MoiEdMeri.Odnovo()
        MoiEdMeri_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If

    End Sub

#Region "EVENTI"

    Private Sub MoiEdMeri_DodeliOdObj() Handles MoiEdMeri.DodeliOdObj
        With MoiEdMeri
            txtSifra.Text = .Edmera
            txtIme.Text = .ImeEdmera
            txtOpis.Text = .OpisEdmera
        End With

    End Sub

#End Region

#Region "CONTROL PROVERKI"

    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' Non-ASCII keys are rejected first, then keys made only of zeros; either failure shows a
        ' message and blocks acceptance.
        If Not UnvUnicode.CistAsciiE(MoiEdMeri.Edmera) Then
            Msg.Kazi("nedozv-karakter", "." & resTek.GetStrRob("Sifra"))
            Return (False)
        End If
        If Sifrovnici.CistaNulaSifraDaliE(MoiEdMeri.Edmera) Then
            Msg.Kazi("nedozv-sifra-0")
            Return (False)
        End If
        Return (True)
    End Function

#End Region

#Region "Dodeli Vrednost"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        With MoiEdMeri
            ' Trimming affects only the stored value; the box keeps any spaces until it is
            ' refreshed.
            .ImeEdmera = txtIme.Text.Trim
        End With
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        With MoiEdMeri
            .OpisEdmera = txtOpis.Text.Trim
        End With
    End Sub

#End Region

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglEdMeri("G")
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Res(4) declares five slots, indices 0 through 4.
        Dim Res(4) As String
        Res(0) = "a-katart"
        Res(1) = "-"
        Res(2) = "a-edmeri"
        Res(3) = "a-tarifi"
        Res(4) = "a-cbroevi"
        Return (Res)
    End Function


#End Region

End Class
