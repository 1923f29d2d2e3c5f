Partial Class MaskFiTab
    Inherits WTrgP.MaskOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskFiTab
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFiTab"

    End Sub

    Private GreskaProv As New ErrorProvider

    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim lblFiID As New System.Windows.Forms.Label
    Dim lblIme1, lblIme2 As New System.Windows.Forms.Label
    Dim lblKto, lblImeKto As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtIme2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtKtoRaspr As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblOdKadeOpis As New Label
    Dim lblZaKonta As New Label
    Dim lblZaZbir As New Label
    Dim lblTocnoKtoRasp As New Label
    Private WithEvents txtTocnoKtoRasp As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtFiId As Kluc

    'GRID STAVKI
    Private WithEvents lstStavki As WTrgP.NasLstEd
    Dim lblImeOe As New WTrgP.OpstTextBox
    Dim lblImeGrOrg As New WTrgP.OpstTextBox
    Private WithEvents txtRbrS As New WTrgP.OpstTextBox
    Private WithEvents txtOpis As New WTrgP.OpstTextBox
    Private WithEvents txtSifOE As New WTrgP.TugaSifra("OrgEd", 3, Me.lblImeOe, Nothing)
    Private WithEvents txtSifGrOE As New WTrgP.TugaSifra("GrOrg", 6, Me.lblImeGrOrg, True, Nothing)
    Private WithEvents txtOdKade As New WTrgP.OpstTextBox
    Private WithEvents txtZnak As New WTrgP.StrTextBox(1, "-+", False, Nothing)
    Private WithEvents txtSifra As New WTrgP.OpstTextBox

    'GRID KONTA
    Private WithEvents lstKonta As WTrgP.NasLstEd
    Private WithEvents txtRbrK As New WTrgP.OpstTextBox
    Private WithEvents txtKto As New WTrgP.OpstTextBox
    Private WithEvents txtImeKto As New WTrgP.OpstTextBox
    Private WithEvents txtEgzak As New WTrgP.StrTextBox(1, "DN", False, Nothing)
    Private WithEvents txtTekPocVk As New WTrgP.StrTextBox(1, "TPV", False, Nothing)
    Private WithEvents txtDP As New WTrgP.StrTextBox(2, "D P SDSP", False, Nothing)
    Private WithEvents txtRaspr As New WTrgP.StrTextBox(1, "DN", False, Nothing)
    Private WithEvents txtZnakK As New WTrgP.StrTextBox(1, "-+", False, Nothing)
    Private WithEvents txtProcent As New WTrgP.NumTextBox

    'GRID ZBIR
    Private WithEvents lstZbir As WTrgP.NasLstEd
    Private WithEvents txtRbrZ As New WTrgP.OpstTextBox
    Private WithEvents txtOdRbrFi As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+")
    Private WithEvents txtZnakZ As New WTrgP.StrTextBox(1, "/*%-+", False, Nothing)

    Dim lblImeDiv As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Div As New WTrgP.TugaSifra("Divizii", Me.lblImeDiv, Nothing, True)
    Dim lblImeTrosM As New WTrgP.OpstTextBox
    Private WithEvents txtSifTrosM As New WTrgP.TugaSifra("TrosokMesto", Me.lblImeTrosM, Nothing, True)
    Private WithEvents txtSifFiRsp As New WTrgP.OpstTextBox

    Private WithEvents cmdVmetniRed As New System.Windows.Forms.Button
    Private WithEvents cmdBrisiRed As New System.Windows.Forms.Button
    Private WithEvents cmdKopirajIzv As New System.Windows.Forms.Button
    Private WithEvents wPopUpKopiraj As New WTrgP.NasPanelPopUpKopiraj(5, 100, Nothing, Nothing, True, "M")
End Class
