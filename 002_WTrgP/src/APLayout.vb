' Two editing forms built on MaskOpst: MaskLayOut edits a layout's header (code, name and two
' parameter strings), and MaskLayOutElem edits the units that belong to one layout code, using an
' editable grid. Each form holds a WithEvents data object. Its DodeliOdObj event pushes the
' object's values into the controls, and Validated handlers write edited text back one field at a
' time. OdPocetok resets the object with Odnovo and then refills the controls by calling the
' handler directly. In the element form, grid rows reach the data object only through
' ProveriStavki, which DrugoProveriAkc runs once a layout code has been entered.
Option Explicit On 

Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class MaskLayOutElem
    Inherits MaskOpst

    Private WithEvents MojLayOutElem As BazaLayOutElem

    ''' <summary>
    ''' True while focus is in the unit code or unit name editors of the grid, and false after
    ''' entering the layout code box; MozePreviewNavig reads it to block preview navigation while
    ''' the grid is being edited.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Working copy of the element rows: filled from the data object when it is displayed, and
    ''' rebuilt from the grid in ProveriStavki before being handed back to the object.
    ''' </summary>
    Private Stavki() As BazaLayOutElem.StaLayOutElem

    Public Sub New(ByVal LokObj As BazaLayOutElem, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        MojLayOutElem = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontNum = New Font(TekProm.fontTekNum, 12)
        Dim fontTek = New Font(TekProm.fontTek, 12)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.NovGroup(Me.grboxOsn)
        Me.DodPoleOpis(AltIm.NajdiOpcImeMaska("m-layout"), 4, _
                    lblSifra_LayOut, txtSifra_LayOut, lblImeLayOut, 30)
        ZavrsiGroup(624)

        ' The grid sits below the layout code label (its Top plus 55). Only the code column gets
        ' an exit check, txtSifra_LayOutUnit_Izlez, which catches duplicates; the name column has
        ' none.
        lstLayOutElem = New NasLstEd("KatPodSifra", 15, lblSifra_LayOut.Top + 55, 430, 400, Nothing, True, fontNum, fontTek)
        With Me.lstLayOutElem
            .PocniCrtanje()
            .DodajKolona("sifra", modPrv.resTek.GetStrRob("m-sif_layout_unit"), txtSifra_LayOutUnit, 160, False, AddressOf txtSifra_LayOutUnit_Izlez)
            .DodajKolona("ime", modPrv.resTek.GetStrRob("m-ime_layout_unit"), txtImeLayOutUnit, 360, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed becomes the row-change callback, so a row whose code is blank or
            ' non-positive is emptied when the cursor moves on.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            Me.DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstLayOutElem, txtSifra_LayOutUnit, txtImeLayOutUnit})

        txtSifra_LayOut.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Runs when leaving the unit code cell. A code already present on another row is reported with
    ''' that row's number, and both editors are cleared. It always returns True, so leaving the cell
    ''' is never refused.
    ''' </summary>
    Private Function txtSifra_LayOutUnit_Izlez() As Boolean
        Dim ValNaRed As Integer

        Dim wSifra As String = Me.txtSifra_LayOutUnit.Text.Trim
        If ProvIstiArt(wSifra, Me.lstLayOutElem.TekovnaRedica, ValNaRed) Then
            Msg.Kazi("podatok-poveke-stv", ".Linija " & ValNaRed.ToString)
            Me.txtSifra_LayOutUnit.Text = ""
            Me.txtImeLayOutUnit.Text = ""
        End If

        Return True
    End Function

    Private Sub DodajHandleri()
        AddHandler Me.txtSifra_LayOut.Enter, AddressOf Pole_Enter
        AddHandler Me.txtSifra_LayOutUnit.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtImeLayOutUnit.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' If the code editor's text does not convert to a positive number (for example blank or "0"),
    ''' the code and name cells of row OdRed are cleared.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean
        If Konv.TxtVoInt(Me.txtSifra_LayOutUnit.Text) <= 0 Then
            Me.lstLayOutElem.Stavi("sifra", OdRed, "")
            Me.lstLayOutElem.Stavi("ime", OdRed, "")
        End If

        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtSifra_LayOut 'Zatoa sto generalno na loadot taj kontrol se rabotel na forma refresh
    End Sub

    ''' <summary>
    ''' Matches the 550 height passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Protected Overrides Sub OdPocetok()
        Me.MojLayOutElem.Odnovo()
        Me.MojLayOutElem_DodeliOdObj()

        If Me.txtSifra_LayOut.Visible And Me.txtSifra_LayOut.Enabled Then
            Me.ActiveControl = Me.txtSifra_LayOut
        End If
        Me.lblImeLayOut.Text = ""
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the data object's items, then appends one empty row after them.
    ''' </summary>
    Private Sub MojLayOutElem_DodeliOdObj() Handles MojLayOutElem.DodeliOdObj
        Dim maksi As Integer
        With Me.MojLayOutElem
            If .Sifra_LayOut = 0 Then
                Me.txtSifra_LayOut.Text = ""
            Else
                Me.txtSifra_LayOut.Text = Konv.ObjVoStr(.Sifra_LayOut)
            End If

            ' UBound of an empty array is -1, so maksi = -1 gives an empty Stavki and the loop
            ' below adds no rows. With three stored items, maksi = 2 and three elements are
            ' copied.
            maksi = UBound(.StavkiLayOutElem)
            ReDim Me.Stavki(maksi)
            Array.Copy(.StavkiLayOutElem, Me.Stavki, maksi + 1)

        End With
        Me.lstLayOutElem.PocniCrtanje()
        Me.lstLayOutElem.BrisiLista()

        Dim WRow() As String
        For i As Integer = 0 To maksi
            Dim ii As Integer = i
            WRow = New String() {Convert.ToString(Me.Stavki(ii).Sifra_LayOutUnit), Me.Stavki(ii).Ime_LayOutUnit}
            Me.lstLayOutElem.DodajRedica(WRow)
        Next

        Me.lstLayOutElem.DodajRedica() 'Disabled red bez nikakvi podatoci
        If Not Me.lstLayOutElem.IsDisposed Then
            Me.lstLayOutElem.ZavrsiCrtanjeBezFokus()
            Me.lstLayOutElem.PocniBezFokus()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a layout code has been typed. Only then does ProveriStavki run
    ''' (AndAlso short-circuits) and copy the grid rows to the data object. ProveriStavki always
    ''' returns True, so the result depends on the code box alone.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bOtkazi As Boolean = False

        If Me.txtSifra_LayOut.Text.Trim <> "" Then
            bOtkazi = True
        End If

        'Redici
        If bOtkazi AndAlso Me.ProveriStavki Then
            bOtkazi = True
        End If

        Return bOtkazi
    End Function

    ''' <summary>
    ''' Collects the grid rows that have a non-zero code into Stavki, closing up the gaps but
    ''' keeping each row's 1-based grid position in rbr_LayOutUnit. Example: rows with codes 5,
    ''' blank, 7 give brstv = 1 and two items, with rbr 1 and 3.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim sif As Integer
        Dim brstv As Integer
        Dim i As Integer
        Dim BrStavki As Integer = Me.lstLayOutElem.BrojNaRedici

        brstv = -1

        Me.GreskaProv.SetError(Me.lstLayOutElem, "")

        oForm.staPrv.Panels(0).Text = ""
        ' Starts from an empty array. If the grid has no rows, Stavki stays empty and the data
        ' object's items are left unchanged.
        ReDim Stavki(-1)

        If BrStavki > 0 Then
            ReDim Me.Stavki(BrStavki)
            For i = 0 To BrStavki - 1
                ' Grid rows are addressed from 1, so loop index i maps to row i + 1.
                sif = Konv.ObjVoInt(Me.lstLayOutElem.Pole("sifra", i + 1).Trim)
                If sif <> 0 Then
                    brstv += 1
                    Me.Stavki(brstv).Sifra_LayOut = Konv.ObjVoInt(Me.txtSifra_LayOut.Text.Trim)
                    Me.Stavki(brstv).Sifra_LayOutUnit = sif
                    Me.Stavki(brstv).Ime_LayOutUnit = Konv.ObjVoStr(Me.lstLayOutElem.Pole("ime", i + 1).Trim)
                    Me.Stavki(brstv).rbr_LayOutUnit = Konv.ObjVoInt(i + 1)
                End If
            Next
            ' Trims the array to the rows kept. When no row had a code, brstv is still -1 and
            ' Stavki ends up empty.
            ReDim Preserve Me.Stavki(brstv)
            Me.MojLayOutElem.StavkiLayOutElem = Stavki
        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Stores the typed layout code in the data object; TxtVoInt converts the text.
    ''' </summary>
    Private Sub txtSifra_LayOut_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_LayOut.Validated
        Me.MojLayOutElem.Sifra_LayOut = Konv.TxtVoInt(Me.txtSifra_LayOut.Text)
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglLayOutElem("G")
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-preggr", "a-podgr", "a-pregpgr"}
    End Function

    ''' <summary>
    ''' Searches rows 1 to BrojNaRedici for a code cell whose text equals wSifra exactly, skipping
    ''' row NaKojaRedica. This is a string comparison, so "05" and "5" differ. The first matching
    ''' row is returned through KadeDupla. Blank input is never treated as a duplicate.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifra As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        If wSifra = "" Then Return False

        Dim i As Integer
        Dim wsif As String

        With Me.lstLayOutElem
            For i = 1 To lstLayOutElem.BrojNaRedici
                wsif = .Pole("sifra", i)
                If wsif = wSifra Then  'Dupla artikal sifra ili barkod
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With

        Return False
    End Function
End Class

Partial Public Class MaskLayOut
    Inherits MaskOpst

    Private WithEvents MojLayOut As BazaLayOut

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaLayOut, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        MojLayOut = LokObj
        ' txtSifra becomes a Kluc built with the data object and the first, previous, next and
        ' last buttons. Its length of 4 matches the code field width given to DodPole.
        Me.txtSifra = New Kluc("LayOut", 4, MojLayOut, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(Me.grboxOsn)
        DodPole(AltIm.NajdiOpcImeMaska("m-sif_layout"), 4, lblSifra, txtSifra)
        DodPole(AltIm.NajdiOpcImeMaska("m-ime_layout"), 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtSifra 'Zatoa sto generalno na loadot taj kontrol se rabotel na forma refresh
    End Sub

    Protected Overrides Sub OdPocetok()
        Me.MojLayOut.Odnovo()
        Me.MojLayOut_DodeliOdObj()

        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Copies all four layout fields from the data object into their text boxes.
    ''' </summary>
    Private Sub MojLayOut_DodeliOdObj() Handles MojLayOut.DodeliOdObj
        With Me.MojLayOut
            Me.txtSifra.Text = Konv.ObjVoStr(.Sifra_LayOut)
            Me.txtIme.Text = .Ime_Layout
            Me.txtParamLayout1.Text = .ParamLayout1
            Me.txtParamLayout2.Text = .ParamLayout2
        End With
    End Sub

    ''' <summary>
    ''' A blank or zero code is rejected: the box is cleared, the data object is reset with Odnovo,
    ''' and focus returns with the text selected, ready for a new code.
    ''' </summary>
    Private Sub txtSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated
        If Me.txtSifra.Text.Trim = "" OrElse _
            Konv.ObjVoInt(Me.txtSifra.Text.Trim) = 0 Then
            Me.txtSifra.Text = ""
            Me.txtSifra.Focus()
            Me.MojLayOut.Odnovo()
            Me.txtSifra.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Each Validated handler writes one edited text box straight back to the matching property of
    ''' the data object.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        Me.MojLayOut.Ime_Layout = Me.txtIme.Text
    End Sub

    Private Sub txtParamLayout1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamLayout1.Validated
        Me.MojLayOut.ParamLayout1 = Me.txtParamLayout1.Text
    End Sub

    Private Sub txtParamLayout2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParamLayout2.Validated
        Me.MojLayOut.ParamLayout2 = Me.txtParamLayout2.Text
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglLayOut("G")
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-preggr", "a-podgr", "a-pregpgr"}
    End Function
End Class
