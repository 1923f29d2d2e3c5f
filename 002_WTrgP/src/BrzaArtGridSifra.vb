''' <summary>
''' Text box for entering an article code. It resolves what was typed into a checked code and caches
''' that article's name, price, tax code, unit and stock for the form to read. Entering the control
''' stores the old text in Tag. Typing letters or digits, or feeding a barcode through EveTiBarKod,
''' marks a change. Validating then runs JasSumVoRed, which expands a "+" barcode or "." chassis
''' prefix, then calls NarPodigni. NarPodigni looks the article up by code through ResiPoSifra, or
''' by name through a picker dialog in ResiPoIme. bProverenaSifra remembers the last code found, so
''' validating the same code again skips the database.
''' </summary>
Public Class BrzaArtGridSifra
    Inherits OpstTextBox

    Private Const KeybPrefixBarKod As String = "+"
    Private Const KeybPrefixSasija As String = "."

    Private bKreiranPanel As Boolean = False
    Private bVoForma As Form
    Private sSifra As String
    Private opstoImeSif As Control
    Private iDolz As Integer
    Private sKojSifr As String
    Private tekGreska As ErrorProvider
    Private bMozePrazna As Boolean = False
    Private AlfaSifraPocnuva As Boolean = False
    Private bAkoCistNumDodajNuli As Boolean = False
    Private bSamoNum As Boolean

    Private bProverenaSifra As String
    Private bImeArt As String
    Private bEdMera As String
    Private bProcOsn As Decimal
    Private bCena As Decimal
    Private bSostojba As Decimal
    Private bTar As String

    Private bUslCeniFixMap As String = ""
    Private bUslCeniFixIma As Boolean = False

    Private bSifBoja As String = ""
    Private bSifGol As String = ""

    Private pDozvSasijaMotor As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal KojSifr As String, ByVal opstoIme As Control, _
                   ByVal errProv As ErrorProvider)

        MyBase.New()

        CistNov(KojSifr, opstoIme, errProv)
    End Sub

    Public Sub CistNov(ByVal KojSifr As String, ByVal OpstoIme As Control, _
                       ByVal errProv As ErrorProvider)

        ' Settings from TekParam decide the mode: AlfaKatart "D" allows non-numeric codes, and
        ' AlfaKatartPoc "D" or "C" makes every input count as a code rather than a name search.
        sKojSifr = KojSifr
        opstoImeSif = OpstoIme
        tekGreska = errProv
        AlfaSifraPocnuva = False
        bAkoCistNumDodajNuli = False
        bSamoNum = True

        If TekParam.AlfaKatart = "D" Then
            bSamoNum = False
        End If

        pDozvSasijaMotor = Kluc.PrebarPoSasijaMoze

        If TekParam.AlfaKatartPoc = "D" Then
            AlfaSifraPocnuva = True
        ElseIf TekParam.AlfaKatartPoc = "C" Then
            AlfaSifraPocnuva = True
            bAkoCistNumDodajNuli = True
        End If

        ' iDolz is the code width; it caps MaxLength, is used to pad numeric codes and to split
        ' weighed-item barcodes.
        iDolz = UnvPosebniMaski.ArtSirProd

    End Sub

    Public ReadOnly Property SamoNum() As Boolean
        Get
            Return bSamoNum
        End Get
    End Property

#End Region

    Private Function NarPodigni(ByVal sBaraj As String, ByVal KojaNasoka As String, _
                                ByVal BaraPoIme As Boolean, ByRef NasaGreska As Greski) As Boolean
        Dim bCmd As New SqlClient.SqlCommand

        ' Without a connection the lookup fails at once and no error text is set.
        If ImaKon() = False Then Return False

        If tekGreska IsNot Nothing Then
            tekGreska.SetError(Me, "")
        End If

        Dim NajdenArt As Boolean = False

        If BaraPoIme = False Then
            If bSamoNum = True Then
                ' In numeric mode the code is normalized to the configured width by
                ' TekProm.SrediSifra before lookup; otherwise it is only upper-cased.
                sBaraj = TekProm.SrediSifra(sBaraj, iDolz)
            Else
                sBaraj = UCase(sBaraj)
            End If
            NajdenArt = ResiPoSifra(sBaraj)
        Else
            sBaraj = UCase(sBaraj)
            NajdenArt = ResiPoIme(sBaraj)
        End If

        Return NajdenArt
    End Function

    Private Function ResiPoSifra(ByVal sBaraj As String) As Boolean
        ' Cache hit: the same code as the last successful lookup reuses the stored name without
        ' querying again.
        If bProverenaSifra <> "" AndAlso sBaraj = bProverenaSifra Then
            Me.Text = sBaraj
            opstoImeSif.Text = bImeArt.Trim
            Return True
        End If
        bProverenaSifra = ""

        Dim NajdenArt As Boolean

        Dim Narac As String
        Dim sGoriva As String
        Dim sSostojbaOpis As Decimal
        Dim sStavkaCena As Decimal

        ' With fixed conditional prices, NajdiCeniITar still fills the article fields, but only
        ' the conditional-price lookup for today's date and UslCeniFixMap decides whether the
        ' article counts as found.
        If UslCeniFixIma = True Then
            UnvMater.NajdiCeniITar(Zemi.MojaOrgEd, sBaraj, bCena, bTar, bProcOsn, bImeArt, _
                                                   bEdMera, Narac, bSostojba, sGoriva, sSostojbaOpis)

            NajdenArt = UnvUslKomerc.NajdiUslCena(True, 2, sBaraj, "", bCena, Date.Today, _
                                                                  UslCeniFixMap, sStavkaCena)
        Else
            NajdenArt = UnvMater.NajdiCeniITar(Zemi.MojaOrgEd, sBaraj, bCena, bTar, bProcOsn, bImeArt, _
                                                   bEdMera, Narac, bSostojba, sGoriva, sSostojbaOpis)
        End If

        ' A hit with an empty name and a zero price is treated as not found.
        If NajdenArt = True AndAlso bImeArt.Trim = "" AndAlso bCena = 0 Then
            NajdenArt = False
        End If

        If NajdenArt = True Then
            If Narac = "N" Then
                ' When Narac is "N" the percentage is added to the price; for example 10.50 with
                ' ProcOsn 18 gives Math.Round(10.50 × 1.18, 2) = 12.39.
                bCena = Math.Round(bCena * (1 + (bProcOsn / 100)), 2)
            End If
            Me.Text = sBaraj
        Else
            Me.Text = ""
        End If
        opstoImeSif.Text = bImeArt.Trim

        If NajdenArt = True Then
            bProverenaSifra = Me.Text
        Else
            ' On a miss the text has been cleared and selected, so the user can type again
            ' straight away.
            Me.SelectAll()
        End If

        Return NajdenArt
    End Function

    Private Function ResiPoIme(ByVal sBaraj As String) As Boolean
        Dim frmPomosnaTabelaIme As frmBrzArt
        Dim cmSlednaSifra As New SqlClient.SqlCommand
        Dim iSifra As String

        Dim ZemiAkoImaNarac As String = TekParam.ZemiStr("ProdZalSporedNarac")

        With cmSlednaSifra
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_zemiart_ime"
            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Zemi.MojaOrgEd))
            .Parameters.Add(New SqlClient.SqlParameter("@Param2", sBaraj))

            ' Any value of ProdZalSporedNarac other than "D" is sent as "N".
            If ZemiAkoImaNarac = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZalSporedNar", ZemiAkoImaNarac))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ZalSporedNar", "N"))
            End If
        End With

        frmPomosnaTabelaIme = New frmBrzArt(cmSlednaSifra, "I", "D")
        frmPomosnaTabelaIme.ShowDialog()
        iSifra = frmPomosnaTabelaIme.Odbrano
        ' A read-only box discards the picked code, so the picker cannot change it.
        If Me.ReadOnly = True Then iSifra = ""
        frmPomosnaTabelaIme.Close()
        frmPomosnaTabelaIme.Dispose()
        cmSlednaSifra.Dispose()

        If iSifra <> "" Then
            Me.Text = iSifra
            ' Queues an Enter keystroke so the chosen code is processed as if the user had typed
            ' it and pressed Enter.
            SendKeys.Send("" & Chr(13) & "")
            Return True
        End If

        Return False
    End Function

    Private Sub TugaSifra_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            If e.KeyCode = Keys.F12 Then
                ' F12 opens the name picker with the current text, whatever the mode.
                ResiPoIme(Me.Text.Trim)
                e.Handled = True
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub TugaSifra_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim cTaster As Char
        cTaster = e.KeyChar

        If Char.IsLetterOrDigit(cTaster) Then
            ' Only letters and digits mark a change; other keys leave ImaPromena as it was.
            ImaPromena = True
            Exit Sub
        End If

    End Sub

    Public Sub EveTiBarKod(ByVal wBarKod As String, ByRef Kolicina As Decimal)

        ' A barcode starting with "2" and at least iDolz + 6 characters long holds the code
        ' followed by a weight in thousandths. With iDolz 6, "2123456001500" gives code "123456"
        ' and quantity 1500 / 1000 = 1.5.
        If wBarKod.Length >= 1 + iDolz + 5 AndAlso _
            wBarKod.StartsWith("2") Then
            Me.Text = wBarKod.Substring(1, iDolz)
            Try
                ' If the weight part cannot be read the exception is swallowed and Kolicina keeps
                ' the caller's value.
                Kolicina = Konv.TxtVoDec(wBarKod.Substring(1 + iDolz, wBarKod.Length - 1 - iDolz)) / 1000
            Catch ex As Exception
            End Try

        Else
            bSifBoja = ""
            bSifGol = ""
            ' Any other barcode goes through the barcode table, which may also yield colour and
            ' size codes; the quantity is set to 0.
            Me.Text = BarKod.NajdiSifraOdBar(wBarKod, bSifBoja, bSifGol)
            Kolicina = 0
        End If
        ImaPromena = True
        If Me.Text <> "" Then
            ' Enter is sent only when a code was resolved, so an unknown barcode leaves the box
            ' empty for retyping.
            SendKeys.Send("" & Chr(13) & "")
        End If
    End Sub

    Private Sub TugaSifra_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Me.Tag = Me.Text
        ImaPromena = False
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' The limit is reset on every change; MaxLength 0 means no limit, so text recognized as a
        ' name search may be longer than a code.
        Me.MaxLength = iDolz

        If AlfaSifraPocnuva = False Then
            If TekProm.DaliPoIme(Me.Text) = True Then
                Me.MaxLength = 0
            End If
        End If

        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim JasOtfrli As Boolean = Not JasSumVoRed()

        ' The lookup runs even when the box is read-only or disabled, but only an editable,
        ' enabled box can block focus from leaving.
        If Not Me.ReadOnly AndAlso Me.Enabled Then
            e.Cancel = JasOtfrli
        End If
        MyBase.OnValidating(e)
    End Sub

    Public Overrides Function VoRed() As Boolean
        Return JasSumVoRed()
    End Function

    Private Function JasSumVoRed() As Boolean
        Dim NasaGreska As New Greski
        Dim bBarKod As String

        Me.Text = Trim(Me.Text)

        If tekGreska IsNot Nothing Then
            tekGreska.SetError(Me, "")
        End If

        bSifBoja = ""
        bSifGol = ""

        ' "+" followed by a barcode is replaced by the matching article code; an unknown barcode
        ' beeps and empties the box.
        If Me.Text.StartsWith(KeybPrefixBarKod) Then
            bBarKod = BarKod.NajdiSifraOdBar(Text.Substring(1), bSifBoja, bSifGol)

            If bBarKod <> "" Then
                Me.Text = bBarKod
            Else
                Beep()
                Me.Text = ""
            End If


        ElseIf pDozvSasijaMotor AndAlso Text.StartsWith(KeybPrefixSasija) Then
            bBarKod = NasPanelPopUpArtikl.BarajPoSasijaMotor(Text.Substring(1), True)
            If bBarKod <> "" Then
                Me.Text = bBarKod
            End If
        End If

        If Me.Text = "" And bMozePrazna = False Then
            If Not tekGreska Is Nothing Then
                If Me.Text = "" Then tekGreska.SetError(Me, resTek.GetString("mora"))
            End If
            Return True
        End If

        ' When an empty value is allowed, the companion name box is cleared and validation passes.
        If bMozePrazna = True And Me.Text = "" Then
            Me.opstoImeSif.Text = ""
            Return True
        End If

        Try
            If (Not AlfaSifraPocnuva) And (TekProm.DaliPoIme(Me.Text) = True) Then
                ' A name search always returns False so focus stays; a pick from the dialog writes
                ' the code and sends Enter, which runs the code path.
                NarPodigni(Me.Text, "SledenEdnakov", True, NasaGreska)
                Return False
            Else
                If NarPodigni(Me.Text, _
                              "Tocen", False, _
                              NasaGreska) = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Any exception from the lookup is shown on the error provider and fails validation.
            If Not tekGreska Is Nothing Then
                tekGreska.SetError(Me, ex.GetBaseException.ToString & " " & ex.Message)
            End If
            Return False
        End Try

        Return True

    End Function

    Public WriteOnly Property VoForma() As EkranOpst
        Set(ByVal Value As EkranOpst)
            bVoForma = Value
        End Set
    End Property

    Public ReadOnly Property EdMera() As String
        Get
            Return bEdMera
        End Get
    End Property

    Public ReadOnly Property ProcOsn() As Decimal
        Get
            Return bProcOsn
        End Get
    End Property

    Public ReadOnly Property SifTar() As String
        Get
            Return bTar
        End Get
    End Property

    Public ReadOnly Property Cena() As Decimal
        Get
            Return bCena
        End Get
    End Property

    Public ReadOnly Property Sostojba() As Decimal
        Get
            Return bSostojba
        End Get
    End Property

    Public ReadOnly Property ProverenaSifra() As String
        Get
            Return bProverenaSifra
        End Get
    End Property

    Public ReadOnly Property ImeArt() As String
        Get
            Return bImeArt
        End Get
    End Property

    Public Property UslCeniFixMap() As String
        Set(ByVal Value As String)
            bUslCeniFixMap = Value
        End Set
        Get
            Return bUslCeniFixMap
        End Get
    End Property

    Public Property UslCeniFixIma() As Boolean
        Set(ByVal Value As Boolean)
            bUslCeniFixIma = Value
        End Set
        Get
            Return bUslCeniFixIma
        End Get
    End Property

    Public ReadOnly Property Sifra_Boja() As String
        Get
            Return bSifBoja
        End Get
    End Property

    Public ReadOnly Property Sifra_Gol() As String
        Get
            Return bSifGol
        End Get
    End Property
End Class
