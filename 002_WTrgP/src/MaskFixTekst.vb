' Runs an edit form for one fixed-text record held in a BazaFixTekst object, showing its code,
' name and multi-line text. The constructor stores the subtype on the object, then builds the key
' control for the code field. When the object raises DodeliOdObj, its values are copied into the
' controls. Each Validated handler copies a control's text back to the object. OdPocetok resets
' the object and redraws the fields from it.
Option Strict Off
Option Explicit On 
Public Class MaskFixTekst
	
	Private WithEvents txtFixTekst As New OpstTextMultBox("D")
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtSifra As Kluc
	Private WithEvents MoiFixTekst As BazaFixTekst
    Private WithEvents txtIme As New OpstTextBox

	
	Private lblSifra As New Label
	Private lblIme As New Label
	Private lblFixTekst As New Label
    Private grboxOsn As New System.Windows.Forms.GroupBox
	
	Dim sPoraka As String = ""
	Private bPodTip As String
	
	Public Sub New(ByVal LokObj As BazaFixTekst, ByVal AktMoznost As String, ByVal PodTip As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The subtype is set on the object before Kluc is built, so the object already has it when
        ' passed to the key control.
        bPodTip = PodTip
        MoiFixTekst = LokObj
        moiFixtekst.PodTip = bPodTip
        'Add any initialization after the InitializeComponent() call.
        If bPodTip = "D" Then
            ' Only the exact value "D" selects "FixTekst"; any other value, including "d" or an
            ' empty string, selects "FixTekstN".
            txtSifra = New Kluc("FixTekst", 3, MoiFixTekst, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        Else
            txtSifra = New Kluc("FixTekstN", 3, MoiFixTekst, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        End If
	End Sub
	
	Protected Overrides Sub NacrtajEkran()
		
		GreskaProv.ContainerControl = Me
		'контејнер за проверка со aa-greska
		
		OpstiPodatociForma("meni-Nal",550,TekProm.fontTekNum,9,800)
		SetirajParamForma(TekProm.TipoviMaski.Mala)
		
		NovGroup(grboxOsn)
		DodPole("m-sifra",3,lblSifra,txtSifra)
        DodPole("m-opis", 30, lblIme, txtIme)
        ZavrsiGroup(624)
		
			' The text box sits outside the group box, aligned to its left edge at a fixed Y of
			' 120.
			With txtFixTekst
				.Location = New System.Drawing.Point(grboxOsn.Location.X, 120)
                .Size = New System.Drawing.Size(765, 205)
                .BringToFront()
                .SelectionLength = 0

                .Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
                .TabStop = True
            End With
			Me.Controls.Add(txtFixTekst)
		
		
	End Sub
	
	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra
	End Sub
	
	Protected Overrides Sub OdPocetok()
        MoiFixTekst.Odnovo()
        ' Called directly after the reset so the controls show the reset values at once.
        MoiFixTekst_DodeliOdObj()


		If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
		End If

    End Sub
	
	Private Sub MoiFixTekst_DodeliOdObj() Handles MoiFixTekst.DodeliOdObj
		With MoiFixTekst
            txtSifra.Text = Convert.ToString(.Sifra_FixTekst)
            txtIme.Text = .ImeFixTekst
            txtFixTekst.Text = .FixTekst
        End With
    End Sub

    ''' <summary>
    ''' Edits reach the object only once a field passes validation, so text still being typed is not
    ''' stored yet.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiFixTekst.ImeFixTekst = txtIme.Text
    End Sub
    Private Sub txtFixTekst_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFixTekst.Validated
        MoiFixTekst.FixTekst = txtFixTekst.Text
    End Sub

    Private Sub txtFixTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFixTekst.Enter
        txtFixTekst.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' The left menu has two entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Dim s(1) As String
        s(0) = "a-tipdok"
        s(1) = "a-orged"

        Return s
    End Function
End Class
