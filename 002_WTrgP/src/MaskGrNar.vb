' A form built on MaskOpst that edits one BazaGrNar record. NacrtajEkran lays out four labelled
' fields in a single group. Whenever the object raises DodeliOdObj, its values are copied into the
' controls. Each editable box writes its text back to the object in its Validated handler.
' OdPocetok resets the object with Odnovo and reloads the controls from it.
Imports System.Resources

Public Class MaskGrNar
    Inherits MaskOpst
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojGrNar As BazaGrNar

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private lblSifra As New Label
    Private lblIme As New Label
    Private lblVlIzlNar As New Label
    Private WithEvents txtVlIzlNar As New StrTextBox(1, "VI", False, GreskaProv)
    Private lblSifNarZatv As New Label
    Private WithEvents txtSifNarZatv As New OpstTextBox
    Private grboxOsn As New GroupBox
	Dim sPoraka As String = ""
	
    Public Sub New(ByVal LokObj As BazaGrNar, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The WithEvents reference must be set before the Kluc below is created, because that key
        ' box is handed the same object.
        MojGrNar = LokObj
        MojGrNar.OstaviVrednosti = True
		
        ' The length 3 given to the key box matches the width 3 that DodeliOdObj uses when it
        ' formats Sifra_GrNar.
        txtSifra = New Kluc("GrNar", 3, MojGrNar, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
	
	
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)
		
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
		
        ' Fields are added in this order between NovGroup and ZavrsiGroup, so they all sit inside
        ' grboxOsn.
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("p-VlIz", 2, lblVlIzlNar, txtVlIzlNar)
        DodPole("m-sif-nar-zatv", 4, lblSifNarZatv, txtSifNarZatv)
		
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
	
    Protected Overrides Sub OdPocetok()
        ' The object is reset first and the controls are refilled straight after, so the screen
        ' never shows leftover values.
        MojGrNar.Odnovo()
        MojGrNar_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub
	
    Private Sub MojGrNar_DodeliOdObj() Handles MojGrNar.DodeliOdObj
        With MojGrNar
            ' The numeric code is turned into a string and formatted to width 3 by SrediSifra
            ' before it is shown.
            txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra_GrNar), 3)
            txtIme.Text = .ImeGrNar
            txtVlIzlNar.Text = .VlIzlNar
            txtSifNarZatv.Text = .SifNarZatv
        End With
    End Sub
	
	
    ''' <summary>
    ''' Validated is raised only when validation was not cancelled, so the object only receives text
    ''' the box accepted.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrNar.ImeGrNar = txtIme.Text
    End Sub
	
    Private Sub txtVlIzlNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIzlNar.Validated
        MojGrNar.VlIzlNar = txtVlIzlNar.Text
    End Sub
    Private Sub txtSifNarZatv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNarZatv.Validated
        MojGrNar.SifNarZatv = txtSifNarZatv.Text
    End Sub
	
    Protected Overrides Function DefMeniLevo() As String()
        Return (New String() {"a-tip_narac", "a-preg_tipnar"})
    End Function
	
End Class
