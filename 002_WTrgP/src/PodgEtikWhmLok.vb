' Collects a warehouse location's organisational unit, id, coordinates and label count, together
' with a label template and a printer, and passes them all to a new PecEtik2 when the report
' action runs. NacrtajEkran builds the controls and adds one radio button per XML template found
' in C:\ib\Etiketi\. DrugoLoad then places and fills the printer combo. Validating the
' organisational unit reloads the location list from a stored procedure, and each coordinate box
' is normalised through SrediKoordinati when it loses focus.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class PodgEtikWhmLok
    Inherits PodgOpst

    Dim ProcitajKonfig As New Zemi

    Sub New(ByVal AktMoznost As String)

        'This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost, True)
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The internal name is ImeNaUserot with a fixed suffix, so it changes whenever that prefix
        ' does.
        ImeInterno = ImeNaUserot + "EtikWhmLok"
    End Function

    ''' <summary>
    ''' These two fields also serve as the loop variables in NacrtajEkran, so after drawing they
    ''' still hold the last scanned file.
    ''' </summary>
    Dim file As String
    Dim FI As System.IO.FileInfo

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        Controls.Add(cboPrinteri)

        NovContainer(pnlLev)
        NovGroupRadio(grboxKojaEtiketa, pnlLev, "p-pecati")
        'Citanje od direktorium i podesuvanje na RadioButtoni
        Dim Ind As Integer = -1
        Dim Rb As OpstRadioButton
        ' A missing folder gives no files, so the screen is still drawn, without templates.
        Dim _arrFilePaths As String() = If(System.IO.Directory.Exists("C:\ib\Etiketi\"), System.IO.Directory.GetFiles("C:\ib\Etiketi\"), New String() {})
        For Each file In _arrFilePaths
            FI = New System.IO.FileInfo(file)
            ' The extension test ignores case, so a file ending in ".XML" also gets a button.
            If String.Equals(FI.Extension, ".xml", StringComparison.OrdinalIgnoreCase) Then
                Rb = New OpstRadioButton
                DodPoleRadio("prazen", Rb)
                ' CompareMethod.Text removes ".xml" in any letter case, and a count of -1 removes
                ' every occurrence, so "a.XML" becomes "a". Name is copied from Text because
                ' IzvrsiPrikaz reads Name as the template.
                Rb.Text = Replace(FI.Name, ".xml", "", 1, -1, CompareMethod.Text)
                Rb.Name = Rb.Text
                ' Ind counts the buttons added so far, and only the first one is checked, so a
                ' template is preselected whenever at least one file exists.
                Ind = Ind + 1
                If Ind = 0 Then
                    Rb.Checked = True
                End If
            End If
        Next file
        ZavrsiGroupRadio(190)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 15)

        DodPoleMe("lokac-id", 6, lblID, txtID)

        NadoluTekMe(0.5)

        DodPoleMe("x-koord", 6, lblLokX, txtLokX)
        DodPoleMe("y-koord", 6, lblLokY, txtLokY)
        DodPoleMe("z-koord", 6, lblLokZ, txtLokZ)
        ' The W field is added only when the fourth dimension is enabled, but txtLokW is still
        ' used below and its text is always passed to PecEtik2.
        If (TekParam.Whm_4Dimenzija = True) Then
            DodPoleMe("w-koord", 6, lblLokW, txtLokW)
        End If

        NadoluTekMe(0.5)

        DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        txtLokX.FontLatinSet()
        txtLokY.FontLatinSet()
        txtLokZ.FontLatinSet()
        txtLokW.FontLatinSet()
        txtID.FontLatinSet()

        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleMe("lokac-id", 16, lblIzborLokac, lstIzborLokac)

        ZavrsiNovBezGroup()


    End Sub

    Dim KoiPrikIzbor As String = ""
    Dim bPretOrgEd As String = ""

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        grpKadePrikazi.Visible = False

        ' The combo sits 30 pixels above cmdPrikazi and is anchored bottom-left, so it keeps that
        ' position when the form is resized.
        With cboPrinteri
            .Left = cmdPrikazi.Left
            .Top = cmdPrikazi.Top - 30
            .Width = 250
            .Height = 25
            .Font = New Font(TekProm.fontTekNum, 10)
            .Anchor = AnchorStyles.Bottom + AnchorStyles.Left
        End With

        PopolniPrinteri()
        ' The label count starts at one.
        txtBrEtik.Text = "1"

        lstIzborLokac.Height = 150
        lstIzborLokac.Width = 200
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        'Citanje od radiobutoni
        Const CITAJ_CHECKED As Boolean = True
        Dim ctrlTek As Control
        Dim Koja_E_Etiketa As String = ""
        ' The first checked button with a non-blank name wins. If no template exists,
        ' Koja_E_Etiketa stays "".
        For Each ctrlTek In grboxKojaEtiketa.Controls
            If TypeOf ctrlTek Is OpstRadioButton Then
                With CType(ctrlTek, OpstRadioButton)
                    If .Checked = CITAJ_CHECKED Then
                        If Not .Name.Trim = "" Then
                            Koja_E_Etiketa = .Name.Trim
                            Exit For
                        End If
                    End If
                End With
            End If
        Next ctrlTek
        'Citanje i od lstIzborLokac
        Dim Lok_Id As String
        Lok_Id = lstIzborLokac.DajCekiraniPoNovo()

        Dim Pec As PecEtik2

        ' Only X and the id are trimmed here; the org unit and label count go through ObjVoInt.
        ' Pec is not used after it is constructed.
        Pec = New PecEtik2(Me, ObjVoInt(txtOrgEd.Text), txtID.Text.Trim, txtLokX.Text.Trim, _
                                txtLokY.Text, txtLokZ.Text, ObjVoInt(txtBrEtik.Text), _
                                Koja_E_Etiketa, cboPrinteri.Text.Trim, Lok_Id, txtLokW.Text)
    End Sub

    Private Sub txtLokX_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokX.Validated
        ' A blank box is left blank instead of being padded into zeros.
        If Not txtLokX.Text.Trim = "" Then
            txtLokX.Text = SrediKoordinati(txtLokX.Text.Trim, TekParam.WHM_X_Dolz)
        End If
    End Sub

    Private Sub txtLokY_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokY.Validated
        If Not txtLokY.Text.Trim = "" Then
            txtLokY.Text = SrediKoordinati(txtLokY.Text.Trim, TekParam.WHM_Y_Dolz)
        End If
    End Sub

    Private Sub txtLokZ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokZ.Validated
        If Not txtLokZ.Text.Trim = "" Then
            txtLokZ.Text = SrediKoordinati(txtLokZ.Text.Trim, TekParam.WHM_Z_Dolz)
        End If
    End Sub

    Private Sub txtLokW_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokW.Validated
        If Not txtLokW.Text.Trim = "" Then
            txtLokW.Text = SrediKoordinati(txtLokW.Text.Trim, TekParam.WHM_W_Dolz)
        End If
    End Sub

    ''' <summary>
    ''' Digits-only input is left-padded with zeros to iDolz, so "7" with iDolz 3 gives "007". At
    ''' the first non-digit the loop stops and the uppercased input is returned, so "12b" gives
    ''' "12B". Longer digit strings are not cut, and an empty input returns "".
    ''' </summary>
    Public Function SrediKoordinati(ByVal sBaraj As String, ByVal iDolz As Integer) As String
        sBaraj = sBaraj.Trim.ToUpper
        Dim ch As Char, chNewCh As String = "", bNum As Boolean, i As Integer

        bNum = False
        For i = 0 To sBaraj.Length - 1
            'go zeme ch od sBaraj.
            ch = sBaraj.Chars(i)
            ' Each character is compared as a one-character string against "0" and "9".
            If (CType(ch, String) >= "0") AndAlso CType(ch, String) <= "9" Then
                chNewCh = chNewCh + CType(ch, String)
                bNum = True
            Else
                bNum = False
                Exit For
            End If
        Next

        If bNum Then
            sBaraj = chNewCh.PadLeft(iDolz, "0"c)
        Else
            sBaraj = sBaraj.ToUpper()
        End If
        Return sBaraj

    End Function
    'Dodadeno zatoa sto ova iskreno treba da go ima vo Zemi.
    Private Sub PopolniPrinteri()
        Dim i As Integer

        Dim s As New Printing.PrintDocument
        i = 0

        Dim sPtr As String = ""
        ' The first item is empty, so the user can leave the printer blank; cboPrinteri.Text then
        ' reaches PecEtik2 as "".
        cboPrinteri.Items.Add(sPtr)
        For i = 0 To Printing.PrinterSettings.InstalledPrinters.Count - 1
            sPtr = Printing.PrinterSettings.InstalledPrinters.Item(i)
            cboPrinteri.Items.Add(sPtr)
        Next i
        s = Nothing
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Not txtOrgEd.Text.Trim = "" Then
            ' The list is refilled only when the trimmed unit differs from the last loaded one,
            ' which avoids repeated procedure calls for the same value.
            If Not ((txtOrgEd.Text.Trim) = (bPretOrgEd.Trim)) Then
                ' The unit text is passed to sp_Pregl_WhmLokacii as the Sifra_OE parameter.
                lstIzborLokac.PopolLstOdProcedura("sp_Pregl_WhmLokacii", "Sifra_OE",
                txtOrgEd.Text, 1, 2)
                bPretOrgEd = txtOrgEd.Text
            End If
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' This runs on every repaint, before the base painting.
        lstIzborLokac.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub
End Class
