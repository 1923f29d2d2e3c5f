''' <summary>
''' Lists lot rows returned by a caller-supplied SQL command in a grid (lot, status, location, a
''' RokRed value, stock and SSCC) and returns the row the user accepts. The constructor stores the
''' caller's quantity and flags. PopolniOdTabela then defines the columns, PopolniOdDobienCmd loads
''' the rows (for a DefiniranNov document only those with positive stock), and LocirajVlezenKontrBr
''' preselects the row matching the incoming lot, status and, if given, location. On acceptance the
''' row's values go into fields read through read-only properties; when bVlIzl is "I" and the lot
''' holds less than the requested quantity, a warning may be shown and NegativnaZaliha set. Escape
''' closes the form without choosing, and a shared counter staggers where each window opens.
''' </summary>
Public Class frmSelektWHMLot

    Public Sub New(ByVal GotovCmd As SqlClient.SqlCommand, ByVal wVlezenKontrBr As String, ByVal wVlezenSts As String, ByVal wVlezenLok As String, ByVal SostDok As SostDataObj, ByVal wTekKolic As Decimal, ByVal wPreduprNeg As String, ByVal wVlIzl As String, ByVal wOpcZnak As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
        bSostDok = SostDok
        bTekKolic = wTekKolic
        bPreduprNeg = wPreduprNeg
        bVlIzl = wVlIzl
        bOpcZnak = wOpcZnak
        ' bTekKolic, bPreduprNeg, bVlIzl and bOpcZnak are only read when a row is accepted; the
        ' document state is passed on directly because it decides which rows are loaded.
        PopolniOdTabela(GotovCmd, wVlezenKontrBr, wVlezenSts, wVlezenLok, SostDok)

    End Sub

    Private WithEvents lsvMatic As NasLstEd
    ''' <summary>
    ''' Shared only among instances of this class, so these windows are staggered independently of
    ''' the work-order selection form, which has its own counter.
    ''' </summary>
    Private Shared KojPoRed As Integer = 0
    '###### Konfiguracija za polozba na nova forma ! #########
    Private Shared KonfPocX As Integer = 200
    Private Shared KonfPocY As Integer = 70
    Private Shared KonfOffSlednaFormaX As Integer = 40
    Private Shared KonfOffSlednaFormaY As Integer = 40
    Private Shared KonfOffSlednaFormaXMin As Integer = 5
    Private Shared KonfOffSlednaFormaYMin As Integer = 5
    Private Shared KonfMaxSledniFormiNadolu As Integer = 5
    Private Shared KonfMaxSledniFormi As Integer = 10

    Private XOffPocetokGrid As Integer = 10
    Private YOffPocetokGrid As Integer = 10
    Private XOffDesnoPoGrid As Integer = 40
    Private VisinaGrid As Integer = 350
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private sOdbranLotBr As String = ""
    Private sOdbranoRok As Date
    Private sOdbranoRokIma As Boolean
    Private sOdbranSts As String = ""
    Private sOdbranaLok As String = ""
    Private sOdbranRok As String = ""
    ''' <summary>
    ''' Set only by the stock check in lsvMatic_Prifateno; it stays False when the user presses
    ''' Escape.
    ''' </summary>
    Private sNegativnaZaliha As Boolean = False
    ''' <summary>
    ''' Holds the chosen row's stock parsed back from the grid text, or 0 if nothing is accepted.
    ''' </summary>
    Private wOdbranaKolic As Decimal = 0
    Private wOdbranSSCC As String = ""
    Private txtLotBr As New OpstTextBox
    Private txtZaliha As New OpstTextBox
    Private txtRokRed As New OpstTextBox
    Private txtLok As New OpstTextBox
    Private txtSts As New OpstTextBox
    Private txtSSCC As New OpstTextBox

    Private sPolinja() As String
    Private sImeNsl() As String
    Private sVred() As String

    Private bSostDok As SostDataObj

    ''' <summary>
    ''' The quantity the caller needs, compared against the chosen lot's stock on acceptance.
    ''' </summary>
    Private bTekKolic As Decimal

    Private bPreduprNeg As String
    Private bVlIzl As String
    Private bOpcZnak As Integer

    Sub NacrtajEkran()

        KeyPreview = True
        NajdiLocation()
        Me.Size = New System.Drawing.Size(450, 450)
        Me.Text = ""
        GreskaProv.ContainerControl = Me

    End Sub

    Private Sub PopolniOdTabela(ByVal selCmd As SqlClient.SqlCommand, ByVal wVlezenKontrBr As String, ByVal wVlezenSts As String, ByVal wVlezenLok As String, ByVal SostDok As SostDataObj)

        lsvMatic = New NasLstEd("lsvMatic", XOffPocetokGrid, YOffPocetokGrid, 400, VisinaGrid, Nothing, False, New Font(TekProm.fontTekLat, 11), New Font(TekProm.fontTekLat, 11))
        lsvMatic.TabIndex = 0

        Dim RsMat As SqlClient.SqlDataReader
        Dim iPosP As Integer

        With lsvMatic
            .GridLines = True
        End With

        Try

            iPosP = 6
            ' Each index pairs a grid field name in sPolinja with its heading in sImeNsl; the
            ' search and the acceptance handler look columns up by these names.
            ReDim Preserve sPolinja(iPosP), sImeNsl(iPosP)

            sPolinja(0) = "LotBr"
            sImeNsl(0) = resTek.GetStrRob("p-lot")
            sPolinja(1) = "Status"
            sImeNsl(1) = resTek.GetStrRob("status")
            sPolinja(2) = "Lokacija"
            sImeNsl(2) = resTek.GetStrRob("Lokacija")
            sPolinja(3) = "RokRed"
            sImeNsl(3) = resTek.GetStrRob("gg-mm-dd")
            sPolinja(4) = "Zaliha"
            sImeNsl(4) = resTek.GetStrRob("p-zaliha")
            sPolinja(5) = "SSCC"
            sImeNsl(5) = resTek.GetStrRob("sscc-kod")

            PopolniOdDobienCmd(selCmd, SostDok)
            ' The search runs over the rows just loaded, so it has to come after
            ' PopolniOdDobienCmd.
            LocirajVlezenKontrBr(wVlezenKontrBr, wVlezenSts, wVlezenLok)

            Me.Controls.Add(lsvMatic)
            Me.Controls.Add(Me.txtLotBr)
            Me.Controls.Add(Me.txtSts)
            Me.Controls.Add(Me.txtLok)
            Me.Controls.Add(Me.txtRokRed)
            Me.Controls.Add(Me.txtZaliha)
            Me.Controls.Add(Me.txtSSCC)

            lsvMatic.Anchor = (AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom)

            ' The form's width follows the grid's SirinaPoKoloni plus 10 on the left and 40 on the
            ' right.
            Me.Width = lsvMatic.SirinaPoKoloni + XOffPocetokGrid + XOffDesnoPoGrid

            Me.ActiveControl = Me.txtLotBr

        Catch ex As Exception
            ' Errors are shown and swallowed, and the form still opens with whatever was built.
            MessageBox.Show(ex.GetBaseException.ToString() + " " + ex.Message)
            If Not RsMat Is Nothing AndAlso Not RsMat.IsClosed Then
                RsMat.Close()
            End If
        End Try
    End Sub

    Private Sub LocirajVlezenKontrBr(ByVal wVlezenKontrBr As String, ByVal wVlezenSts As String, ByVal wVlezenLok As String)

        Dim i As Integer

        ' The first matching row wins because of Exit For, and when none matches TekRed keeps its
        ' previous value; Pole counts rows from 1 and TekRed from 0, hence i - 1.
        For i = 1 To lsvMatic.BrojNaRedici

            If wVlezenLok.Trim = "" Then

                'ako ne e zadadeno L.E., toga≈° proveravame po LotBr i Status
                If lsvMatic.Pole("LotBr", i).Trim = wVlezenKontrBr.Trim AndAlso lsvMatic.Pole("Status", i).Trim = wVlezenSts.Trim Then
                    lsvMatic.TekRed = i - 1
                    Exit For
                End If
            Else

                'ako e zadadeno L.E., toga≈° proveravame po LotBr, Status i Lokacija
                If lsvMatic.Pole("LotBr", i).Trim = wVlezenKontrBr.Trim _
                    AndAlso lsvMatic.Pole("Status", i).Trim = wVlezenSts.Trim _
                    AndAlso lsvMatic.Pole("Lokacija", i).Trim = wVlezenLok.Trim Then
                    lsvMatic.TekRed = i - 1
                    Exit For
                End If

            End If
        Next
        lsvMatic.OsveziOdLista()

        txtLotBr.SelectAll()

    End Sub

    Private Sub PopolniOdDobienCmd(ByVal selCmd As SqlClient.SqlCommand, ByVal SostDok As SostDataObj)

        Dim RsMat As SqlClient.SqlDataReader
        Dim iPosP As Integer
        Dim PostoimaPrv As Boolean = False

        iPosP = UBound(sImeNsl, 1)

        With lsvMatic
            .PocniCrtanje()
            .DodajKolona(sPolinja(0), sImeNsl(0), txtLotBr, 180)
            .DodajKolona(sPolinja(1), sImeNsl(1), txtSts, 70)
            .DodajKolona(sPolinja(2), sImeNsl(2), txtLok, 100)
            .DodajKolona(sPolinja(3), sImeNsl(3), txtRokRed, 90)
            .DodajKolona(sPolinja(4), sImeNsl(4), txtZaliha, 100)
            .DodajKolona(sPolinja(5), sImeNsl(5), txtSSCC, 0, True)
            ' SSCC is added with width 0; only when TekParam.DaliSSCC is "D" does it get width 155
            ' and PoleSetReadOnly(..., False).
            If TekParam.DaliSSCC = "D" Then
                .PoleSetReadOnly(sPolinja(5), False)
                .PoleSetSirina(sPolinja(5), 155)
            End If

        End With

        ' Opens a reader on the caller's command. It is closed when the read ends, also after an
        ' error.
        RsMat = selCmd.ExecuteReader()
        Try

        PostoimaPrv = False
        ' One six-slot buffer is refilled for every row and passed to DodajRedica.
        ReDim sVred(5) 'azuriraj 5


        While RsMat.Read()
            PostoimaPrv = True

            sVred(0) = Konv.ObjVoStr(RsMat("LotBr")).Trim
            ' The grid's Status field is fed from Sifra_KatStatus, and its stock from Sostojba
            ' formatted with Decimal.ToString.
            sVred(1) = Konv.ObjVoStr(RsMat("Sifra_KatStatus")).Trim
            sVred(2) = Konv.ObjVoStr(RsMat("Lokacija")).Trim
            sVred(3) = Konv.ObjVoStr(RsMat("RokRed")).Trim
            sVred(4) = Konv.ObjVoDec(RsMat("Sostojba")).ToString
            sVred(5) = Konv.ObjVoStr(RsMat("SSCC_Oznaka")).Trim

            ' For a new document the stock text is converted back to a number, and only rows above
            ' zero are listed; e.g. Sostojba 0 or -2 is skipped and 0.5 is shown. In any other
            ' state every row is listed, including zero and negative stock.
            If SostDok = SostDataObj.DefiniranNov Then
                If Konv.TxtVoDec(sVred(4)) > 0 Then lsvMatic.DodajRedica(sVred)
            Else
                lsvMatic.DodajRedica(sVred)
            End If

        End While

        Finally
            RsMat.Close()
        End Try
        RsMat = Nothing
        ' ZavrsiCrtanje closes the bracket opened by PocniCrtanje before the columns were added.
        lsvMatic.ZavrsiCrtanje()
        lsvMatic.Pocni()

    End Sub

    Private Sub lsvMatic_Prifateno(ByVal Redica As Integer) Handles lsvMatic.Prifateno

        sOdbranLotBr = Convert.ToString(lsvMatic.Pole(sPolinja(0))).Trim
        sOdbranSts = Convert.ToString(lsvMatic.Pole(sPolinja(1))).Trim
        sOdbranaLok = Convert.ToString(lsvMatic.Pole(sPolinja(2))).Trim
        sOdbranRok = Convert.ToString(lsvMatic.Pole(sPolinja(3))).Trim
        ' Stock is read back from the grid text, so the value is whatever Konv.TxtVoDec makes of
        ' the string formatted while loading.
        wOdbranaKolic = Konv.TxtVoDec(lsvMatic.Pole(sPolinja(4)))
        wOdbranSSCC = Convert.ToString(lsvMatic.Pole(sPolinja(5))).Trim

        ' Both branches close the form, and only the first runs the stock check; that check needs
        ' bVlIzl = "I", which this outer condition always lets through.
        If Not bVlIzl = "V" OrElse bOpcZnak < 0 Then
            ' Example: bTekKolic 10, lot stock 4, bVlIzl "I" and bPreduprNeg "D" or "Z" show the
            ' warning and set NegativnaZaliha to True. With stock 10, or with any other
            ' bPreduprNeg, nothing is shown, and in every case the lot is still returned.
            If bVlIzl = "I" AndAlso wOdbranaKolic < bTekKolic Then
                If bPreduprNeg = "D" OrElse bPreduprNeg = "Z" Then
                    Msg.Kazi("nedovolna-zaliha", " po lotovi")
                    sNegativnaZaliha = True
                End If
            End If
            Me.Close()
        Else
            Me.Close()
        End If

    End Sub

    Public ReadOnly Property OdbranLotBr() As String
        Get
            OdbranLotBr = sOdbranLotBr
        End Get
    End Property

    Public ReadOnly Property OdbranSts() As String
        Get
            OdbranSts = sOdbranSts
        End Get
    End Property

    Public ReadOnly Property OdbranaLok() As String
        Get
            OdbranaLok = sOdbranaLok
        End Get
    End Property

    Public ReadOnly Property OdbranaKolic() As Decimal
        Get
            OdbranaKolic = wOdbranaKolic
        End Get
    End Property

    Public ReadOnly Property OdbranSSCC() As String
        Get
            OdbranSSCC = wOdbranSSCC
        End Get
    End Property

    Public ReadOnly Property OdbranRok() As String
        Get
            OdbranRok = sOdbranRok
        End Get
    End Property


    ''' <summary>
    ''' True only when the accepted lot held less than the requested quantity and the warning was
    ''' shown.
    ''' </summary>
    Public ReadOnly Property NegativnaZaliha() As Boolean
        Get
            NegativnaZaliha = sNegativnaZaliha
        End Get
    End Property

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub NajdiLocation()

        Dim NovX As Integer
        Dim NovY As Integer

        ' The counter runs 1 to 10 and wraps back to 1 after the tenth window.
        If KojPoRed = 0 OrElse KojPoRed = KonfMaxSledniFormi Then
            KojPoRed = 1
        Else
            KojPoRed = KojPoRed + 1
        End If
        ' Example: KojPoRed 10 gives NovX 9*40 = 360 and NovY (9 Mod 5)*40 = 160, so the window
        ' opens at (560, 230).
        NovX = ((KojPoRed - 1) * KonfOffSlednaFormaX)
        NovY = (((KojPoRed - 1) Mod KonfMaxSledniFormiNadolu) * KonfOffSlednaFormaY)

        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(KonfPocX + NovX, KonfPocY + NovY)

    End Sub

End Class
