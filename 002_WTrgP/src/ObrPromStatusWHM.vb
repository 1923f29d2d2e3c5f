' Moves stock of one article in one organisational unit to a new status or to a new warehouse
' location, with the mode fixed by the constructor's StatLokac value. The header fields choose the
' unit, the article, and the current status or location. cmdPrikazi_Click checks them, and
' NapolniGrid then loads the matching stock rows into the lstStavki grid. There the user enters a
' new quantity, or a new number of packs, and a new status or location for each row.
' IzvrsiObrabotka turns each changed row into a pair of stock lines, one out of the old state and
' one into the new. AzurirajPromStatus looks up the document settings and writes the header and
' lines in one transaction on the shared connection cn, then the form is reset.
Option Strict Off
Imports System.Data.SqlClient
Public Class ObrPromStatusWHM
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Shared by the article, status and location lookup fields to show their validation errors;
    ''' NacrtajEkran binds it to this form.
    ''' </summary>
    Private GreskaProv As ErrorProvider = New ErrorProvider
    Private lblImeOe As New Label
    Private lblSifOe As New Label
    Private lblLista As New Label
    ''' <summary>
    ''' Lookup field for the unit code, three characters wide. Its description is written into
    ''' lblImeOe, and it is passed no error provider.
    ''' </summary>
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblStatus As New Label
    Private lblImeStatus As New Label
    ''' <summary>
    ''' Header status for the "S" mode. In IzvrsiObrabotka a grid row is posted only when its sts
    ''' cell differs from this value.
    ''' </summary>
    Private WithEvents txtStatus As TugaSifra = New TugaSifra("KatStatus", 3, lblImeStatus, GreskaProv, False)
    Private lblLokac As New Label
    Private lblImeLokac As New Label
    ''' <summary>
    ''' Header location for the "L" mode. In IzvrsiObrabotka a grid row is posted only when its
    ''' lokac cell differs from this value.
    ''' </summary>
    Private WithEvents txtLokac As TugaSifra = New TugaSifra("WhmLokacija", 10, lblImeLokac, True, GreskaProv, False)
    Private WithEvents cmdPrikazi As New System.Windows.Forms.Button
    ''' <summary>
    ''' Set to True when focus enters one of the grid editors and to False when it enters a header
    ''' field or the button. MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private resMat As ResN = ResNasi.ResMatDaj           'Resursi ---    Materijalno Knovodstvo
    Private WithEvents txtLokacID As New WTrgP.OpstTextBox
    Private WithEvents txtLot As New WTrgP.OpstTextBox
    Private WithEvents txtRokRed As New WTrgP.OpstTextBox
    Private WithEvents txtKolic As New WTrgP.NumTextBox
    Private WithEvents txtPloviImeSts As New WTrgP.OpstTextBox
    ''' <summary>
    ''' In-grid lookup for the new status. The name it resolves goes into the txtPloviImeSts editor,
    ''' which backs the imests column.
    ''' </summary>
    Private WithEvents txtPloviKatSts As New WTrgP.TugaSifra("KatStatus", 2, txtPloviImeSts, Nothing)
    Private WithEvents txtPloviImeLokac As New WTrgP.OpstTextBox
    ''' <summary>
    ''' In-grid lookup for the new location. It fills txtPloviImeLokac, which is not attached to any
    ''' grid column.
    ''' </summary>
    Private WithEvents txtPloviLokac As New WTrgP.TugaSifra("WhmLokacija", 10, txtPloviImeLokac, True, Nothing)
    Private WithEvents txtPakuv As New WTrgP.NumTextBox("+0")
    Private WithEvents txtKolicNov As New WTrgP.NumTextBox
    Private WithEvents txtPakuvNov As New WTrgP.NumTextBox("+0")
    Private WithEvents txtFaktor As New WTrgP.NumTextBox("+0")
    Private WithEvents txtOpis As New WTrgP.StrTextBox(30, "", True, Nothing)
    ''' <summary>
    ''' Created in NacrtajGrid rather than here, because its constructor needs the fonts and the
    ''' localized title built there.
    ''' </summary>
    Private WithEvents lstStavki As WTrgP.NasLstEd
    Public Structure ZaMagStavr
        Dim Sifra_Art As String
        Dim SpecOzn As String
        Dim Kolicina As Decimal
        Dim Lot As String
        Dim Paketi As Decimal
        Dim Lokacija As String
        Dim Sifra_KatPak As String
        Dim Sifra_KatStatus As String
        Dim RokRed As String        'MagStavr-sp_ZacuvajMagStavr  - TIP DATETIME  ZA SQL 2000
        Dim Rbr As Integer
        Dim VlIzl As String
        Dim ImeArt As String
        Dim Sifra_Oe_Whm As String
        Dim AltSerBr As String
        Dim SSCC_Oznaka As String
    End Structure
    ''' <summary>
    ''' "S" selects status mode and "L" selects location mode. It decides the title, the header
    ''' field, the column layout and the row filter in IzvrsiObrabotka.
    ''' </summary>
    Private wStatLokac As String = "S"
    Private WithEvents txtSSCC As New WTrgP.OpstTextBox
    ''' <summary>
    ''' The optional StatLokac keeps status mode as the default.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, Optional ByVal StatLokac As String = "S")
        MyBase.New("", AktMoznost)
        Me.InitializeComponent()
        Me.wStatLokac = StatLokac
    End Sub
    ''' <summary>
    ''' Only "S" yields the status title; every other value yields the location title.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        If wStatLokac = "S" Then
            Return "PROMENA NA STATUS"
        Else
            Return "PROMENA NA LOKACIJA"
        End If
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Lays out the header: the unit and article fields, then either the location field (when the
    ''' mode is "L") or the status field, then the Prikazi button, followed by the grid.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        MyBase.OpstiPodatociForma("meni-promlok", 700, TekProm.fontTekNum, 9, 1500)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        NadoluTekMe(0.5)
        MyBase.DodPoleOpisMe("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 8)
        MyBase.DodPoleOpisMe("p-art", 10, lblSifArt, txtSifArt, lblImeArt, 20)
        If wStatLokac = "L" Then
            MyBase.DodPoleOpisMe("Lokacija", 6, lblLokac, txtLokac, lblImeLokac, 20)
        Else
            MyBase.DodPoleOpisMe("status", 4, lblStatus, txtStatus, lblImeStatus, 20)
        End If
        Me.DodButtonMe("m-prikazi", 15, cmdPrikazi)
        NacrtajGrid()

        Me.NadoluTekMe(0.1)
        Me.ZavrsiNovBezGroup()

    End Sub
    ''' <summary>
    ''' Builds the grid. The columns are declared in the same order NapolniGrid fills its 13 values:
    ''' lokacID, lot, rokred, pakuv, kolic, pakuvnov, kolicnov, faktor, lokac, sts, imests, sscc and
    ''' opis.
    ''' </summary>
    Private Sub NacrtajGrid()

        Dim Visina As Integer = 12
        Dim TmpFont As Font = New Font(TekProm.fontTek, Visina)
        Dim TmpFont2 As Font = New Font(TekProm.fontTek, Visina)
        txtLokacID.Font = TmpFont2
        txtLot.Font = TmpFont2
        txtRokRed.Font = TmpFont2
        txtKolic.Font = TmpFont2
        txtPloviKatSts.Font = TmpFont2
        txtPloviImeSts.Font = TmpFont2
        txtPloviImeLokac.Font = TmpFont2
        txtPakuv.Font = TmpFont2
        txtPakuvNov.Font = TmpFont2
        txtKolicNov.Font = TmpFont2
        txtOpis.Font = TmpFont2
        lstStavki = New NasLstEd(modPrv.resTek.GetStrRob("meni-art"), 5, 200, 970, 290, Nothing, True, TmpFont, TmpFont2)
        ' Lets the user delete a row. A deleted row is simply absent when IzvrsiObrabotka walks
        ' BrojNaRedici.
        Me.lstStavki.MozeBrisenjeRed = True
        With Me.lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("lokacID", resMat.GetStrRob("mt-lokacija"), Me.txtLokacID, 75, True, Nothing)
            .DodajKolona("lot", "Lot", Me.txtLot, 125, True, Nothing)
            .DodajKolona("rokred", resMat.GetStrRob("rokred"), Me.txtRokRed, 75, True, Nothing)
            .DodajKolona("pakuv", resMat.GetStrRob("mt-pakuv"), Me.txtPakuv, 50, True, Nothing)
            .DodajKolona("kolic", resMat.GetStrRob("mt-kolic"), Me.txtKolic, 95, True, Nothing)
            ' The new-packs and new-quantity columns get exit callbacks that keep the two in step
            ' through the hidden factor column.
            .DodajKolona("pakuvnov", resMat.GetStrRob("mt-novo_pakuv"), Me.txtPakuvNov, 60, False, AddressOf txtPakuvNov_Izlez)
            .DodajKolona("kolicnov", resMat.GetStrRob("mt-nova_kolic"), Me.txtKolicNov, 105, False, AddressOf txtKolicNov_Izlez)
            ' Drawn with width 0. It carries the per-pack quantity, ImaKomerc, that the exit
            ' callbacks multiply and divide by.
            .DodajKolona("faktor", resMat.GetStrRob("mt-kolic"), Me.txtFaktor, 0, True, Nothing)
            ' In location mode the lokac column is shown at width 60 and set up with False, like
            ' the new-quantity columns. In status mode lokac is drawn at width 0 and the sts
            ' column takes that role instead.
            If wStatLokac = "L" Then
                .DodajKolona("lokac", resMat.GetStrRob("mt-lokacija"), Me.txtPloviLokac, 60, False, Nothing)
                .DodajKolona("sts", resMat.GetStrRob("katstatus"), Me.txtPloviKatSts, 60, True, Nothing)
                .DodajKolona("imests", resMat.GetStrRob("m-ime"), Me.txtPloviImeSts, 80, True, Nothing)
            Else
                .DodajKolona("lokac", resMat.GetStrRob("mt-lokacija"), Me.txtPloviLokac, 0, True, Nothing)
                .DodajKolona("sts", resMat.GetStrRob("katstatus"), Me.txtPloviKatSts, 60, False, Nothing)
                .DodajKolona("imests", resMat.GetStrRob("m-ime"), Me.txtPloviImeSts, 95, True, Nothing)
            End If
            ' Drawn at width 0 here; DrugoLoad widens it to 120 when TekParam.DaliSSCC is "D".
            .DodajKolona("sscc", "SSCC", txtSSCC, 0, True, Nothing)
            .DodajKolona("opis", resMat.GetStrRob("mt-opis"), Me.txtOpis, 150, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Wires the focus handlers after the columns exist and before Pocni starts the grid.
            DodajHandleri()
            .Pocni()
        End With
        ' Adds the grid and its editor boxes to the form's controls.
        Me.Controls.AddRange(New Control() {Me.lstStavki, txtLokacID, txtKolic, txtLot, txtRokRed, txtPakuv, txtKolic, txtPakuvNov, txtKolicNov, txtFaktor, txtPloviLokac, txtPloviKatSts, txtPloviImeSts, txtOpis})
    End Sub
    ''' <summary>
    ''' Pole_Enter is attached to the header fields and the button, and Pole_Enter2 to the grid
    ''' editors, so bGridAktiven tracks which area last got focus. The txtFaktor and txtSSCC editors
    ''' get neither handler.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtStatus.Enter, AddressOf Pole_Enter
        AddHandler txtLokac.Enter, AddressOf Pole_Enter
        AddHandler cmdPrikazi.Enter, AddressOf Pole_Enter

        AddHandler txtLokacID.Enter, AddressOf Pole_Enter2
        AddHandler txtLot.Enter, AddressOf Pole_Enter2
        AddHandler txtRokRed.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic.Enter, AddressOf Pole_Enter2
        AddHandler txtPloviImeSts.Enter, AddressOf Pole_Enter2
        AddHandler txtPloviKatSts.Enter, AddressOf Pole_Enter2
        AddHandler txtPloviLokac.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuv.Enter, AddressOf Pole_Enter2
        AddHandler txtKolicNov.Enter, AddressOf Pole_Enter2
        AddHandler txtPakuvNov.Enter, AddressOf Pole_Enter2
        AddHandler txtOpis.Enter, AddressOf Pole_Enter2

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Answers False while a grid editor was the last to get focus, and True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Starts focus on the unit field. When SSCC codes are in use (DaliSSCC = "D"), the sscc column
    ''' is made visible and read-only, and the form widens from 1000 to 1100.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.TekstPoraki.Visible = False

        Me.Width = 1000
        Me.ActiveControl = Me.txtSifOe
        If TekParam.DaliSSCC = "D" Then
            lstStavki.PoleSetReadOnly("sscc", True)
            lstStavki.PoleSetSirina("sscc", 120)
            Me.Width = Me.Width + 100
        End If
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function
    ''' <summary>
    ''' Cancel clears the header and the grid through PocniOdnovo, the same reset used after a
    ''' successful save.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        PocniOdnovo()
    End Sub
    ''' <summary>
    ''' Builds the stock lines for posting. Staklo is the index of the last used slot. Ind counts
    ''' the rows that produced a pair. A row qualifies only when its new status (S mode) or new
    ''' location (L mode) is non-blank and differs from the header value. NapolniGrid seeds those
    ''' cells with each row's current values, so a row qualifies only after the user has changed
    ''' that cell, or when its current value already differs from the header.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Rbr As Integer
        Dim BrojStavki As Integer = Me.lstStavki.BrojNaRedici
        Dim Staklo As Integer = -1
        Dim NovStavr(0) As ZaMagStavr
        Dim NovaKolic As Decimal
        Dim StaraKolic As Decimal
        Dim AzurOK As Boolean
        Dim Ind As Integer = 0

        For Rbr = 1 To BrojStavki
            If (wStatLokac = "S" AndAlso (Me.lstStavki.Pole("sts", Rbr).Trim <> "" AndAlso Me.lstStavki.Pole("sts", Rbr).Trim <> Me.txtStatus.Text.Trim)) OrElse _
           (wStatLokac = "L" AndAlso (Me.lstStavki.Pole("lokac", Rbr).Trim <> "" AndAlso Me.lstStavki.Pole("lokac", Rbr).Trim <> Me.txtLokac.Text.Trim)) Then
                Staklo = Staklo + 1
                ' Grows the array so it reaches Staklo + 1, the slot the second line of the pair
                ' uses. Example: for the first qualifying row Staklo becomes 0, the array gets
                ' slots 0 and 1, and after the pair Staklo is 1. A qualifying row with a new
                ' quantity of 0 still advances Staklo, leaving a blank slot that DodajMagStavr
                ' skips.
                ReDim Preserve NovStavr(Staklo + 1)

                NovaKolic = Konv.TxtVoDec(Me.lstStavki.Pole("kolicnov", Rbr))
                StaraKolic = Konv.TxtVoDec(Me.lstStavki.Pole("kolic", Rbr))
                ' A qualifying row with no new quantity yields no lines.
                If NovaKolic <> 0 Then
                    Ind = Ind + 1
                    NovStavr(Staklo).Rbr = Rbr
                    NovStavr(Staklo).VlIzl = "V"
                    NovStavr(Staklo).Sifra_Art = Me.txtSifArt.Text.Trim
                    NovStavr(Staklo).SpecOzn = ""
                    ' The outgoing line takes the quantity away at the row's current location
                    ' (lokacID). In S mode it carries the header status; in L mode it carries the
                    ' row's sts cell.
                    NovStavr(Staklo).Kolicina = NovaKolic * -1
                    NovStavr(Staklo).Lot = Me.lstStavki.Pole("lot", Rbr)
                    NovStavr(Staklo).Paketi = 0
                    NovStavr(Staklo).Sifra_KatPak = "0"
                    NovStavr(Staklo).RokRed = Me.lstStavki.Pole("rokred", Rbr)
                    NovStavr(Staklo).Lokacija = Me.lstStavki.Pole("lokacID", Rbr)
                    If wStatLokac = "L" Then
                        NovStavr(Staklo).Sifra_KatStatus = Me.lstStavki.Pole("sts", Rbr)
                    Else
                        NovStavr(Staklo).Sifra_KatStatus = Me.txtStatus.Text.Trim()
                    End If
                    NovStavr(Staklo).Sifra_Oe_Whm = Me.txtSifOe.Text.Trim()
                    NovStavr(Staklo).SSCC_Oznaka = Me.lstStavki.Pole("sscc", Rbr)
                    NovStavr(Staklo).AltSerBr = Me.lstStavki.Pole("opis", Rbr)
                    ' The incoming line adds the same quantity back at the lokac cell with the sts
                    ' cell. Example: kolicnov 5 gives -5 at the old state and +5 at the new one.
                    Staklo = Staklo + 1
                    NovStavr(Staklo).Rbr = 2
                    NovStavr(Staklo).VlIzl = "V"
                    NovStavr(Staklo).Sifra_Art = Me.txtSifArt.Text.Trim
                    NovStavr(Staklo).SpecOzn = ""
                    NovStavr(Staklo).Kolicina = NovaKolic
                    NovStavr(Staklo).Lot = Me.lstStavki.Pole("lot", Rbr)
                    NovStavr(Staklo).Paketi = 0
                    NovStavr(Staklo).Sifra_KatPak = "0"
                    NovStavr(Staklo).RokRed = Me.lstStavki.Pole("rokred", Rbr)
                    NovStavr(Staklo).Lokacija = Me.lstStavki.Pole("lokac", Rbr)
                    NovStavr(Staklo).Sifra_KatStatus = Me.lstStavki.Pole("sts", Rbr)
                    NovStavr(Staklo).Sifra_Oe_Whm = Me.txtSifOe.Text.Trim()
                    NovStavr(Staklo).SSCC_Oznaka = Me.lstStavki.Pole("sscc", Rbr)
                    NovStavr(Staklo).AltSerBr = Me.lstStavki.Pole("opis", Rbr)
                End If
            End If
        Next
        ' Leaves one unfilled slot after the last entry. With no filled entry this gives a
        ' one-slot array, which AzurirajPromStatus treats as nothing to post.
        If Ind = 0 Then Staklo = -1
        ReDim Preserve NovStavr(Staklo + 1)
        ' Only a successful save clears the form. On failure the grid is left as entered so the
        ' user can retry.
        AzurOK = AzurirajPromStatus(NovStavr)
        If AzurOK Then
            PocniOdnovo()
        End If
    End Sub
    ''' <summary>
    ''' Empties every header field, label and grid editor, rebuilds the grid with a single blank
    ''' row, and returns focus to the unit field.
    ''' </summary>
    Private Sub PocniOdnovo()
        txtSifOe.Text = ""
        Me.lblImeOe.Text = ""
        txtSifArt.Text = ""
        Me.lblImeArt.Text = ""
        txtStatus.Text = ""
        Me.lblImeStatus.Text = ""
        txtLokac.Text = ""
        Me.lblImeLokac.Text = ""
        txtLokacID.Text = ""
        txtLot.Text = ""
        txtRokRed.Text = ""
        txtKolic.Text = ""
        txtPloviLokac.Text = ""
        txtPloviImeSts.Text = ""
        txtPloviKatSts.Text = ""
        txtPakuv.Text = ""
        txtPakuvNov.Text = ""
        txtKolicNov.Text = ""
        txtOpis.Text = ""
        IzbrisiGrid()
        txtSifOe.Focus()
    End Sub

    ''' <summary>
    ''' Leaves one empty row so the grid is ready for input, and does not move focus into it.
    ''' </summary>
    Private Sub IzbrisiGrid()
        With Me.lstStavki
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
        End With
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtSifOe
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim vr(0) As String
        vr(0) = ""
        Return vr
    End Function
    ''' <summary>
    ''' Loads the stock rows from sp_DajWhmSostZaPromSost. Each filter parameter is sent only when
    ''' its header field is non-blank, so the procedure receives only the filters that were filled
    ''' in. The grid is cleared only after the reader opens, so a failed call leaves the previous
    ''' rows in place.
    ''' </summary>
    Private Sub NapolniGrid()
        Dim MyRead As System.Data.SqlClient.SqlDataReader
        Dim MyCommand As New SqlCommand
        Dim strMyCommand As String = "sp_DajWhmSostZaPromSost"
        Dim vrGrid() As String
        Dim StaraKolicBase As Decimal
        Dim tmpImeSts As String
        Dim tmpLokac As String
        Dim tmpLot As String
        Dim tmpPakuv As Decimal
        Dim tmpRokRed As String
        Dim tmpKatStatus As String
        Dim tmpKolic As Decimal
        Dim tmpSSCC As String

        Try
            With MyCommand
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = strMyCommand
                If txtSifOe.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text.Trim))
                End If
                If txtSifArt.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text.Trim))
                End If
                If txtStatus.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_KatStatus", txtStatus.Text.Trim))
                End If
                If txtLokac.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Lokac_ID", txtLokac.Text.Trim))
                End If
                ' The reader runs on the shared connection cn, and the command has a 500-second
                ' timeout.
                MyRead = .ExecuteReader
            End With
            Me.lstStavki.PocniCrtanje()
            Me.lstStavki.BrisiLista()
            Do While MyRead.Read
                tmpLokac = Konv.ObjVoStr(MyRead("Lokac_ID")).Trim
                tmpLot = Konv.ObjVoStr(MyRead("LotBr")).Trim
                tmpRokRed = Konv.ObjVoStr(MyRead("RokRed")).Trim
                StaraKolicBase = Konv.ObjVoDec(MyRead("ImaKomerc"))
                tmpKolic = Konv.ObjVoDec(MyRead("Sostojba"))
                tmpKatStatus = Konv.ObjVoStr(MyRead("Sifra_KatStatus")).Trim
                tmpImeSts = Konv.ObjVoStr(MyRead("ImeKatStatus")).Trim
                tmpSSCC = Konv.ObjVoStr(MyRead("SSCC_Oznaka")).Trim
                tmpPakuv = 0
                ' Pack count is stock divided by the per-pack quantity. Example: Sostojba 48 and
                ' ImaKomerc 12 give 4 packs. When ImaKomerc is 0 the pack count stays 0.
                If StaraKolicBase <> 0 Then
                    tmpPakuv = tmpKolic / StaraKolicBase
                End If
                ReDim vrGrid(12)
                vrGrid(0) = tmpLokac
                vrGrid(1) = tmpLot
                vrGrid(2) = tmpRokRed
                vrGrid(3) = tmpPakuv.ToString
                vrGrid(4) = tmpKolic.ToString
                ' New packs and new quantity start at "0", so a row posts nothing until the user
                ' enters an amount.
                vrGrid(5) = "0"
                vrGrid(6) = "0"
                ' The per-pack quantity goes into the hidden faktor column, which the exit
                ' callbacks use as their multiplier.
                vrGrid(7) = StaraKolicBase.ToString
                ' The new location and status start as the current ones. IzvrsiObrabotka compares
                ' them against the header to decide whether a row posts.
                vrGrid(8) = tmpLokac
                vrGrid(9) = tmpKatStatus
                vrGrid(10) = tmpImeSts
                vrGrid(11) = tmpSSCC
                vrGrid(12) = ""
                Me.lstStavki.DodajRedica(vrGrid)
            Loop
            MyRead.Close()
            ' Appends a blank row after the loaded data and restarts the grid without taking
            ' focus.
            Me.lstStavki.DodajRedica()
            Me.lstStavki.ZavrsiCrtanjeBezFokus()
            Me.lstStavki.PocniBezFokus()
            Me.txtPakuvNov.SelectAll()
        Catch ex As Exception
            ' If ExecuteReader itself failed, MyRead was never assigned. The Close attempt may
            ' then throw, and the empty Catch absorbs that so the original message is still shown.
            Try
                MyRead.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Requires the unit and the article. In location mode it also requires a location, and in
    ''' status mode a status, before loading the grid. The first missing field gets the message and
    ''' the focus.
    ''' </summary>
    Private Sub cmdPrikazi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrikazi.Click
        If txtSifOe.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete OE")
            txtSifOe.Focus()
        ElseIf txtSifArt.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Artikal")
            txtSifArt.Focus()
        ElseIf wStatLokac = "L" And txtLokac.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Lokacija")
            txtLokac.Focus()
        ElseIf wStatLokac = "S" And txtStatus.Text.Trim = "" Then
            Msg.Kazi("", "Vnesete Status")
            txtStatus.Focus()
        Else
            NapolniGrid()
        End If
    End Sub
    ''' <summary>
    ''' Posts the stock lines as one document. The document type, number and order type are looked
    ''' up first, outside the transaction. The header (DodajDokr) and the lines (DodajMagStavr) are
    ''' then written under one transaction on cn, sharing MojCmd, and committed only if both
    ''' succeed. Returns True when there is nothing to post.
    ''' </summary>
    Private Function AzurirajPromStatus(ByVal WacMagStavr() As ZaMagStavr) As Boolean
        Dim MojCmd As New SqlCommand
        Dim WacDokrID As Integer = 0
        Dim CurrTans As SqlTransaction
        Dim DaliIma As Boolean = False
        Dim VlIzl As String = "I"
        ' This form always posts under document type 860; its destination code ("2" until the
        ' type is read) comes from TipDok. Both are passed on to sp_ZacuvajDokr.
        Dim wSif_Dok As Integer = 860
        Dim Sif_Za As String = "2"
        Dim WacBrojDok As Integer = 0
        Dim WacTipNal As Integer = 0
        ' A one-slot array (UBound 0) is the empty case built by IzvrsiObrabotka.
        If WacMagStavr Is Nothing OrElse UBound(WacMagStavr) <= 0 Then
            Return True
        End If

        ' WacDokrID is always 0 at this point, so the three lookups always run. Any failed lookup
        ' aborts before a transaction is opened.
        If WacDokrID = 0 Then
            If Not NajdiTipDok(VlIzl, wSif_Dok, Sif_Za) Then
                Return False
            End If
            If Not NajdiBrDok(wSif_Dok, WacBrojDok, Me.txtSifOe.Text.Trim) Then
                Return False
            End If
            If Not NajdiTipNal(WacTipNal, wSif_Dok) Then
                Return False
            End If
        End If
        Dim WacBrojDokStr As String = Konv.ObjVoStr(WacBrojDok)
        ' This requires cn to be open. The three lookups above have already used it.
        CurrTans = cn.BeginTransaction()
        DaliIma = DodajDokr(Me.txtSifOe.Text.Trim, wSif_Dok, WacBrojDokStr, WacDokrID, cn, _
                     CurrTans, MojCmd, WacTipNal, 0, 0, 0, 0, 0, "0", _
                     "", Me.txtSifOe.Text.Trim(), VlIzl, Sif_Za, Date.Now, ImeNaUserot)
        If DaliIma Then
            DaliIma = DodajMagStavr(Me.txtSifOe.Text.Trim, WacDokrID, cn, CurrTans, MojCmd, _
                    WacMagStavr, VlIzl, 1, "N", Nothing)
        End If
        If DaliIma Then
            CurrTans.Commit()
            ' The message uses the number that DodajDokr returns through its @Broj_Dok output,
            ' held in WacBrojDokStr.
            Msg.Kazi("", "Formiran e Dokument " + Me.txtSifOe.Text.Trim + "-" + CStr(wSif_Dok) + "\" + WacBrojDokStr)
        Else
            ' The empty Catch keeps a failed rollback from replacing the earlier error. The False
            ' result keeps the form's contents.
            Try
                CurrTans.Rollback()
            Catch
            End Try
        End If
        Return DaliIma
    End Function

    ' DODEL OD DODAVANJE DOKUMENT. 
    Private Shared Function NajdiTipDok(ByRef VlIzl As String, ByVal wSifra_Dok As Integer, ByRef wSifra_Za As String) As Boolean
        ' Reads the direction flag and the destination code for the given document type. Any
        ' Vl_Izl other than "V" becomes "I". Sifra_Za replaces the caller's default. Returns False
        ' when TipDok has no row for the type or the query fails.
        Dim myRead As SqlDataReader
        Dim MyCmm As New SqlCommand
        Dim DaliNajden As Boolean = False
        Try
            With MyCmm
                .CommandType = CommandType.Text
                .CommandText = "Select Sifra_Za, Vl_Izl, Sifra_Za from TipDok Where Sifra_Dok= " + CStr(wSifra_Dok)
                .Connection = cn
                myRead = .ExecuteReader
                If myRead.Read Then
                    VlIzl = Konv.ObjVoStr(myRead.Item("Vl_Izl"))
                    If VlIzl <> "V" Then
                        VlIzl = "I"
                    End If
                    wSifra_Za = Konv.ObjVoStr(myRead.Item("Sifra_Za"))
                    DaliNajden = True
                Else
                    DaliNajden = False
                End If
                myRead.Close()
            End With
        Catch Ex As Exception
            MsgBox("Greska -- Najdi tip dok.od naracki" + Ex.Message)
            Try
                If myRead IsNot Nothing Then myRead.Close()
            Catch ex1 As Exception
            End Try
            DaliNajden = False
        End Try
        Return DaliNajden
    End Function
    ''' <summary>
    ''' Proposes the next document number for this unit and type: the stored Broj_Dok plus one (41
    ''' gives 42), or 1 when no BrDok row exists. Only a query error returns False.
    ''' </summary>
    Private Shared Function NajdiBrDok(ByVal wTipDok As Integer, ByRef wBrojDok As Integer, ByVal bSifra_OE As String) As Boolean
        Dim myRead As SqlDataReader
        Dim MyCmm As New SqlCommand
        Dim DaliNajden As Boolean = False
        Try
            With MyCmm
                .CommandType = CommandType.Text
                .CommandText = "Select Broj_Dok from BrDok where Sifra_Oe = @Sifra_Oe and Sifra_Dok = " + wTipDok.ToString
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_OE))
                myRead = .ExecuteReader
                If myRead.Read Then
                    wBrojDok = Konv.ObjVoInt(myRead.Item("Broj_dok")) + 1
                Else
                    wBrojDok = 1
                End If
                DaliNajden = True
                myRead.Close()
            End With

        Catch Ex As Exception
            MsgBox("Greska -- NajdiNarBrDok " + Ex.Message)
            Try
                If myRead IsNot Nothing Then myRead.Close()
            Catch ex1 As Exception
            End Try
            DaliNajden = False
        End Try
        Return DaliNajden
    End Function
    ''' <summary>
    ''' Reads the order type (Sifra_Nal) defined for the document type. An exception is reported and
    ''' returns False.
    ''' </summary>
    Private Shared Function NajdiTipNal(ByRef wTipNal As Integer, ByVal wTipDok As Integer) As Boolean
        Try
            Dim Comnd As New SqlCommand("SELECT Sifra_Nal FROM TipDok WHERE Sifra_Dok=" + wTipDok.ToString, cn)
            wTipNal = Konv.ObjVoInt(Comnd.ExecuteScalar)
        Catch Ex As Exception
            MsgBox("Greska -- Najdi Tip Nalog " + Ex.Message)
            Return False
        End Try
        Return True
    End Function
    Private Shared Function DodajDokr(ByVal Sifra_OE As String, ByVal Sifra_Dok As Integer, ByRef wBrojDok As String, ByRef wDokrID As Integer, _
                            ByVal cnTemp As SqlConnection, ByVal sqlTrans As SqlTransaction, _
                            ByVal MojCmd As SqlCommand, ByVal wTipNal As Integer, _
                            ByVal Toc200 As Decimal, ByVal MagVr As Decimal, ByVal MagVrDan As Decimal, _
                            ByVal wDanok1 As Decimal, ByVal wDanok2 As Decimal, _
                            ByVal BrKopii As String, _
                            ByVal wSpecFormaPec As String, ByVal Sifra_Prim As String, ByVal VlIzl As String, _
                            ByVal Sifra_Za As String, ByVal DatSoVreme As Date, ByVal OperatorOpc As String) As Boolean
        Const Marza As Decimal = 0
        Const Kurs As Decimal = 1
        Dim Greska As Integer
        Dim ImaDodatna As String = ""
        Dim wPecatiDok As Integer = 1000
        Dim Kodis As String = ""
        Dim DaliUspesno As Boolean = False
        ' The additional-document flag is set only for destination code "3": "D" for direction "I"
        ' and "P" otherwise. For any other code DBNull is sent.
        If Sifra_Za = "3" Then
            If VlIzl = "I" Then
                ImaDodatna = "D"
            Else
                ImaDodatna = "P"
            End If
        End If
        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajDokr"
                .Connection = cnTemp
                .Transaction = sqlTrans
                .Parameters.Clear()
                ' The unit code must convert to a 16-bit integer. Otherwise the conversion throws,
                ' and the Catch below reports the error and returns False.
                .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(Sifra_OE)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Sifra_Dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(wBrojDok)))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", IIf(Sifra_Prim = "", System.DBNull.Value, Sifra_Prim)))
                .Parameters.Add(New SqlParameter("@Imadodatna", IIf(ImaDodatna = "", System.DBNull.Value, ImaDodatna)))
                .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
                .Parameters.Add(New SqlParameter("@Sifra_Za", Sifra_Za))
                .Parameters.Add(New SqlParameter("@Sifra_nal", wTipNal))
                .Parameters.Add(New SqlParameter("@Broj_nal", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@identif_br", "Status"))
                .Parameters.Add(New SqlParameter("@Ispratnica", Kodis))
                .Parameters.Add(New SqlParameter("@Opis", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_obj", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_mest", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_dok", DatSoVreme.Date))
                .Parameters.Add(New SqlParameter("@Uces", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlParameter("@Kasa", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlParameter("@KasaPoDDV", Marza))
                .Parameters.Add(New SqlParameter("@rok", Konv.ObjVoDec(0)))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@SerBr", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@KojaSmetka", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@kto", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Kurs", Kurs))
                .Parameters.Add(New SqlParameter("@KojaVal", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Toc200", Toc200))
                .Parameters.Add(New SqlParameter("@Marza", Marza))
                .Parameters.Add(New SqlParameter("@Magvr", MagVr))
                .Parameters.Add(New SqlParameter("@Magvrdan", MagVrDan))
                .Parameters.Add(New SqlParameter("@Danok1", wDanok1))
                .Parameters.Add(New SqlParameter("@Danok2", wDanok2))
                .Parameters.Add(New SqlParameter("@Pdanok1", wDanok1))
                .Parameters.Add(New SqlParameter("@Pdanok2", wDanok2))
                .Parameters.Add(New SqlParameter("@PTrosok", Marza))
                .Parameters.Add(New SqlParameter("@Dandokcena", "D"))
                .Parameters.Add(New SqlParameter("@DanMagCena", "D"))
                .Parameters.Add(New SqlParameter("@CenaIznos", ""))
                .Parameters.Add(New SqlParameter("@ProcMarza", Marza))
                .Parameters.Add(New SqlParameter("@tekstposle", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Kod_danok", ""))
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Blokiran", "D"))
                .Parameters.Add(New SqlParameter("@Sifra_OeNar", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Broj_Nar", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Izrab_Nar", ImeNaUserot))
                .Parameters.Add(New SqlParameter("@Spremil", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Usluzna", "N"))
                .Parameters.Add(New SqlParameter("@TekstPred", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Pec_Dok", wPecatiDok))
                .Parameters.Add(New SqlParameter("@Br_Kopii", IIf(BrKopii.Trim.Trim = "", System.DBNull.Value, Konv.TxtVoInt(BrKopii))))
                .Parameters.Add(New SqlParameter("@Spec_Forma_Pec", IIf(wSpecFormaPec = "", System.DBNull.Value, wSpecFormaPec)))
                .Parameters.Add(New SqlParameter("@Sifra_Prev", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@DodadenNa", DatSoVreme))
                .Parameters.Add(New SqlParameter("@OperatorOpc", IIf(OperatorOpc = "", System.DBNull.Value, OperatorOpc)))
                .Parameters.Add(New SqlParameter("@dokrid", SqlDbType.Int))
                .Parameters("@dokrid").Direction = ParameterDirection.Output
                ' Making @Broj_Dok InputOutput lets the procedure return the number it actually
                ' used. That number is copied back into wBrojDok.
                .Parameters("@Broj_Dok").Direction = ParameterDirection.InputOutput
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                wDokrID = Convert.ToInt32(.Parameters("@dokrid").Value)
                wBrojDok = Convert.ToString(.Parameters("@Broj_dok").Value)
            End With
            DaliUspesno = True
        Catch ex As Exception
            Try
                ' After an exception, the procedure's return code is read if it is available.
                ' Greska stays 0 when it cannot be read.
                Greska = Convert.ToInt32(MojCmd.Parameters("@Greska").Value)
            Catch Ex2 As Exception
            End Try
            ' This one return code is treated as success despite the exception, so the document ID
            ' and number are still taken from the output parameters.
            If Greska = BazaOpstObj.GreskaPovekeObidiSepakUspesno Then  'greska pri vmetnuvanje Golema poraka
                wDokrID = Convert.ToInt32(MojCmd.Parameters("@dokrid").Value)
                wBrojDok = Convert.ToString(MojCmd.Parameters("@Broj_dok").Value)
                DaliUspesno = True
            Else
                MsgBox("Greska -- Zacuvaj DOKR " + ex.Message)
                DaliUspesno = False
            End If
        End Try
        Return DaliUspesno
    End Function
    Private Shared Function DodajMagStavr(ByVal Sifra_Oe As String, ByVal wDokrID As Integer, ByVal cnTemp As SqlConnection, _
                                   ByVal sqlTrans As SqlTransaction, ByVal MojCmd As SqlCommand, ByVal wStavki() As ZaMagStavr, _
                                   ByVal VlIzl As String, ByVal wZnak As Integer, ByVal ProvKolic As String, _
                                   ByRef tblProblMag As DataTable) As Boolean
        Dim i As Integer
        Const LOKAC_MANKA_VIS As Decimal = 0
        Dim LokacijaDef As String = "950"
        Dim LotBr As String
        Dim ZapisKolic As Decimal
        Dim DopRow As DataRow

        ' @DokrID, @Rbr, @Sifra_OE, @Sifra_art, @Kolic, @VlIzl, @SpecOzn, @LotBr, @Paketi, @Sifra_KatPak, @Sifra_KatStatus, 
        '		@RokRed, @AltSerBr, @WHMSys, @Sifra_Oe_Whm, @Lokacija, @ProvKolic, @SSCC_Oznaka
        Try
            For i = 0 To UBound(wStavki)
                If Not wStavki(i).Sifra_Art Is Nothing AndAlso wStavki(i).Sifra_Art.Trim <> "" Then
                    With MojCmd
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajMagStavr"
                        .Connection = cnTemp
                        .Transaction = sqlTrans
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@DokrID", wDokrID))
                        .Parameters.Add(New SqlParameter("@Rbr", i + 1))
                        .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_Oe))
                        .Parameters.Add(New SqlParameter("@Sifra_art", wStavki(i).Sifra_Art))
                        ' wZnak scales the sign of every quantity. The only caller passes 1, so
                        ' the signs set in IzvrsiObrabotka are kept.
                        .Parameters.Add(New SqlParameter("@Kolic", wZnak * wStavki(i).Kolicina))
                        .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
                        .Parameters.Add(New SqlParameter("@SpecOzn", wStavki(i).SpecOzn))
                        .Parameters.Add(New SqlParameter("@LotBr", wStavki(i).Lot))
                        .Parameters.Add(New SqlParameter("@Paketi", wStavki(i).Paketi))
                        .Parameters.Add(New SqlParameter("@Sifra_KatPak", wStavki(i).Sifra_KatPak))
                        .Parameters.Add(New SqlParameter("@Sifra_KatStatus", wStavki(i).Sifra_KatStatus))
                        .Parameters.Add(New SqlParameter("@RokRed", wStavki(i).RokRed))
                        .Parameters.Add(New SqlParameter("@AltSerBr", wStavki(i).AltSerBr))
                        .Parameters.Add(New SqlParameter("@WHMSys", "D"))
                        ' The warehouse unit is sent only when it converts to a positive number.
                        ' Otherwise the parameter is left out.
                        If Konv.ObjVoInt(wStavki(i).Sifra_Oe_Whm) > 0 Then
                            .Parameters.Add(New SqlParameter("@Sifra_oe_Whm", wStavki(i).Sifra_Oe_Whm))
                        End If
                        ' A negative wZnak replaces each line's location with the fixed
                        ' LokacijaDef. With the caller's wZnak of 1, each line's own location is
                        ' sent.
                        If wZnak < 0 Then
                            .Parameters.Add(New SqlParameter("@Lokacija", LokacijaDef))
                        Else
                            .Parameters.Add(New SqlParameter("@Lokacija", wStavki(i).Lokacija))
                        End If

                        ' Quantity checking is requested only with "D". The caller passes "N" and
                        ' a Nothing table, so the output parameters and tblProblMag are never
                        ' touched on that path.
                        If ProvKolic = "D" Then
                            .Parameters.Add(New SqlParameter("@ProvKolic", "D"))
                            ' @Zapisav VARCHAR(1) OUTPUT, @Zapis_Kolic DECIMAL(15,4) OUTPUT
                            .Parameters.Add(New SqlParameter("@Zapisav", SqlDbType.Char, 1))
                            .Parameters("@Zapisav").Direction = ParameterDirection.Output
                            .Parameters.Add(New SqlParameter("@Zapis_Kolic", SqlDbType.Decimal))
                            .Parameters("@Zapis_Kolic").Scale = 4
                            .Parameters("@Zapis_Kolic").Direction = ParameterDirection.Output
                        End If
                        ' A blank SSCC code is sent as DBNull.
                        .Parameters.Add(New SqlParameter("@SSCC_Oznaka", IIf(wStavki(i).SSCC_Oznaka.Trim = "", System.DBNull.Value, wStavki(i).SSCC_Oznaka)))
                        .ExecuteNonQuery()
                        If ProvKolic = "D" Then
                            LotBr = Konv.ObjVoStr(.Parameters("@Zapisav").Value)
                            ZapisKolic = Konv.ObjVoDec(.Parameters("@Zapis_Kolic").Value)
                            ' A result of "N" or "P" in @Zapisav records the shortfall: the
                            ' requested quantity minus the quantity actually written.
                            If LotBr = "N" OrElse LotBr = "P" Then
                                DopRow = tblProblMag.NewRow
                                With DopRow
                                    .Item("Sifra_Art") = wStavki(i).Sifra_Art
                                    .Item("ImeArt") = wStavki(i).ImeArt
                                    .Item("RokRed") = wStavki(i).RokRed
                                    .Item("NeMozeKolic") = wStavki(i).Kolicina - ZapisKolic
                                End With
                                tblProblMag.Rows.Add(DopRow)
                            End If
                        End If
                    End With
                End If
            Next
        Catch ex As SqlException
            MsgBox("Greska -- Zacuvaj MagStavr " + ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Exit check for the new-packs cell. When the factor is non-zero it sets the new quantity to
    ''' packs times factor. Example: 3 packs at a factor of 12 give 36. Returning False keeps the
    ''' user in the cell.
    ''' </summary>
    Private Function txtPakuvNov_Izlez() As Boolean
        Dim MojaPakuv As Decimal
        Dim MojaKolic As Decimal
        Dim Faktor As Decimal
        ' Without an article there is nothing to check, so leaving the cell is allowed.
        If Me.txtSifArt.Text.Trim = "" Then
            Return True
        End If
        MojaPakuv = Konv.TxtVoDec(txtPakuvNov.Text)
        Faktor = Konv.TxtVoDec(txtFaktor.Text)
        If Faktor <> 0 Then
            ' Asking for more packs than are held resets the cell to the current pack count and
            ' refocuses it.
            If MojaPakuv > Konv.TxtVoDec(txtPakuv.Text) Then
                MsgBox("Vnesete pomala kolicina od segasnata")
                txtPakuvNov.Text = txtPakuv.Text
                txtPakuvNov.Focus()
                Return False
            End If
            MojaKolic = MojaPakuv * Faktor
            txtKolicNov.Text = MojaKolic.ToString
        Else
            ' With a factor of 0 the pack entry is cleared, and the quantity cell is left as it
            ' was.
            txtPakuvNov.Text = ""
        End If
        Return True
    End Function

    ''' <summary>
    ''' Exit check for the new-quantity cell. It rejects a quantity above the current one, restoring
    ''' the current value, and otherwise derives the packs as quantity divided by factor. Example:
    ''' 30 at a factor of 12 gives 2.5 packs.
    ''' </summary>
    Private Function txtKolicNov_Izlez() As Boolean
        Dim MojaPakuv As Decimal
        Dim MojaKolic As Decimal
        Dim Faktor As Decimal
        If Me.txtSifArt.Text.Trim = "" Then
            Return True
        End If
        MojaKolic = Konv.TxtVoDec(Me.txtKolicNov.Text)
        Faktor = Konv.TxtVoDec(txtFaktor.Text)
        If Faktor <> 0 Then
            If MojaKolic > Konv.TxtVoDec(txtKolic.Text) Then
                MsgBox("Kolicinata treba da  e pomala od prethodnata")
                txtKolicNov.Text = txtKolic.Text
                txtKolicNov.Focus()
                Return False
            End If
            MojaPakuv = MojaKolic / Faktor
            txtKolicNov.Text = MojaKolic.ToString
            txtPakuvNov.Text = MojaPakuv.ToString
        Else
            ' With a factor of 0 no pack count can be derived, so the pack cell is cleared and the
            ' typed quantity is kept.
            txtPakuvNov.Text = ""
        End If
        Return True
    End Function

End Class
