''' <summary>
''' Edits one group record: a code field, a name field and a checked list of entries that belong to
''' the group. The record object raises DodeliOdObj whenever its values should be shown, and
''' MojGrPat_DodeliOdObj copies its code, name and entry array into the controls. Edits flow back
''' one field at a time, because each Validated handler writes its control's value into the same
''' object. OdPocetok resets the object with Odnovo and then refills the controls from it.
''' </summary>
Public Class MaskGrPat

    Dim WithEvents txtSifra As Kluc
    Dim bGridAktiven As Boolean = False
    Dim WithEvents MojGrPat As BazaGrPat

    Dim GreskaProv As New ErrorProvider
    Dim lblSifra, lblIme, lblImePat As New Label
    Dim WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Dim grboxOsn As New GroupBox()
    Dim sPoraka As String = ""
    Dim WithEvents lstPat As New OpstChkListBox
    Dim sPat() As String

    Public Sub New(ByVal LokObj As BazaGrPat, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MojGrPat = LokObj
        txtSifra = New Kluc("GrPat", 6, MojGrPat, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontTekProk As Font = New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl() = Me
        OpstiPodatociForma("p-gr_orged", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole(AltIm.NajdiOpcImeMaska("p-gr_pat"), 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)

        NovBezGroup()
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-patnik"), 15, lblImePat, lstPat)

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        lstPat.Height = 220
        lstPat.Width += 100
        lstPat.PopolniLista("Patnici")
    End Sub

    Protected Overrides Sub OdPocetok()

        MojGrPat.Odnovo()
        MojGrPat_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If

    End Sub

    Private Sub MojGrPat_DodeliOdObj() Handles MojGrPat.DodeliOdObj
        With MojGrPat
            Dim iBrPat As Integer = UBound(.Patnici)
            ' With UBound as the top index, three entries give UBound 2, so ReDim sPat(2) makes
            ' three slots and Array.Copy copies iBrPat + 1 = 3 items. The form keeps its own copy
            ' in sPat instead of the object's array.
            ReDim sPat(iBrPat)
            txtSifra.Text = .Sif_GrPat
            txtIme.Text = .ImeGrPat
            Array.Copy(.Patnici, sPat, iBrPat + 1)
        End With
        lstPat.CekirajOdLista(sPat)
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrPat.ImeGrPat = txtIme.Text
    End Sub

    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        ReDim sPat(0)
        sPat = lstPat.DajListaCekirani()
        ' The object receives the array of checked entries from the list, not the entries it held
        ' before, so unchecking an entry removes it from the record.
        MojGrPat.Patnici = sPat
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Return True

    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregorged", "a-orged"}
    End Function

End Class
