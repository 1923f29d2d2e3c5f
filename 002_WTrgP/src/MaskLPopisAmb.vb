' Edits a BazaLPopisAmb object through two header fields and an editable grid of rows. When the
' object raises DodeliOdObj, or OdPocetok resets it, MojLPopis_DodeliOdObj copies the header and
' StavkiLPopis into the form and rebuilds the grid. Header fields write back to the object on
' Validated. Rows are written back only when the base class calls DrugoProveriAkc, which checks
' the grid and rebuilds the item array from it. Focus moving between header and grid editors sets
' bGridAktiven, which MozePreviewNavig reads.
Option Strict On
Option Explicit On 
Public Class MaskLPopisAmb
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents, so assigning it in the constructor is what connects
    ''' MojLPopis_DodeliOdObj to the object's DodeliOdObj event.
    ''' </summary>
    Private WithEvents MojLPopis As BazaLPopisAmb

    ''' <summary>
    ''' True while a grid editor has focus and False while a header field has it; it is set by the
    ''' Enter handlers added in DodajHandleri.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private lblDatum As New Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtImeAmb As New OpstTextBox
    Private WithEvents txtSifAmb As New TugaSifra("KatAmb", 6, txtImeAmb)
    Private WithEvents txtKolicina As New NumTextBox
    Private txtSoGAmb As New StrTextBox(1, "DN")
    Private txtSifGAmb As New OpstTextBox
    Private WithEvents lstLPopis As NasLstEd

    Private grboxOsn As New GroupBox

    ''' <summary>
    ''' Working copy of the rows. MojLPopis_DodeliOdObj fills it from the object, and ProveriStavki
    ''' rebuilds it from the grid before handing it back.
    ''' </summary>
    Private Stavki As LPopis()
    Private sPoraka As String = ""
    ''' <summary>
    ''' Holds a grid row number to jump to, and 0 means no jump is pending. VidiOdisNaLin acts on it
    ''' when the quantity editor is entered, and every move to a new row clears it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0

    Public Sub New(ByVal LokObj As BazaLPopisAmb, ByVal AktMoznost As String)
        MyBase.New(CType(LokObj, BazaOpstObj), False, AktMoznost)
        InitializeComponent()

        MojLPopis = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontTekNumGolem As Font = New Font(TekProm.fontTekNum, 10)
        Dim fontTekProstGolem As Font = New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPole("m-datpopis", 8, lblDatum, txtDatum)
        ZavrsiGroup(424)

        NovBezGroup()
        ' The column order set below (art, imeart, sogamb, kol, gamb) is the order of the five
        ' cells that MojLPopis_DodeliOdObj passes to DodajRedica.
        lstLPopis = New NasLstEd("lpop", 12, 120, 550, 370, Nothing, True, fontTekNumGolem, fontTekProstGolem)
        With lstLPopis

            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("m-ambal"), txtSifAmb, 70, False, AddressOf Me.txtSifraAmb_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeAmb, 280, True)
            .DodajKolona("sogamb", resTek.GetStrRob("so-gamb"), txtSoGAmb, 40, False, AddressOf txtSoGAmb_Izlez)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 80, False)
            ' The gamb column is given width 0. ProveriStavki never reads it back and recomputes
            ' the value through PopolniGAmb instead.
            .DodajKolona("gamb", resTek.GetStrRob("p-gambalaza"), txtSifGAmb, 0, True)
            ' Starts the grid with one empty row for entry.
            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstLPopis, txtSifAmb, txtImeAmb, txtSoGAmb, txtKolicina, txtSifGAmb})
        txtDatum.DelOdKluc = True
        txtSifOE.DelOdKluc = True

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtDatum.Enter, AddressOf Pole_Enter
        AddHandler txtSifAmb.Enter, AddressOf Pole_Enter1
        AddHandler txtImeAmb.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtSifGAmb.Enter, AddressOf Pole_Enter1
        AddHandler txtSoGAmb.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Row-change callback. It calls ForsCepnat on the object and always returns True, so moving to
    ''' another row is never refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojLPopis.ForsCepnat()
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE

    End Sub
    Protected Overrides Sub OdPocetok()


        ' Odnovo resets the object. The form is then refilled directly, so the screen shows the
        ' reset state.
        MojLPopis.Odnovo()

        MojLPopis_DodeliOdObj()

        ' Focus is set only when the field can accept it.
        If Me.txtSifOE.Visible And Me.txtSifOE.Enabled Then
            Me.ActiveControl = txtSifOE
        End If

    End Sub
    Private Sub MojLPopis_DodeliOdObj() Handles MojLPopis.DodeliOdObj
        txtSifOE.Text = MojLPopis.Sifra_OE
        txtDatum.Value = Konv.ObjVoDate(MojLPopis.Datum)

        Dim j, I As Integer
        With MojLPopis
            ' UBound gives the last index, so three items give j = 2, ReDim Stavki(2) and a copy
            ' of 3 elements. An empty array gives j = -1, and then nothing is copied and the loop
            ' does not run.
            j = UBound(.StavkiLPopis)
            ReDim Stavki(j)
            Array.Copy(.StavkiLPopis, Stavki, j + 1)
        End With

        ' The grid is cleared and refilled inside PocniCrtanje and ZavrsiCrtanjeBezFokus, and
        ' PocniBezFokus restarts it without taking focus away from where the form put it.
        lstLPopis.PocniCrtanje()
        lstLPopis.BrisiLista()
        For I = 0 To j
            Dim lin(4) As String
            lin(0) = Stavki(I).Sifra_Amb
            lin(1) = Stavki(I).ImeAmb
            lin(2) = Stavki(I).So_GAmb
            lin(3) = Convert.ToString(Stavki(I).Kolicina)
            lin(4) = Stavki(I).Sifra_GAmb
            lstLPopis.DodajRedica(lin)

        Next
        ' A trailing empty row is kept after the loaded items so a new item can be typed.
        lstLPopis.DodajRedica()
        lstLPopis.ZavrsiCrtanjeBezFokus()
        lstLPopis.PocniBezFokus()

    End Sub

    ''' <summary>
    ''' Base-class hook for accepting the form. Returning False from ProveriStavki blocks acceptance
    ''' and leaves the error shown.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Vraka As Boolean
        Vraka = ProveriStavki()
        Return Vraka
    End Function


    Private Function ProveriStavki() As Boolean
        Dim i, j, ind As Integer
        j = lstLPopis.BrojNaRedici

        ' The error mark and status panel are cleared first so a message from an earlier failed
        ' check does not remain.
        GreskaProv.SetError(lstLPopis, "")
        oForm.staPrv.Panels.Item(0).Text = ""
        ' The check runs only when there is at least one row.
        If j > 0 Then

            For i = 1 To j
                Dim sifar As String = lstLPopis.Pole("art", i).Trim
                Dim kolic As Decimal = Konv.TxtVoDec(lstLPopis.Pole("kol", i))
                ' Only a row with no code but a nonzero quantity fails. A fully empty row, such as
                ' the trailing entry row, passes and is dropped below.
                If sifar = "" And kolic <> 0 Then
                    Me.ActiveControl = lstLPopis
                    sPoraka = Convert.ToString(i) + ": " + resTek.GetStrRob("p-art") + " ?!"
                    GreskaProv.SetError(lstLPopis, sPoraka)
                    oForm.staPrv.Panels.Item(0).Text = sPoraka
                    Return False
                End If
            Next i
        End If

        ' Grid rows are numbered from 1 in Pole, while Stavki is indexed from 0. That is why the
        ' loop below reads row i + 1 into slot ind.
        ReDim Stavki(-1)
        If j > 0 Then

            ' The array is sized for every row, with one spare slot, and then trimmed. For
            ' example, with 4 rows where rows 2 and 4 have no code, ind ends at 1 and Stavki keeps
            ' 2 items. If no row has a code, ind stays -1 and the array becomes empty.
            ReDim Stavki(j)
            ind = -1 'Sifra index

            For i = 0 To j - 1
                If lstLPopis.Pole("art", i + 1).Trim <> "" Then
                    ind = ind + 1

                    Stavki(ind).Sifra_Amb = lstLPopis.Pole("art", i + 1).Trim
                    Stavki(ind).Kolicina = Konv.TxtVoDec(lstLPopis.Pole("kol", i + 1))
                    Stavki(ind).So_GAmb = lstLPopis.Pole("sogamb", i + 1).Trim
                    ' The stored value is looked up from the code only when the sogamb cell is
                    ' exactly "D". Any other value stores an empty string.
                    If lstLPopis.Pole("sogamb", i + 1).Trim = "D" Then
                        Stavki(ind).Sifra_GAmb = PopolniGAmb(lstLPopis.Pole("art", i + 1).Trim)
                    Else
                        Stavki(ind).Sifra_GAmb = ""
                    End If

                End If

            Next i
            ReDim Preserve Stavki(ind)
            MojLPopis.StavkiLPopis = Stavki

        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns False while a grid editor has focus, so this navigation is offered only while a
    ''' header field is active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Header values reach the object as soon as each field validates, independent of the grid
    ''' check.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojLPopis.Sifra_OE = txtSifOE.Text
    End Sub
    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojLPopis.Datum = txtDatum.Value
    End Sub

    ''' <summary>
    ''' Exit check for the code column. It warns when the typed code already appears on another row,
    ''' for example row 2 when typing on row 5 gives "Linija 2". It still returns True, so
    ''' duplicates are allowed.
    ''' </summary>
    Private Function txtSifraAmb_Izlez() As Boolean
        Dim i As Integer
        If ProvIstiArt(txtSifAmb.Text.Trim, lstLPopis.TekovnaRedica, i) Then
            Msg.Kazi("amb-poveke-stv", "." & txtSifAmb.Text & " Linija " & i.ToString)
        End If
        Return True
    End Function

    Private Function txtSoGAmb_Izlez() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Loads the record with PodigniOpcii.Postoecki and returns its Sifra_GAmb trimmed, or an empty
    ''' string when Podigni reports failure.
    ''' </summary>
    Private Function PopolniGAmb(ByVal SifAmb As String) As String
        Dim AmbalObj As BazaAmbal = New BazaAmbal()
        Dim wPoraka As Greski
        Dim aaa As Boolean
        aaa = AmbalObj.Podigni(SifAmb, PodigniOpcii.Postoecki, wPoraka)
        If aaa = True Then
            Return AmbalObj.Sifra_GAmb.Trim()
        End If
        Return ""
    End Function
    Private Sub lstLPopis_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstLPopis.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub

    Private Sub txtKolicina_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicina.Enter
        VidiOdisNaLin()
    End Sub

    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstLPopis.OdiNaRedicaKolona(bImaDaOdisNaLin, "kol")
            bImaDaOdisNaLin = 0
        End If
    End Sub
    ''' <summary>
    ''' Returns True with KadeDupla set to the first other row holding the same code. The current
    ''' row NaKojaRedica is skipped, and KadeDupla is left unchanged when no match is found.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean

        ' A blank code is never reported as a duplicate, so empty rows do not trigger the warning.
        If wSifArt = "" Then
            Return False
        End If
        Dim k As Integer
        Dim ww As String
        With lstLPopis
            For k = 1 To .BrojNaRedici
                ' The cell is trimmed before it is compared against the trimmed code.
                ww = .Pole("art", k).Trim
                If ww = wSifArt Then
                    If k <> NaKojaRedica Then
                        KadeDupla = k
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function


    Protected Overrides Sub CistPregled()
        IzvMatic.PreglLPopisAmb("G")
    End Sub

    ''' <summary>
    ''' Returns 18 menu keys in display order, with empty entries placed among them.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Vrati As String()
        Vrati = New String() {"a-popis", _
                                "", _
                                "a-lpopis", _
                                "a-rpopis", _
                                "a-zpopis", _
                                "a-opopis", _
                                "", _
                                 "a-kusok_visok_popis", _
                                 "a-zaliha_popis", _
                                 "", _
                                "a-od-scanpal", _
                                "a-art_popis", _
                                "a-art_vo_popis", _
                                "a-lista_popis", _
                                "", _
                                "a-sostart", _
                                "a-tekzal", _
                                "a-kartart"}
        Return Vrati
    End Function

End Class
