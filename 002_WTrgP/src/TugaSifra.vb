' Implements a code-entry text box that checks a typed code against a lookup table and writes the
' matching name into a companion control. Every constructor funnels into CistNov, which fixes the
' table, length, numeric or alpha mode, leading-zero mode, barcode permission and the stored
' procedure names; NarPodigni then reads those fields to normalise the input, run the procedure
' and write back code and name. KeyDown sends PageUp/PageDown to stepping, F12 to the PrikMaticTab
' picker and End to quick-search panels, and KeyPress collects barcodes after Ctrl+B or '#'.
' Validation runs through JasSumVoRed, which resolves '+' and '.' prefixes, applies the empty rule
' and does an exact or by-name lookup. Enter copies the text into Tag, and failed steps and the
' picker restore it from there.
Option Strict On
Option Explicit On
Public Class TugaSifra
    Inherits OpstTextBox

    ''' <summary>
    ''' Picture label built by SrediDesnoSlika, added to the parent on first focus and hidden on
    ''' Leave; declared WithEvents so bOpstLblSlika_Click can open the picker.
    ''' </summary>
    Private WithEvents bOpstLblSlika As OpstLblSlika

    Private Const KeybPrefixBarKod As String = "+"
    Private Const KeybPrefixSasija As String = "."

    Private bDaliVozilo As String = "N"

    ''' <summary>
    ''' Set by a letter or digit keypress or a successful picker choice, cleared on Enter, by
    ''' PamtiImaloEnter and after each PageUp/PageDown; while it is True the next step decides again
    ''' from the text whether to search by name or by code.
    ''' </summary>
    Private ImaPromenaPoPgUpDn As Boolean = False 'za da znaeme dali korisnikot vo sifraPgup Pgdn imalo promena vo tekovnata vrednost

    ''' <summary>
    ''' One flag shared by all four popup fields: whichever panel the End key builds first is kept
    ''' and reused on later presses.
    ''' </summary>
    Private bKreiranPanel As Boolean = False 'pl za da gledame dali e napraven panelot

    ''' <summary>
    ''' Host form from VoForma; the article panel cannot open without it and beeps, while the other
    ''' panels fall back to oForm.
    ''' </summary>
    Private bVoForma As Form

    Private bMozePageUpDown As Boolean = True

    Private sSifra As String
    ''' <summary>
    ''' Companion control that receives the found name; it is cleared on a failed lookup or an
    ''' allowed empty value.
    ''' </summary>
    Private opstoImeSif As Control
    Private iDolz As Integer
    ''' <summary>
    ''' Lookup table name; after CistNov it never holds "Vozila", because that value is mapped to
    ''' "KatArt".
    ''' </summary>
    Private sKojSifr As String
    ''' <summary>
    ''' True while PageUp/PageDown stepping works by name; any other key and the start of validation
    ''' reset it to False.
    ''' </summary>
    Private BarajPoIme As Boolean
    ''' <summary>
    ''' Optional error provider; each use checks it for Nothing first.
    ''' </summary>
    Private tekGreska As ErrorProvider
    ''' <summary>
    ''' When True an empty box validates and clears the name; otherwise an empty box gets the "mora"
    ''' message.
    ''' </summary>
    Private bMozePrazna As Boolean = False '2007/09/18

    ''' <summary>
    ''' When True the text is always treated as a code: by-name detection in stepping, validation
    ''' and MaxLength is skipped.
    ''' </summary>
    Private AlfaSifra As Boolean
    ''' <summary>
    ''' Padding applies even outside numeric-only mode, but only when the typed text is all digits.
    ''' </summary>
    Private bAkoCistNumDodajNuli As Boolean = False 'ako e cisto num dodadi nuli
    ''' <summary>
    ''' The padding flags are tested in a fixed order in NarPodigni and SrediNuliAkoTreba: 6 places,
    ''' then 5-or-8, then bDodajNuliDoDolz, then 8-to-10, and otherwise iDolz.
    ''' </summary>
    Private bDodajNuliDo6Mesta As Boolean = False  '2011/02/02     ‘dodadi nuli do 6 mesta
    Private bDodajNuliDo5ili8Mesta As Boolean = False  '2017.05.24 dodadi nuli do 5 ili 8 mesta
    Private bDodajNuliDo8MestaSlobDo10 As Boolean = False  '2019-10-19 'dodadi nuli do 8 mesta ako zadeni kolku sto imaat ostavi gi bez dodavanje
    ''' <summary>
    ''' Zero turns this mode off; only the "Grupi" table sets it.
    ''' </summary>
    Private bDodajNuliDoDolz As Integer = 0 'ako e neshto go napolnet

    ''' <summary>
    ''' Numeric-only mode: typed codes go through the padding rules instead of being upper-cased.
    ''' </summary>
    Private bSamoNum As Boolean
    Private bLatinOpis As Boolean = False
    Private bKirZaradiPrebar As Boolean = False

    ''' <summary>
    ''' True while a barcode is being collected; Ctrl+B or '#' on an empty box starts it, and Enter
    ''' in KeyPress or OnValidating ends it.
    ''' </summary>
    Private bPocnaBarKod As Boolean = False

    ''' <summary>
    ''' Result of BarKod.ProvDaliMozeBar for this table; it gates both the Ctrl+B/'#' route and the
    ''' '+' prefix in validation.
    ''' </summary>
    Private pDozvBar As Boolean = False
    ''' <summary>
    ''' Characters gathered during barcode mode; the keys are swallowed so they never reach the box.
    ''' </summary>
    Private pAkumBar As String
    ''' <summary>
    ''' Enables the '.' prefix search through NasPanelPopUpArtikl, only for "KatArt".
    ''' </summary>
    Private pDozvSasijaMotor As Boolean = False

    ''' <summary>
    ''' Set when the code was resolved from a barcode, cleared on Enter; bOdBarKodPamti keeps the
    ''' raw barcode.
    ''' </summary>
    Private bOdBarKodDali As Boolean
    Private bOdBarKodPamti As String
    ''' <summary>
    ''' Filled only by the constructor without a length argument; every read of it is guarded by
    ''' bPoKompaktnaVerzija.
    ''' </summary>
    Private bKarakteristikiSifrovnici As Sifrovnici.KarakteristikiSifrovnici
    Private bPoKompaktnaVerzija As Boolean

    ''' <summary>
    ''' Stored procedure names for stepping by code and by name, built at the end of CistNov.
    ''' </summary>
    Private bRutinaLkpSleden As String
    Private bRutinaLkpSledenIme As String
    Private bSifKupKartFilt As String
    Private bSpecFiltPrasaj As Boolean = True

    ''' <summary>
    ''' Colour, size and measured quantity filled ByRef by BarKod.NajdiSifraOdBar; the colour and
    ''' size are cleared on every keypress.
    ''' </summary>
    Private bSifBoja As String = ""
    Private bSifGol As String = ""
    Private bMerenaKolic As Decimal = 0
    ''' <summary>
    ''' No member here assigns it, so SrediDesnoSlika creates the picture label for every instance.
    ''' </summary>
    Private bDodadiDesnoSlika As String = "D"
    Private bImaSlika As Boolean
    Private bDodSlika As Boolean
    Private bTekSys As Boolean

    ''' <summary>
    ''' Enables the '/' style-pick shortcut in KeyPress.
    ''' </summary>
    Private bKatartE As Boolean 'privremeno vo nov konstruktor gi zimam i ovie sega

    ''' <summary>
    ''' Table traits come from Sifrovnici.OdrKarakteristiki; the leading-zero flags are set before
    ''' CistNov, which runs with the compact flag so it takes its length from those traits.
    ''' </summary>
    Public Sub New(ByVal KojSifr As String, ByVal opstoIme As System.Windows.Forms.Control, Optional ByVal errProv As Windows.Forms.ErrorProvider = Nothing, Optional ByVal MozePrazna As Boolean = False)
        MyBase.New()

        bKarakteristikiSifrovnici = Sifrovnici.OdrKarakteristiki(KojSifr)
        If bKarakteristikiSifrovnici.VodeckiNuli = WTrgP.Sifrovnici.KakviVodeckiNuli.VodeckiNuliDo6Mesta Then
            bDodajNuliDo6Mesta = True
        ElseIf bKarakteristikiSifrovnici.VodeckiNuli = WTrgP.Sifrovnici.KakviVodeckiNuli.VodeckiNuliDo5ili8Mesta Then
            bDodajNuliDo5ili8Mesta = True
        End If

        ' CistNov may still replace this length, for instance for "Grupi".
        CistNov(KojSifr, bKarakteristikiSifrovnici.Dolzina, opstoIme, errProv, True)

        bMozePrazna = MozePrazna
    End Sub

    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal errProv As System.Windows.Forms.ErrorProvider)
        MyBase.New()

        CistNov(KojSifr, Dolz, opstoIme, errProv, False)
    End Sub

    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, Optional ByVal errProv As System.Windows.Forms.ErrorProvider = Nothing, Optional ByVal MozePrazna As Boolean = False)
        MyBase.New()

        CistNov(KojSifr, Dolz, opstoIme, errProv, False)

        bMozePrazna = MozePrazna
    End Sub

    ''' <summary>
    ''' Whatever AlfaSifra CistNov set is overwritten here with the caller's value.
    ''' </summary>
    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal DaliAlfaSifra As Boolean, ByVal errProv As System.Windows.Forms.ErrorProvider)
        MyBase.New()

        CistNov(KojSifr, Dolz, opstoIme, errProv, False)
        AlfaSifra = DaliAlfaSifra
    End Sub

    ' Callers pass DaliAlfaSifra without errProv. It is Object so that Nothing in this place still reaches errProv above.
    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal DaliAlfaSifra As Object)
        Me.New(KojSifr, Dolz, opstoIme, CBool(DaliAlfaSifra), Nothing)
    End Sub

    ''' <summary>
    ''' MozePrazna and DaliAlfaSifra are assigned after CistNov, so they override anything it set.
    ''' </summary>
    Public Sub New(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal opstoIme As System.Windows.Forms.Control, ByVal DaliAlfaSifra As Boolean, ByVal errProv As System.Windows.Forms.ErrorProvider, ByVal MozePrazna As Boolean)
        MyBase.New()

        CistNov(KojSifr, Dolz, opstoIme, errProv, False)
        bMozePrazna = MozePrazna
        AlfaSifra = DaliAlfaSifra
    End Sub

    ''' <summary>
    ''' Only sets fields and never clears flags such as bDodajNuliDo6Mesta, so a repeated call keeps
    ''' flags that an earlier call set to True.
    ''' </summary>
    Public Sub CistNov(ByVal KojSifr As String, ByVal Dolz As Integer, ByVal OpstoIme As Control, ByVal errProv As ErrorProvider, ByVal KompaktnaVerzijaKonstruktor As Boolean)

        ' Vehicles share every "KatArt" rule, and bDaliVozilo keeps the real table name for the
        ' database and the picker.
        If KojSifr = "Vozila" Then
            KojSifr = "KatArt"
            bDaliVozilo = "D"
        End If


        sKojSifr = KojSifr
        iDolz = Dolz
        ' With DM5 "D" the box accepts 5 characters but pads numeric input to 3: "7" is padded
        ' with a target of 3, while "1234" (4 digits, over 3) is kept as typed. Otherwise a
        ' GrupaDolz over 3 sets both the length and the padding target.
        If sKojSifr = "Grupi" Then
            If TekParam.DM5 = "D" Then
                iDolz = 5
                bDodajNuliDoDolz = 3
            ElseIf TekParam.GrupaDolz > 3 Then
                iDolz = TekParam.GrupaDolz
                bDodajNuliDoDolz = iDolz
            End If
        End If


        opstoImeSif = OpstoIme
        tekGreska = errProv

        PostToolTip()

        ' KojSifr already holds "KatArt" here for vehicles.
        pDozvBar = BarKod.ProvDaliMozeBar(KojSifr)
        If sKojSifr = "KatArt" Then
            If Kluc.PrebarPoSasijaMoze Then pDozvSasijaMotor = True
        End If


        bPoKompaktnaVerzija = KompaktnaVerzijaKonstruktor

        'vo nov konstruktor gi zimam i ovie slike
        If KompaktnaVerzijaKonstruktor Then
            AlfaSifra = Not bKarakteristikiSifrovnici.ZapocnuvaSoNum
            bSamoNum = bKarakteristikiSifrovnici.CistoNumericki
            If bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum Then
                bAkoCistNumDodajNuli = True
            End If

            If sKojSifr = "KatArt" Then
                bKatartE = True
            End If

        Else
            ' For "KatArt" with AlfaKatart "D", AlfaKatartPoc "D" allows alpha codes and "C" also
            ' pads input that is all digits.
            If sKojSifr = "KatArt" AndAlso TekParam.AlfaKatart = "D" Then
                bSamoNum = False
                If TekParam.AlfaKatartPoc = "D" Then
                    AlfaSifra = True
                ElseIf TekParam.AlfaKatartPoc = "C" Then
                    AlfaSifra = True
                    bAkoCistNumDodajNuli = True
                End If

            ElseIf sKojSifr = "KatArt" AndAlso TekParam.AlfaKatartPoc = "6" Then
                bSamoNum = True
                bDodajNuliDo6Mesta = True
            ElseIf sKojSifr = "KatArt" AndAlso TekParam.AlfaKatartPoc = "68" Then  '2017.05.24
                bSamoNum = True
                bDodajNuliDo5ili8Mesta = True

            ElseIf sKojSifr = "Podgrupi" AndAlso TekParam.AlfaPodgrupa = "D" Then
                bSamoNum = False
            ElseIf sKojSifr = "KatHier" AndAlso TekParam.AlfaKatHier = "D" Then
                bSamoNum = False

            ElseIf sKojSifr <> "Anal" AndAlso sKojSifr <> "Gtipkup" AndAlso sKojSifr <> "GrOrg" AndAlso sKojSifr.ToUpper <> "SYSUSERS" AndAlso sKojSifr <> "Nivo" _
                AndAlso sKojSifr <> "BankSmetki" AndAlso sKojSifr <> "VidVozila" AndAlso sKojSifr <> "KatHier" AndAlso sKojSifr <> "AkciiPromo" AndAlso sKojSifr <> "KonfSlaganje" _
                AndAlso sKojSifr <> "GrPat" AndAlso sKojSifr <> "VidDog" AndAlso sKojSifr <> "TarModel" AndAlso sKojSifr <> "FormulaDef" AndAlso sKojSifr <> "ATCKodovi" _
                AndAlso sKojSifr <> "GrKup" AndAlso sKojSifr.ToUpper <> "DBUSERS" AndAlso sKojSifr <> "VelicSkala" AndAlso sKojSifr <> "TipAktivnosti" AndAlso sKojSifr <> "WhmLokacija" _
                AndAlso sKojSifr <> "GrDok" AndAlso sKojSifr <> "Asortiman" AndAlso sKojSifr <> "Oblast" AndAlso sKojSifr <> "PodOblast" AndAlso sKojSifr <> "Masini" _
                AndAlso sKojSifr <> "OperaciiNaMasini" AndAlso sKojSifr <> "PriciniZaZastoj" AndAlso sKojSifr <> "Linii" AndAlso sKojSifr <> "ProizProces" AndAlso sKojSifr <> "StilTXT" AndAlso sKojSifr <> "Stil" Then
                bSamoNum = True
            Else
                bSamoNum = False
            End If

            'ova e prilicno mrtvo ama go zema dolzinata vo vo parametri
            If sKojSifr = "KatArt" Then
                bKatartE = True
                If bDodajNuliDo5ili8Mesta Then
                    If TekParam.AlfaKatNad8 = "D" Then
                        iDolz = 10
                    Else
                        iDolz = 8
                    End If
                Else
                    iDolz = TekParam.ArtSir
                End If
                If TekParam.P_KirLatImeArt = "L" Then
                    bLatinOpis = True
                End If

            ElseIf sKojSifr = "Podgrupi" OrElse sKojSifr = "Grupi" Then
                If TekParam.P_KirLatGrupi = "L" Then
                    bLatinOpis = True
                End If

            ElseIf sKojSifr = "OrgEd" Then
                iDolz = TekParam.DolzOrg

            ElseIf sKojSifr = "CBroevi" Then
                ' CarBroj_8_10 "D" allows 10 characters and turns on the 8-to-10 rule.
                If TekParam.CarBroj_8_10 = "D" Then
                    iDolz = 10
                    bDodajNuliDo8MestaSlobDo10 = True
                End If
            End If
        End If

        ' Procedure names take the table as a suffix, so "Komint" gives "SP_lkpSleden_Komint" and
        ' "SP_lkpSleden_Ime_Komint". Vehicles change only the code procedure, to
        ' "SP_lkpSleden_Alt", and "KatHier" and "Proekt" share the "_MK" pair.
        bRutinaLkpSleden = "SP_lkpSleden"
        bRutinaLkpSledenIme = "SP_lkpSleden_Ime"

        If bDaliVozilo = "D" Then
            bRutinaLkpSleden = bRutinaLkpSleden & "_Alt"
        ElseIf KojSifr = "KatHier" Then
            bRutinaLkpSleden = bRutinaLkpSleden & "_MK"
            bRutinaLkpSledenIme = bRutinaLkpSledenIme & "_MK"
        ElseIf KojSifr = "Proekt" Then
            bRutinaLkpSleden = bRutinaLkpSleden & "_MK"
            bRutinaLkpSledenIme = bRutinaLkpSledenIme & "_MK"

        Else
            bRutinaLkpSleden = bRutinaLkpSleden & "_" & KojSifr
            bRutinaLkpSledenIme = bRutinaLkpSledenIme & "_" & KojSifr
        End If
        SrediDesnoSlika()
    End Sub
    Public ReadOnly Property SamoNum() As Boolean
        Get
            SamoNum = bSamoNum
        End Get
    End Property

    Public ReadOnly Property LatinOpis() As Boolean
        Get
            LatinOpis = bLatinOpis
        End Get
    End Property

    Public Property KirZaradiPrebar() As Boolean
        Get
            KirZaradiPrebar = bKirZaradiPrebar
        End Get
        Set(ByVal Kir As Boolean)
            bKirZaradiPrebar = Kir
        End Set
    End Property

    Public Property TekSys() As Boolean
        Get
            TekSys = bTekSys
        End Get
        Set(ByVal sysTek As Boolean)
            bTekSys = sysTek
        End Set
    End Property

    ''' <summary>
    ''' A new ToolTip is built on each call. The delays are in milliseconds: 1000 before showing,
    ''' 5000 on screen and 500 between controls. ShowAlways shows the tip even when the form is not
    ''' active.
    ''' </summary>
    Private Sub PostToolTip()
        Dim wToolEdit As New ToolTip()


        ' Set up the ToolTip text for the Object. 
        wToolEdit.AutoPopDelay = 5000
        wToolEdit.InitialDelay = 1000
        wToolEdit.ReshowDelay = 500
        wToolEdit.ShowAlways = True
        wToolEdit.SetToolTip(CType(Me, Control), resTek.GetStrRob("tooltiptugasif"))

    End Sub

    Public ReadOnly Property PocnaBarKod() As Boolean
        Get
            PocnaBarKod = bPocnaBarKod
        End Get
    End Property

    Public Property OdBarKodDali() As Boolean
        Get
            OdBarKodDali = bOdBarKodDali
        End Get
        Set(ByVal OdBarKod As Boolean)
            bOdBarKodDali = OdBarKod
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored barcode trimmed.
    ''' </summary>
    Public ReadOnly Property OdBarKodPamti() As String
        Get
            OdBarKodPamti = Konv.ObjVoStr(bOdBarKodPamti).Trim
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the stored procedure's return value is 0, after writing the found code
    ''' into the box and the name into the companion. Returns False at once when ImaKon fails.
    ''' Database exceptions reach the caller: KeyDown shows them in a message box and JasSumVoRed
    ''' puts them on the error provider.
    ''' </summary>
    Private Function NarPodigni(ByVal sBaraj As String, ByVal KojaNasoka As String, ByVal PoIme As Boolean, ByRef NasaGreska As Greski) As Boolean
        Dim bRet As Boolean = True
        Dim AlfaMozeVal As String
        Dim bBarajPoSlInic As Boolean

        Dim SlSlednaSifra As String
        Dim sRutinaSpec As New SqlClient.SqlCommand
        Dim pParameterNameSP As String

        AlfaMozeVal = "N"

        If Not ImaKon() Then Return False
        If Not tekGreska Is Nothing Then tekGreska.SetError(CType(Me, Control), "")

        If Not PoIme Then
            ' Example in the 5-or-8 mode: digits "123" give a string of length 3, which is at most
            ' 5, so SrediSifra gets a target of 6; 7 digits get 8; 9 digits keep their own length
            ' as target.
            If bSamoNum Or (bAkoCistNumDodajNuli AndAlso SamoNumVoStr(sBaraj)) Then
                If bDodajNuliDo6Mesta = True Then
                    sBaraj = CStr(SrediSifra(sBaraj, 6))
                ElseIf bDodajNuliDo5ili8Mesta Then '2017.05.24
                    Dim vInt As String = CStr(Konv.TxtVoInt(sBaraj))
                    If vInt.Length <= 5 Then
                        sBaraj = CStr(SrediSifra(vInt, 6))
                    ElseIf vInt.Length > 8 Then
                        sBaraj = CStr(SrediSifra(vInt, vInt.Length))
                    Else
                        sBaraj = CStr(SrediSifra(vInt, 8))
                    End If
                ElseIf bDodajNuliDoDolz > 0 Then
                    Dim vInt2 As String = CStr(Konv.TxtVoInt(sBaraj))
                    If vInt2.Length <= bDodajNuliDoDolz Then
                        sBaraj = CStr(SrediSifra(vInt2, bDodajNuliDoDolz))
                    Else
                        sBaraj = vInt2
                    End If
                ElseIf bDodajNuliDo8MestaSlobDo10 Then    '2019-10-19
                    If sBaraj.Length < 8 Then
                        sBaraj = TekProm.SrediSifra(sBaraj, 8)
                    ElseIf sBaraj.Length > 10 Then
                        sBaraj = sBaraj.Substring(0, 10)
                    End If

                Else
                    sBaraj = CStr(SrediSifra(sBaraj, iDolz))
                End If


            Else
                ' Alpha codes and names are upper-cased before the call.
                sBaraj = UCase(sBaraj)
            End If
        Else
            sBaraj = UCase(sBaraj) 'vo bazata vo rutinata Ime e UPPER isto taka 
        End If

        'Gi zema slednata sifra i slednoto Mesto vo lookupot
        bBarajPoSlInic = True

        If PoIme Then
            pParameterNameSP = bRutinaLkpSledenIme
            SlSlednaSifra = "@Ime"
        Else
            pParameterNameSP = bRutinaLkpSleden
            SlSlednaSifra = "@Sifra"
            If KojaNasoka = "Tocen" Then
                bBarajPoSlInic = False
            End If

            ' @AlfaMoze "D" lets the procedure treat the code as alpha. With AlfaKatartPoc "C",
            ' input that is all digits is sent with "N" so it is compared as a padded number.
            If sKojSifr = "KatArt" AndAlso TekParam.AlfaKatart = "D" Then

                If TekParam.AlfaKatartPoc = "C" AndAlso SamoNumVoStr(sBaraj) Then
                    AlfaMozeVal = "N"
                Else
                    AlfaMozeVal = "D"
                End If

            ElseIf sKojSifr = "Podgrupi" AndAlso TekParam.AlfaPodgrupa = "D" Then
                AlfaMozeVal = "D"
            ElseIf sKojSifr = "KatHier" AndAlso TekParam.AlfaKatHier = "D" Then
                AlfaMozeVal = "D"

            ElseIf sKojSifr = "ATCKodovi" Then
                AlfaMozeVal = "D"

            ElseIf bPoKompaktnaVerzija AndAlso (Not bKarakteristikiSifrovnici.CistoNumericki) Then
                If (Not bKarakteristikiSifrovnici.ZapocnuvaSoNum) AndAlso bKarakteristikiSifrovnici.VodeckiNuli = WTrgP.Sifrovnici.KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum AndAlso SamoNumVoStr(sBaraj) Then
                    AlfaMozeVal = "N"
                Else
                    AlfaMozeVal = "D"
                End If

            End If
        End If

        With sRutinaSpec
            .CommandType = CommandType.StoredProcedure
            .CommandText = pParameterNameSP
            .Connection = cn
            .Parameters.Clear()
            ' The first parameter is @Ime or @Sifra, depending on the direction chosen above.
            .Parameters.Add(New SqlClient.SqlParameter(SlSlednaSifra, sBaraj))
            If bDaliVozilo = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Vozila"))

            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", sKojSifr))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Nacin", KojaNasoka))
            If PoIme Then
                ' A by-name step also sends the current code as @OpcPrethSifra.
                .Parameters.Add(New SqlClient.SqlParameter("@OpcPrethSifra", Me.Text))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@AlfaMoze", AlfaMozeVal))
            End If

            If sKojSifr = "KartKor" AndAlso bSifKupKartFilt IsNot Nothing AndAlso bSifKupKartFilt <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Filter", bSifKupKartFilt))
            End If

            ' Output sized to iDolz, so at most that many characters come back; the fixed-width
            ' padding is trimmed when it is read.
            .Parameters.Add(New SqlClient.SqlParameter("@SlednaSifra", SqlDbType.Char, iDolz))
            .Parameters("@SlednaSifra").Direction = ParameterDirection.Output
            .Parameters("@SlednaSifra").Value = ""

            .Parameters.Add(New SqlClient.SqlParameter("@SlednoIme", SqlDbType.NChar, 70))
            .Parameters("@SlednoIme").Direction = ParameterDirection.Output
            .Parameters("@SlednoIme").Value = ""
            .Parameters.Add(New SqlClient.SqlParameter("@SlednoIme2", SqlDbType.NChar, 70))
            .Parameters("@SlednoIme2").Direction = ParameterDirection.Output
            .Parameters("@SlednoIme2").Value = ""

            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            ' The procedure's return value lands here, and 0 means found.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If CLng(.Parameters("@Greska").Value) = 0 Then

                ' A successful lookup also clears the first status-bar panel of oForm.
                oForm.staPrv.Panels(0).Text = ""
                Me.Text = CStr(.Parameters("@SlednaSifra").Value).Trim
                opstoImeSif.Text = CStr(.Parameters("@SlednoIme").Value).Trim

                ' The second name is appended in brackets: name "Bolt" with second name "M8" shows
                ' "Bolt  (M8)". Articles skip this when DM5 is "D", and other compact tables show
                ' it only when their traits ask for it.
                If sKojSifr = "KatArt" Then
                    Dim ImeSlOpisArt As String = Konv.ObjVoStr(.Parameters("@SlednoIme2").Value).Trim
                    If ImeSlOpisArt <> "" Then
                        If TekParam.DM5 <> "D" Then
                            opstoImeSif.Text &= "  (" & ImeSlOpisArt & ")"
                        End If
                    End If
                ElseIf bPoKompaktnaVerzija AndAlso bKarakteristikiSifrovnici.SlednoIme2 Then

                    Dim ImeSlOpisArt As String = Konv.ObjVoStr(.Parameters("@SlednoIme2").Value).Trim
                    If ImeSlOpisArt <> "" Then
                        opstoImeSif.Text &= "  (" & ImeSlOpisArt & ")"
                    End If
                End If
                NarPodigni = True

                If bBarajPoSlInic Then
                    JaviImamPrivrVrednost()
                End If
            Else
                NarPodigni = False
                If Not tekGreska Is Nothing Then tekGreska.SetError(CType(Me, Control), resTek.GetStrRob("nepostoi"))
                Me.SelectAll()
                opstoImeSif.Text = ""
            End If
        End With

    End Function

    ''' <summary>
    ''' Public so code outside the class can raise ImamPrivrVrednost too.
    ''' </summary>
    Public Sub JaviImamPrivrVrednost()
        RaiseEvent ImamPrivrVrednost()
    End Sub

    ''' <summary>
    ''' F12 opens the picker, End opens quick search, Ctrl+B starts barcode collection and
    ''' PageUp/PageDown step through the table. Any other key ends by-name stepping. Exceptions
    ''' appear in a message box rather than leaving the handler.
    ''' </summary>
    Private Sub TugaSifra_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            If e.KeyCode = Keys.F12 Then
                ListajSifrovnik()
            ElseIf e.KeyCode = Keys.End Then
                ProbajBrzPrebar()
            ElseIf e.KeyCode = Keys.B AndAlso e.Control Then
                pAkumBar = ""
                bPocnaBarKod = True
                e.Handled = True

            ElseIf e.KeyCode = Keys.PageDown OrElse e.KeyCode = Keys.PageUp Then
                ' With stepping turned off, the key only resets BarajPoIme.
                If Not bMozePageUpDown Then
                    BarajPoIme = False
                    Return
                End If

                ImaPromena = True

                Dim sBaraj As String

                ' For non-alpha boxes the mode is chosen again only when the user typed since the
                ' last step, and an empty box always steps by name. When this step and the
                ' previous one are both by name, the search starts from the name shown in the
                ' companion, so repeated PageDown moves on from the last found name instead of the
                ' code.
                If Not AlfaSifra Then
                    Dim BarajPoImeStaro As Boolean = BarajPoIme
                    Dim DaliKatkoIme As Boolean = TekProm.DaliPoIme(Me.Text)
                    If ImaPromenaPoPgUpDn Then
                        If DaliKatkoIme Then
                            BarajPoIme = True
                        Else
                            BarajPoIme = False
                        End If
                    End If
                    If Text = "" Then BarajPoIme = True
                    ImaPromenaPoPgUpDn = False

                    If BarajPoIme And BarajPoImeStaro Then
                        sBaraj = opstoImeSif.Text.Trim
                    Else
                        sBaraj = Text.Trim ' taka na tag ne vrakjam brojka
                    End If
                Else
                    sBaraj = Me.Text.Trim
                End If

                ' Ctrl+PageDown and Ctrl+PageUp run no lookup. A read-only box only beeps, and a
                ' failed step puts back the text held in Tag since Enter.
                If e.KeyCode = Keys.PageDown AndAlso Not e.Control Then
                    Dim NasaGreska As New Greski
                    If Me.ReadOnly Then
                        Beep()  '2020-01-07
                    Else

                        If NarPodigni(sBaraj, "Sleden", BarajPoIme, NasaGreska) Then
                            Me.SelectAll()
                        Else
                            Me.Text = CStr(Me.Tag)
                            Me.SelectAll()
                        End If

                    End If
                ElseIf e.KeyCode = Keys.PageUp AndAlso Not e.Control Then
                    Dim NasaGreska As New Greski

                    If Me.ReadOnly Then
                        Beep()  '2020-01-07
                    Else
                        If NarPodigni(sBaraj, "Prethoden", BarajPoIme, NasaGreska) Then
                            Me.SelectAll()
                        Else
                            Me.Text = CStr(Me.Tag)
                            Me.SelectAll()
                        End If
                    End If
                End If

            Else
                BarajPoIme = False

            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Handles the '#' barcode start, the '/' style shortcut and the collection of barcode
    ''' characters; it also flags a letter or digit as a change.
    ''' </summary>
    Private Sub TugaSifra_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim Raboti As Boolean
        Dim wText As String = Nothing

        Dim KeyAscii As Char

        KeyAscii = e.KeyChar

        bSifBoja = ""
        bSifGol = ""

        ' '#' starts barcode mode only on an empty box or one holding just '#'; otherwise it is
        ' typed like any other character.
        If CStr(KeyAscii) = "#" Then
            Dim sBaraj As String = Me.Text.Trim
            If sBaraj = "" OrElse sBaraj = "#" Then
                pAkumBar = ""
                bPocnaBarKod = True
                e.Handled = True
                Return
            End If

        ElseIf bKatartE AndAlso CStr(KeyAscii) = "/" AndAlso TekParam.DaliStil = "D" Then
            e.Handled = True

            If Me.SelectedText <> "" Then
                Dim wStrSte As String
                wStrSte = Me.SelectedText.Trim
                Dim Vintstr As String
                Vintstr = ""
                If CistoPickStilArt(wStrSte, wText, Vintstr, True, True) Then
                    Me.Text = wText
                    SendKeys.Send(Chr(13))
                    Exit Sub
                End If
            Else
                'gi zema iminjata
                Dim wStr As String
                Dim Vintstr As String
                wStr = Me.Text.Trim

                Vintstr = ""
                If CistoPickStilArt(wStr, wText, Vintstr, True, False) Then
                    Me.Text = wText
                    SendKeys.Send(Chr(13))
                End If
            End If
            Exit Sub
        End If

        If Char.IsLetterOrDigit(KeyAscii) Then
            ImaPromena = True
            ImaPromenaPoPgUpDn = True
        End If

        ' During barcode mode letters and digits are collected without reaching the box, Enter
        ' ends the mode and other characters pass through. If barcodes are not allowed for this
        ' table, the collected text is dropped on Enter.
        Raboti = bPocnaBarKod
        If Raboti Then
            If Char.IsLetterOrDigit(KeyAscii) Then
                pAkumBar = pAkumBar & KeyAscii
                e.Handled = True
            ElseIf KeyAscii = ControlChars.Cr Then
                bPocnaBarKod = False
                e.Handled = True
                If pDozvBar Then
                    ' "KartKor" uses the barcode itself as the code; other tables resolve it
                    ' through NajdiSifraOdBar, which also fills colour, size and measured
                    ' quantity. An Enter is sent only when a code was found.
                    If sKojSifr = "KartKor" Then
                        Me.Text = pAkumBar
                    Else
                        bMerenaKolic = 0
                        Me.Text = BarKod.NajdiSifraOdBar(pAkumBar, bSifBoja, bSifGol, bMerenaKolic)
                    End If
                    ImaPromena = True
                    If Me.Text <> "" Then
                        bOdBarKodDali = True
                        bOdBarKodPamti = pAkumBar.Trim
                        SendKeys.Send(Chr(13))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tag keeps the value at focus entry; stepping and the picker restore it when a lookup fails.
    ''' </summary>
    Private Sub TugaSifra_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Me.Tag = Me.Text
        ImaPromena = False
        ImaPromenaPoPgUpDn = False
        bOdBarKodDali = False
    End Sub

    ''' <summary>
    ''' MaxLength is recomputed on every change. A non-alpha box holding by-name text gets 0, which
    ''' lifts the configured limit so a name can be typed longer than the code. The base call comes
    ''' last so TextChanged handlers see the new limit.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)

        If bDodajNuliDo5ili8Mesta Then

            If TekParam.AlfaKatNad8 = "D" Then
                Me.MaxLength = 10
            Else
                Me.MaxLength = 8
            End If
        Else
            Me.MaxLength = iDolz
        End If
        If Not AlfaSifra Then
            If TekProm.DaliPoIme(Text) Then Me.MaxLength = 0
        End If

        MyBase.OnTextChanged(e)


    End Sub

    ''' <summary>
    ''' Focus change is cancelled only for an editable, enabled box whose check failed. When the
    ''' check asks for the picker (SamF12), it opens here. Barcode mode ends on every validation.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)

        Dim w As TugaSifra.StoSaka = StoSaka.Nisto
        Dim ok As Boolean = Not JasSumVoRed("D", w)
        If Not Me.ReadOnly AndAlso Enabled Then
            e.Cancel = ok
            If w = StoSaka.PoIme OrElse w = StoSaka.PoSifra Then ListajSifrovnik()
        End If


        bPocnaBarKod = False

    End Sub
    ''' <summary>
    ''' The same check as validation, returned as True when in order, without cancelling focus.
    ''' </summary>
    Public Overrides Function VoRed() As Boolean
        Dim w As TugaSifra.StoSaka = StoSaka.Nisto
        Dim ok As Boolean = JasSumVoRed("D", w)
        If w = StoSaka.PoIme OrElse w = StoSaka.PoSifra Then ListajSifrovnik()
        Return ok
    End Function

    ''' <summary>
    ''' Signature that lets PrikMaticTab run a box's check and get back the resulting text.
    ''' </summary>
    Public Delegate Function RutinaJasSumVoRed(ByRef wText As String) As Boolean

    ''' <summary>
    ''' Runs with "N" so the check never asks for the picker again while the picker itself is
    ''' calling it; wText gets the box text after the check, which may have changed it.
    ''' </summary>
    Private Function DelegJasSumVoRed(ByRef wText As String) As Boolean
        Dim w As TugaSifra.StoSaka = StoSaka.Nisto
        Dim ok As Boolean = JasSumVoRed("N", w)
        wText = Me.Text
        Return ok
    End Function

    ''' <summary>
    ''' Returns True for a code that exists or an allowed empty box, and False for a failed lookup,
    ''' by-name text or an exception. wKodStoSaka tells the caller to open the picker, but only when
    ''' wOdValidating is "D" and SamF12 is "D".
    ''' </summary>
    Private Function JasSumVoRed(ByVal wOdValidating As String, ByRef wKodStoSaka As StoSaka) As Boolean
        Dim NasaGreska As New Greski
        BarajPoIme = False

        Me.Text = Trim(Me.Text)

        wKodStoSaka = StoSaka.Nisto

        If Not tekGreska Is Nothing Then tekGreska.SetError(CType(Me, Control), "")
        ' "+123456" searches the barcode "123456"; when nothing is found the box beeps and is
        ' emptied, and the empty rule below then applies.
        If pDozvBar AndAlso Me.Text.StartsWith("+") Then
            'Sifra Boja - sifra Gol
            bSifBoja = ""
            bSifGol = ""
            bMerenaKolic = 0
            Dim sBaraj As String = Me.Text.Substring(1)
            Dim Baraj As String
            Baraj = BarKod.NajdiSifraOdBar(sBaraj, bSifBoja, bSifGol, bMerenaKolic)

            If Baraj <> "" Then
                Me.Text = Baraj
                bOdBarKodDali = True
                bOdBarKodPamti = sBaraj.Trim
            Else
                Beep()
                Me.Text = ""
            End If
        ElseIf pDozvSasijaMotor AndAlso Me.Text.StartsWith(".") Then
            Dim Artic As String = NasPanelPopUpArtikl.BarajPoSasijaMotor(Me.Text.Substring(1), True)

            If Artic <> "" Then Me.Text = Artic

        End If


        If Me.Text = "" And Not bMozePrazna Then
            If Not tekGreska Is Nothing Then
                If Text = "" Then
                    tekGreska.SetError(CType(Me, Control), resTek.GetStrRob("mora"))
                End If
            End If
            Return True
        ElseIf bMozePrazna And Me.Text = "" Then
            opstoImeSif.Text = ""
            Return True
        End If


        ' By-name text never validates. Either the picker is requested or a "SledenEdnakov" name
        ' lookup fills in the code, and False is returned so that the next check does the exact
        ' lookup on that code.
        Try
            If Not AlfaSifra And TekProm.DaliPoIme(Me.Text) Then
                BarajPoIme = True
                If TekParam.SamF12 = "D" AndAlso wOdValidating = "D" Then
                    wKodStoSaka = StoSaka.PoIme
                Else
                    NarPodigni(Me.Text, "SledenEdnakov", BarajPoIme, NasaGreska)
                End If
                Return False
            Else

                ' An exact "Tocen" lookup; on failure the picker is requested when SamF12 allows
                ' it.
                If Not NarPodigni(Me.Text, "Tocen", False, NasaGreska) Then
                    If TekParam.SamF12 = "D" AndAlso wOdValidating = "D" Then
                        wKodStoSaka = StoSaka.PoSifra
                    End If
                    Return False
                End If
            End If
        Catch exc As Exception
            If Not tekGreska Is Nothing Then tekGreska.SetError(CType(Me, Control), exc.GetBaseException.ToString & " " & exc.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Accepts an EkranOpst and stores it as a plain Form for the popup panels.
    ''' </summary>
    Public WriteOnly Property VoForma() As EkranOpst
        Set(ByVal VoForm As EkranOpst)
            bVoForma = VoForm
        End Set
    End Property

    Public WriteOnly Property MozePageUpDown() As Boolean
        Set(ByVal bMoze As Boolean)
            bMozePageUpDown = bMoze
        End Set
    End Property
    Public Event DajIme(ByVal ImeSif As String)
    ''' <summary>
    ''' Raised after a successful step or by-name lookup, not after an exact check.
    ''' </summary>
    Public Event ImamPrivrVrednost()

    ''' <summary>
    ''' Popup panels built on the first End press and reused after that; only the field matching the
    ''' table is ever used.
    ''' </summary>
    Private PopUpArtikl As NasPanelPopUpArtikl
    Private PopUpKomint As NasPanelPopUpKomint
    Private PopUpKorisnik As NasPanelPopUpKor
    Private PopUpProdMest As NasPanelPopUpProdMest

    ''' <summary>
    ''' For articles with TekGrPgrSys "D", End opens a group dialog instead, and its chosen subgroup
    ''' becomes SifKupKartFilt, which the next F12 picker uses as its filter. "Komint", "KartKor"
    ''' and "ProdMest" open their own panels, and other tables do nothing.
    ''' </summary>
    Private Sub ProbajBrzPrebar()

        If sKojSifr = "KatArt" AndAlso TekParam.TekGrPgrSys = "D" Then
            Dim ProPgrp As New NorrelorTekGrPgr("")
            Dim ProNorrelorBrzPgrp As NorrelorTekGrPgr = ProPgrp
            ProNorrelorBrzPgrp.ShowDialog()
            If ProNorrelorBrzPgrp.Izbra Then
                SifKupKartFilt = ProNorrelorBrzPgrp.Sifra_PGr
            End If
            ProNorrelorBrzPgrp = Nothing
            Return

        ElseIf sKojSifr <> "KatArt" AndAlso sKojSifr <> "Vozila" Then

            If sKojSifr = "Komint" Then
                ProbajBrzPrebarKomint()
            ElseIf sKojSifr = "KartKor" Then
                ProbajBrzPrebarKorisnik()
            ElseIf sKojSifr = "ProdMest" Then
                ProbajBrzPrebarProdMest()
            End If

            Exit Sub
        End If
        ' The article panel needs the host form, so without VoForma it only beeps.
        If Not bKreiranPanel Then
            If bVoForma Is Nothing Then
                Beep()
                Exit Sub
            End If
            PopUpArtikl = New NasPanelPopUpArtikl(bVoForma, 5, 100, CType(Me, OpstTextBox), opstoImeSif, TekProm.KoiOeZalF12)
            bKreiranPanel = True
        End If
        PopUpArtikl.Aktiviraj()

    End Sub
    ''' <summary>
    ''' Partner panel; without VoForma it is hosted on oForm.
    ''' </summary>
    Private Sub ProbajBrzPrebarKomint()

        Dim VoForm2 As Form = bVoForma
        If bVoForma Is Nothing Then
            VoForm2 = oForm
        End If
        If Not bKreiranPanel Then
            PopUpKomint = New NasPanelPopUpKomint(VoForm2, 5, 100, Me, opstoImeSif, False)
            bKreiranPanel = True
        End If
        PopUpKomint.Aktiviraj()

    End Sub
    ''' <summary>
    ''' Point-of-sale panel; it gets Nothing instead of the name control.
    ''' </summary>
    Private Sub ProbajBrzPrebarProdMest()

        Dim VoForm2 As Form = bVoForma
        If bVoForma Is Nothing Then
            VoForm2 = oForm
        End If
        If Not bKreiranPanel Then
            PopUpProdMest = New NasPanelPopUpProdMest(VoForm2, 5, 100, Me, Nothing, False)
            bKreiranPanel = True
        End If
        PopUpProdMest.Aktiviraj()

    End Sub
    ''' <summary>
    ''' Card user panel, hosted on oForm when no VoForma was given.
    ''' </summary>
    Private Sub ProbajBrzPrebarKorisnik()

        Dim VoForm2 As Form = bVoForma
        If bVoForma Is Nothing Then
            VoForm2 = oForm
        End If
        If Not bKreiranPanel Then
            PopUpKorisnik = New NasPanelPopUpKor(VoForm2, 5, 100, Me, opstoImeSif, False)
            bKreiranPanel = True
        End If
        PopUpKorisnik.Aktiviraj()

    End Sub

    ''' <summary>
    ''' Opens an article panel on the given form with no code or name box attached.
    ''' </summary>
    Public Shared Sub CistBrzPrebar(ByVal VoForma As Form)

        Dim wPopUpArtikl As New NasPanelPopUpArtikl(VoForma, 5, 100, Nothing, Nothing)
        wPopUpArtikl.Aktiviraj()

    End Sub

    ''' <summary>
    ''' Clearing the flag makes the next PageUp/PageDown keep the previous by-name or by-code
    ''' choice.
    ''' </summary>
    Public Sub PamtiImaloEnter()
        ImaPromenaPoPgUpDn = False

    End Sub


    Public ReadOnly Property ImaPromenaPoPgUpDnDaj() As Boolean
        Get
            ImaPromenaPoPgUpDnDaj = ImaPromenaPoPgUpDn
        End Get
    End Property

    ''' <summary>
    ''' Opens the picker without a text box: compact traits, alpha when codes do not start with a
    ''' digit, no Tag restore and no check delegate. The returned filter is discarded.
    ''' </summary>
    Public Shared Function ListajSifri(ByVal KojSifr As String, ByRef wText As String, ByRef wVratiIme As String) As Boolean
        Dim Karak As Sifrovnici.KarakteristikiSifrovnici
        Karak = Sifrovnici.OdrKarakteristiki(KojSifr)
        Dim wBaraj As Boolean = Not Karak.ZapocnuvaSoNum
        Dim wSifKupKartFilt As String = Nothing
        ListajSifri = PrikMaticTab(KojSifr, True, Karak, wText, wVratiIme, False, Nothing, wBaraj, False, 0, Nothing, Karak.CistoNumericki, wSifKupKartFilt, True)
    End Function
    ''' <summary>
    ''' The picker gets "Vozila" back for vehicles, the Tag for restoring invalid text and
    ''' DelegJasSumVoRed as the check. The text is written back even when nothing is chosen, because
    ''' it may have been reverted to Tag. A choice fills the name and marks the box as changed.
    ''' </summary>
    Private Sub ListajSifrovnik()
        Dim lista As Boolean
        Dim wText As String
        Dim wVratiIme As String
        Dim KojSifrovnikRodUsl As String = sKojSifr
        If bDaliVozilo = "D" Then KojSifrovnikRodUsl = "Vozila"                         '2006/04/26
        wText = Me.Text
        lista = PrikMaticTab(KojSifrovnikRodUsl, bPoKompaktnaVerzija, bKarakteristikiSifrovnici, wText, wVratiIme, True, Me.Tag, AlfaSifra, Me.ReadOnly, Me.iDolz, AddressOf DelegJasSumVoRed, bSamoNum, bSifKupKartFilt, bSpecFiltPrasaj)
        Me.Text = wText
        If lista Then
            opstoImeSif.Text = wVratiIme.Trim
            ImaPromena = True
            ImaPromenaPoPgUpDn = True
        End If

    End Sub

    ''' <summary>
    ''' Builds a filter fragment VrataIDodatNaSifr and a mode DaliKorisnikBil ("I" by default, "S"
    ''' for a code filter), runs the check delegate, opens frmMatic modally and returns True only
    ''' when a non-empty code was chosen in a box that is not read-only. wText and VratiIme then
    ''' hold the choice.
    ''' </summary>
    Public Shared Function PrikMaticTab(ByVal KojSifrovnik As String, ByVal wPoKompaktnaVerzija As Boolean, ByVal wKarakteristikiSifrovnici As WTrgP.Sifrovnici.KarakteristikiSifrovnici, _
                                    ByRef wText As String, ByRef VratiIme As String, ByVal VratiOdTagAkoNeVoRed As Boolean, _
                                    ByVal wTag As Object, ByVal MozeAlfaSifra As Boolean, ByVal TextotReadOnly As Boolean, _
                                    ByVal OpcDolzinaNeKompaktnaVerzija As Integer, ByVal SegaRutinaJasSumVoRed As RutinaJasSumVoRed, ByVal wSamoNum As Boolean, ByRef wSifKupKartFilt As String, ByVal wSpecFiltPrasaj As Boolean) As Boolean
        Dim LManOd As frmMatic
        Dim wSifra As String
        Dim wIme As String

        wText = wText.Trim

        ' Style tables bypass frmMatic and use the style picker.
        If KojSifrovnik = "StilTXT" Then
            PrikMaticTab = CistoPickStil(wText, wText, VratiIme, False)
            Exit Function
        ElseIf KojSifrovnik = "StilSifra" Then
            PrikMaticTab = CistoPickStil(wText, wText, VratiIme, True)
            Exit Function

        End If

        Dim VrataIDodatNaSifr As String = ""
        Dim DaliKorisnikBil As String = "I"

        ' For articles with Tip_DozvOrgArt, a leading '*' becomes the SQL wildcard: "*ab" gives
        ' "%ab". Non-numeric text becomes a prefix LIKE with quotes doubled, so "O'Ne" gives "
        ' LIKE N'O''Ne%'". The N prefix is dropped only for tables that are not Unicode-searchable
        ' when OstaviCistoLatinF12 is "D".
        If Not MozeAlfaSifra OrElse wText.StartsWith("*") Then
            If KojSifrovnik = "KatArt" AndAlso TekParam.Tip_DozvOrgArt.Trim <> "" AndAlso wText.StartsWith("*") Then
                If wText.Length > 1 Then
                    wText = "%" & wText.Substring(1)
                Else
                    wText = "%"
                End If

            End If


            'FILTRIRAJ PO SIFRA
            If Not IsNumeric(wText) Then

                If Sifrovnici.UnicodePrebarDali(KojSifrovnik) Then
                    If wText <> "" Then
                        VrataIDodatNaSifr = " LIKE N'" & wText.Replace("'", "''") & "%'"
                    End If
                Else
                    If TekParam.OstaviCistoLatinF12 = "D" Then
                        If wText <> "" Then
                            VrataIDodatNaSifr = " LIKE '" & wText.Replace("'", "''") & "%'"
                        End If
                    Else
                        If wText <> "" Then
                            VrataIDodatNaSifr = " LIKE N'" & wText.Replace("'", "''") & "%'"
                        End If
                    End If
                End If
            End If
        End If


        ' Numeric text switches to code mode. Tables whose codes compare as numbers get a range,
        ' so "123" gives " >= 123"; alpha-style tables get a prefix LIKE. Empty text is not
        ' numeric, so it leaves no filter and keeps mode "I".
        If VrataIDodatNaSifr = "" AndAlso IsNumeric(wText) Then
            DaliKorisnikBil = "S"

            If wPoKompaktnaVerzija Then
                If Not wKarakteristikiSifrovnici.ZapocnuvaSoNum OrElse wKarakteristikiSifrovnici.PrebarPocCifri Then
                    VrataIDodatNaSifr = " LIKE '" & wText.Replace("'", "''") & "%'"
                Else
                    VrataIDodatNaSifr = " >= " & wText
                End If

            Else

                If MozeAlfaSifra OrElse KojSifrovnik = "Anal" OrElse (KojSifrovnik = "KatArt" AndAlso TekParam.AlfaKatartPoc = "N" AndAlso wSamoNum = False) Then
                    VrataIDodatNaSifr = " LIKE '" & wText.Replace("'", "''") & "%'" 'Sifra
                Else
                    VrataIDodatNaSifr = " >= " & wText
                End If

            End If

        End If


        ' Without '*', alpha articles (AlfaKatartPoc "D") and compact alpha tables with no leading
        ' zeros always filter by code prefix, replacing any name filter. Empty text then gives "
        ' LIKE '%'".
        If Not wText.StartsWith("*") Then
            If KojSifrovnik = "KatArt" AndAlso TekParam.AlfaKatart = "D" Then
                If TekParam.AlfaKatartPoc = "D" Then
                    DaliKorisnikBil = "S"
                    VrataIDodatNaSifr = " LIKE '" & wText.Replace("'", "''") & "%'" 'Sifra
                End If
            ElseIf wPoKompaktnaVerzija AndAlso Not wKarakteristikiSifrovnici.CistoNumericki AndAlso (Not wKarakteristikiSifrovnici.ZapocnuvaSoNum) AndAlso Not wText.StartsWith("*") AndAlso wKarakteristikiSifrovnici.VodeckiNuli = WTrgP.Sifrovnici.KakviVodeckiNuli.NemaVodeckiNuli Then
                DaliKorisnikBil = "S"
                VrataIDodatNaSifr = " LIKE '" & wText.Replace("'", "''") & "%'"

            End If
        End If

        ' The check runs after the filter was built, so the filter uses the text as typed. A
        ' failed check puts back the Tag value when the caller asked for that.
        If Not SegaRutinaJasSumVoRed Is Nothing AndAlso Not SegaRutinaJasSumVoRed(wText) Then
            If VratiOdTagAkoNeVoRed Then
                wText = CStr(wTag)
            End If
        End If

        ' The first matching branch picks the frmMatic form. "KartKor" always passes the filter
        ' and SpecFiltPrasaj; several tables pass the filter only when it is non-empty; articles
        ' limited by Tip_DozvOrgArt use sp_PreglKatArtSamoDozvArt. The articles check with DM5
        ' comes before the Tip_DozvOrgArt branch.
        If KojSifrovnik = "KartKor" Then
            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil, wSifKupKartFilt, wSpecFiltPrasaj)
        ElseIf (KojSifrovnik = "Patnici" AndAlso (TekParam.DM5 = "D" OrElse TekParam.UpMalArt)) Then '2015 03 30
            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil, wSifKupKartFilt, False)
        ElseIf KojSifrovnik = "Podgrupi" AndAlso Konv.ObjVoStr(wSifKupKartFilt) <> "" Then
            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil, wSifKupKartFilt, False)

        ElseIf KojSifrovnik = "KatArt" AndAlso TekParam.DM5 = "D" AndAlso Konv.ObjVoStr(wSifKupKartFilt) <> "" Then  '2016.02.23
            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil, wSifKupKartFilt, False)

        ElseIf KojSifrovnik = "KatArt" AndAlso CStr(TekParam.Tip_DozvOrgArt).Trim <> "" Then
            'filtri SAMO DOZVOLENI ARTIKLI od user
            Dim ExeQuery As New SqlClient.SqlCommand
            With ExeQuery
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglKatArtSamoDozvArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_DozvOrgArt", TekParam.Tip_DozvOrgArt))
                ' In code mode the filter goes in @strFiltriSif, otherwise in @strFiltri, and an
                ' empty filter sends neither.
                If DaliKorisnikBil = "S" Then  'Sifra
                    If VrataIDodatNaSifr <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@strFiltriSif", VrataIDodatNaSifr))
                    End If
                Else
                    If VrataIDodatNaSifr <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@strFiltri", VrataIDodatNaSifr))
                    End If
                End If
            End With
            LManOd = New frmMatic(KojSifrovnik, ExeQuery)
        ElseIf KojSifrovnik = "KatArt" AndAlso TekParam.TekGrPgrSys = "D" AndAlso Konv.ObjVoStr(wSifKupKartFilt) <> "" Then

            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil, wSifKupKartFilt, False)
        ElseIf KojSifrovnik = "Drugo2" AndAlso TekParam.AvtoDelPL AndAlso Konv.ObjVoStr(wSifKupKartFilt) <> "" Then
            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil, wSifKupKartFilt, False)

        Else
            LManOd = New frmMatic(KojSifrovnik, VrataIDodatNaSifr, DaliKorisnikBil)
        End If

        LManOd.ShowDialog()

        ' The form may choose the next control to focus on oForm.
        If Not LManOd.NarednaForma Is Nothing Then oForm.ActiveControl = LManOd.NarednaForma
        wSifra = LManOd.Sifra
        wIme = LManOd.Ime

        ' In a read-only box the choice is discarded, so it returns False.
        If TextotReadOnly Then
            wSifra = ""

        End If

        ' The form's filter is handed back even when nothing is chosen.
        wSifKupKartFilt = LManOd.SifKupKartFilt

        LManOd.Close()
        LManOd.Dispose()

        PrikMaticTab = False

        If wSifra <> "" Then
            PrikMaticTab = True
            wText = wSifra
            VratiIme = wIme
        End If

    End Function

    Public Property SifKupKartFilt() As String
        Get
            SifKupKartFilt = bSifKupKartFilt
        End Get
        Set(ByVal PartnFilt As String)
            bSifKupKartFilt = PartnFilt
        End Set
    End Property

    Public Property SpecFiltPrasaj() As Boolean
        Get
            SpecFiltPrasaj = bSpecFiltPrasaj
        End Get
        Set(ByVal SpecFiltPrasajTD As Boolean)
            bSpecFiltPrasaj = SpecFiltPrasajTD
        End Set
    End Property

    ''' <summary>
    ''' Applies the same normalisation as NarPodigni to the current text without a lookup, and
    ''' writes it back, so OnTextChanged runs. An empty box stays empty.
    ''' </summary>
    Public Sub SrediNuliAkoTreba()
        Dim sBaraj As String = Text.Trim

        If sBaraj <> "" Then
            If bSamoNum Or (bAkoCistNumDodajNuli AndAlso SamoNumVoStr(sBaraj)) Then
                If bDodajNuliDo6Mesta = True Then
                    sBaraj = CStr(SrediSifra(sBaraj, 6))
                Else
                    If bDodajNuliDo5ili8Mesta Then '2017.05.24
                        Dim vInt As String = CStr(Konv.TxtVoInt(sBaraj))
                        If vInt.Length <= 5 Then
                            sBaraj = CStr(SrediSifra(vInt, 6))
                        ElseIf vInt.Length > 8 Then
                            sBaraj = CStr(SrediSifra(vInt, vInt.Length))
                        Else
                            sBaraj = CStr(SrediSifra(vInt, 8))
                        End If
                    ElseIf bDodajNuliDoDolz > 0 Then
                        Dim vInt2 As String = CStr(Konv.TxtVoInt(sBaraj))
                        If vInt2.Length <= bDodajNuliDoDolz Then
                            sBaraj = CStr(SrediSifra(vInt2, bDodajNuliDoDolz))
                        Else
                            sBaraj = vInt2
                        End If
                        '2019-10-19
                    ElseIf bDodajNuliDo8MestaSlobDo10 Then
                        If sBaraj.Length < 8 Then
                            sBaraj = TekProm.SrediSifra(sBaraj, 8)
                        ElseIf sBaraj.Length > 10 Then
                            sBaraj = sBaraj.Substring(0, 10)
                        End If
                    Else

                        sBaraj = CStr(SrediSifra(sBaraj, iDolz))
                    End If
                End If

            Else

                sBaraj = UCase(sBaraj)
            End If
        End If

        Me.Text = sBaraj

    End Sub

    Public ReadOnly Property Sifra_Boja() As String
        Get
            Sifra_Boja = bSifBoja
        End Get
    End Property
    Public ReadOnly Property Sifra_Gol() As String
        Get
            Sifra_Gol = bSifGol
        End Get
    End Property

    Public Property MerenaKolic() As Decimal
        Set(ByVal MerKol As Decimal)
            bMerenaKolic = MerKol
        End Set
        Get
            MerenaKolic = bMerenaKolic
        End Get
    End Property

    ''' <summary>
    ''' Icon file Lista.ico from PatekaExe.
    ''' </summary>
    Private Sub SrediDesnoSlika()
        'koga go kreirame tugata sifra vo konstruktorot go proveruvame dali ima 

        If bDodadiDesnoSlika.Trim = "D" Then
            bOpstLblSlika = New WTrgP.OpstLblSlika(PatekaExe & "Lista.ico")
            bImaSlika = True
        End If
    End Sub
    Public Property ImaSlika() As Boolean
        Get
            ImaSlika = bImaSlika
        End Get
        Set(ByVal vImaSlika As Boolean)
            bImaSlika = vImaSlika
        End Set
    End Property

    Public ReadOnly Property SlikaTugaSifra() As OpstLblSlika
        Get
            SlikaTugaSifra = bOpstLblSlika
        End Get
    End Property

    ''' <summary>
    ''' The label joins the parent's controls on first focus, then gets two thirds of the box height
    ''' (21 gives 14) and sits at the top right of the name control, in front of other controls.
    ''' </summary>
    Private Sub TugaSifra_Focus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        If bDodadiDesnoSlika.Trim = "D" AndAlso Not bOpstLblSlika Is Nothing Then
            If Not bDodSlika Then  'dodadime slikata vo parentot 
                Me.Parent.Controls.Add(bOpstLblSlika)
                bDodSlika = True
            End If
            bOpstLblSlika.Postavi(CInt((Me.Height / 1.5)))
            bOpstLblSlika.Location = New Drawing.Point(opstoImeSif.Right, opstoImeSif.Top)
            bOpstLblSlika.Visible = True
            bOpstLblSlika.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Hides the label and sends it behind other controls when focus leaves.
    ''' </summary>
    Private Sub TugaSifra_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        If bDodadiDesnoSlika.Trim = "D" AndAlso Not bOpstLblSlika Is Nothing Then
            With bOpstLblSlika
                .Visible = False
                .SendToBack()
            End With
        End If
    End Sub

    Private Sub bOpstLblSlika_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bOpstLblSlika.Click
        ListajSifrovnik()
    End Sub

    ''' <summary>
    ''' wPoSifri picks style lookup by codes or by text. An empty result shows "Nema takvi" and
    ''' returns False. A non-empty pick goes to wText and clears the name.
    ''' </summary>
    Private Shared Function CistoPickStil(ByVal wStil As String, ByRef wText As String, ByRef wVratiIme As String, ByVal wPoSifri As Boolean
                                     ) As Boolean
        Dim wDT As DataTable
        If wPoSifri Then
            wDT = UnvStil.StilSifri_Prik(wStil)
        Else
            wDT = UnvStil.StilTXT_Prik(wStil)
        End If
        If wDT Is Nothing OrElse wDT.Rows.Count <= 0 Then
            MsgBox("Nema takvi")
            Return False
        Else
            Dim PickStl As New PickStilTXT(wDT, wPoSifri, False, "")
            Dim Vratena As String
            Vratena = PickStl.VratiVrednost
            If Vratena <> "" Then
                wText = Vratena
                wVratiIme = ""
                Return True
            Else
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' The style comes from the selected article (wOdStilArt), from numeric text of at least 1
    ''' padded with a target of 6 ("42" gives SrediSifra("42", 6)), or else from a first pick
    ''' through CistoPickStil. The articles of that style are then shown for the final pick.
    ''' </summary>
    Private Shared Function CistoPickStilArt(ByVal wStil As String, ByRef wText As String, ByRef wVratiIme As String, ByVal wPoSifri As Boolean, ByVal wOdStilArt As Boolean) As Boolean
        Dim wDt As DataTable
        Dim OdStilArt As String = ""
        Dim wCaptionPickStil As String
        If wOdStilArt Then
            OdStilArt = wStil
            wCaptionPickStil = "Po stil od artikl " & OdStilArt
        Else
            If Konv.TxtVoInt(wStil) >= 1 Then
                OdStilArt = SrediSifra(wStil, 6)
                wCaptionPickStil = "Po stil " & OdStilArt
            Else

                If CistoPickStil(wStil, OdStilArt, "", wPoSifri) Then
                    wCaptionPickStil = "Po stil " & OdStilArt
                Else
                    Return False
                End If

            End If
        End If

        If wOdStilArt Then
            wDt = UnvStil.ArtOdStilArt_Prik(OdStilArt)
        Else
            wDt = UnvStil.ArtOdStil_Prik(OdStilArt)
        End If
        If wDt Is Nothing OrElse wDt.Rows.Count <= 0 Then
            MsgBox("Nema takvi")
            Return False
        Else
            Dim PickStlArt As New PickStilTXT(wDt, wPoSifri, True, wCaptionPickStil)
            Dim Vratena As String
            Vratena = PickStlArt.VratiVrednost
            If Vratena <> "" Then
                wText = Vratena
                wVratiIme = ""
                Return True
            Else
                Return False

            End If

        End If

    End Function


    ''' <summary>
    ''' Nisto: no picker needed; PoIme: the text was a name; PoSifra: the exact code lookup failed.
    ''' </summary>
    Public Enum StoSaka
        Nisto = 0
        PoIme = 1
        PoSifra = 2
    End Enum


End Class
