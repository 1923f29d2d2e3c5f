''' <summary>
''' Edits a list of rows that pair a code with an article code, held by a BazaArtMapImport object
''' and shown in a three-column editable grid. When the object raises DodeliOdObj, or after Odnovo
''' in OdPocetok, its Stavki array is copied and written into the grid row by row, followed by one
''' empty row for new input. On acceptance, DrugoProveriAkc rejects the grid if two rows share both
''' code and article code. Otherwise it packs each row with a non-empty code back into Stavki and
''' hands that array to the object. Once focus enters a grid editor, a flag turns preview navigation
''' off.
''' </summary>
Public Class MaskArtMapImport

    Dim WithEvents MojAvtSifra_ArtMap As BazaArtMapImport
    Dim bGridAktiven As Boolean = False
    Dim GreskaProv As New ErrorProvider()
    Dim grboxOsn As New GroupBox
    Dim WithEvents lstSostav As NasLstEd
    ''' <summary>
    ''' Local working copy of the rows; filled from the object on load and rebuilt from the grid on
    ''' acceptance before being handed back to it.
    ''' </summary>
    Dim Stavki() As BazaArtMapImport.StrMapArt
    Dim txtImeArt As New OpstTextBox
    Dim WithEvents txtSifra As New OpstTextBox
    ''' <summary>
    ''' txtImeArt is passed to this lookup and is also the editor of the ImeArt column, so both
    ''' refer to the same box.
    ''' </summary>
    Dim WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, txtImeArt, GreskaProv, True)
    Dim sPoraka As String = ""

    Sub New(ByVal LokObj As BazaArtMapImport, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()

        MojAvtSifra_ArtMap = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim iFontHei As Integer = 10
        Dim fontGolemFed As Font
        Dim fontGolem As Font
        fontGolemFed = New Font(TekProm.fontTekNum, iFontHei)
        fontGolem = New Font(TekProm.fontTek, iFontHei)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()
        lstSostav = New NasLstEd("sostav", 30, 80, 650, 370, Nothing, True, fontGolemFed, fontGolem)
        With lstSostav
            .PocniCrtanje()
            .DodajKolona("Sifra", resTek.GetStrRob("m-sifra"), txtSifra, 80, False, Nothing)
            .DodajKolona("Sifra_Art", resTek.GetStrRob("p-art"), txtSifra_Art, 80, False, Nothing)
            .DodajKolona("ImeArt", resTek.GetStrRob("Ime"), txtImeArt, 250, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is registered as the grid's row-change callback; it only calls
            ' ForsCepnat on the object and returns True.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With
        ' The editor boxes handed to DodajKolona are placed on the form next to the grid.
        Me.Controls.AddRange(New Control() {lstSostav, txtSifra, txtSifra_Art, txtImeArt})
        NapolnigridNaVlez()
    End Sub

    Private Sub DodajHandleri()

        AddHandler txtSifra.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojAvtSifra_ArtMap.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        MojAvtSifra_ArtMap.SebePodigni()
    End Sub

    Protected Overrides Sub OdPocetok()
        MojAvtSifra_ArtMap.Odnovo()

        ' Calling the handler directly refills the grid from the object after Odnovo, the same way
        ' the DodeliOdObj event does.
        MojAvtSifra_ArtMap_DodeliOdObj()
    End Sub
    Private Sub MojAvtSifra_ArtMap_DodeliOdObj() Handles MojAvtSifra_ArtMap.DodeliOdObj
        Dim bi As Integer
        Dim i As Integer

        With MojAvtSifra_ArtMap

            ' UBound of an empty array is -1, so bi = -1 gives an empty copy, the loop does not
            ' run and the grid ends with only the blank row.
            bi = UBound(.Stavki)
            ReDim Stavki(bi)
            ' Copies bi + 1 elements, the full length; for example, UBound 4 copies five items.
            System.Array.Copy(.Stavki, Stavki, bi + 1)

            'Prik stavki
            Dim top As String()

            With lstSostav
                .PocniCrtanje()
                .BrisiLista()
                For i = 0 To bi
                    Dim stTop(2) As String
                    stTop(0) = Stavki(i).Sifra
                    stTop(1) = Stavki(i).Sifra_art
                    stTop(2) = Stavki(i).ImeArt
                    top = stTop
                    .DodajRedica(top)
                Next
                ' One extra empty row is always appended after the loaded ones so a new entry can
                ' be typed.
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With
        End With

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim lRes As Boolean
        lRes = ProveriStavki()

        Return lRes
    End Function

    Private Function ProveriStavki() As Boolean
        Dim i, iSled As Integer
        Dim sSifra_Art, sSifra_Art_Sled As String
        Dim sSifra, sSifra_Sled As String
        Dim brr As Integer
        Dim iCnt As Integer
        Dim bi As Integer
        brr = lstSostav.BrojNaRedici

        ' Grid rows are numbered from 1 to BrojNaRedici. Each row with a code is compared with
        ' every later row; rows with an empty code take no part as the first of a pair.
        For i = 1 To brr 'Izminuvame se stavki
            sSifra = lstSostav.Pole("Sifra", i).Trim
            sSifra_Art = lstSostav.Pole("Sifra_Art", i).Trim
            If sSifra <> "" Then
                For iSled = i + 1 To brr
                    sSifra_Sled = lstSostav.Pole("Sifra", iSled).Trim
                    sSifra_Art_Sled = lstSostav.Pole("Sifra_Art", iSled).Trim
                    ' A duplicate needs both trimmed values equal: rows 2 and 5 both holding code
                    ' A1 with article 100 show IstiRedovi with "r. 2, 5" and stop acceptance,
                    ' while A1/100 and A1/200 pass.
                    If sSifra = sSifra_Sled AndAlso sSifra_Art = sSifra_Art_Sled Then
                        Msg.Por("IstiRedovi", "r. " & i.ToString & ", " & iSled.ToString)
                        Return False
                    End If
                Next
            End If
        Next

        ' Starts empty so that, with no grid rows, the object receives an empty array.
        ReDim Stavki(-1)
        If brr > 0 Then

            ' Sized for the worst case of brr + 1 slots, then cut down to the rows actually kept.
            ReDim Stavki(brr)

            iCnt = -1

            For i = 1 To brr
                ' Only rows with a non-empty code are kept, packed from index 0 in grid order.
                If lstSostav.Pole("Sifra", i).Trim <> "" Then
                    iCnt = iCnt + 1
                    bi = iCnt
                    Stavki(bi).Sifra = lstSostav.Pole("Sifra", i).Trim
                    Stavki(bi).Sifra_art = lstSostav.Pole("Sifra_Art", i).Trim
                    Stavki(bi).ImeArt = lstSostav.Pole("ImeArt", i).Trim
                End If
            Next

            ' iCnt is the last filled index; if no row had a code, it stays -1 and the array
            ' becomes empty.
            ReDim Preserve Stavki(iCnt)
        End If
        MojAvtSifra_ArtMap.Stavki = Stavki
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused once focus has entered a grid editor.
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim sostavi(1) As String
        sostavi(0) = "a-avtkont"
        sostavi(1) = "a-ktoan"
        Return sostavi
    End Function

    Private Sub PrikDodPolinja()

    End Sub

    Private Sub NapolnigridNaVlez()

    End Sub
End Class
