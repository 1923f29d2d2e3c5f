' Provides a text box for entering the key of a lookup table, and uses that key to load a record
' into the BazaOpstObj passed to it. The constructors choose the rules for each table through
' CistNov: whether the key is numeric or alpha, its length, its zero padding, whether a next free
' key is suggested, and which stored procedures step through the table. When the box is entered,
' it can propose the next free key. PageUp, PageDown and the four navigation buttons call
' NarPodigni, which runs SP_lkpSleden_* and writes the found key into Text before the object loads
' it with Podigni. Validating goes through JasSumVoRed, which normalises the text, turns a barcode
' into a key, checks the format and loads the record. Key presses share state across calls:
' BarajPoIme, PocnaSoIme and sIme select search by PoIme or by key, and bPocnaBarKod with pAkumBar
' collects barcode characters until Enter.
Imports System.Data.SqlClient

Public Class Kluc
  Inherits OpstTextBox

#Region " Windows Form Designer generated code "

  Private WithEvents btnNazad As System.Windows.Forms.Button
  Private WithEvents btnNapred As System.Windows.Forms.Button
  Private WithEvents btnPrv As System.Windows.Forms.Button
  Private WithEvents btnPosleden As System.Windows.Forms.Button
  Private WithEvents bOpstLblSlika As OpstLblSlika


#End Region

  ''' <summary>
  ''' A leading "+" in the text marks it as a barcode when the table allows barcodes (see
  ''' JasSumVoRed).
  ''' </summary>
  Private Const KeybPrefixBarKod As String = "+"
  Private bVlezeVoKluc As Boolean = False
  Private PopUpArtikl As NasPanelPopUpArtikl
  Private PopUpKomint As NasPanelPopUpKomint
  Private PopUpKor As NasPanelPopUpKor
  Private bVoForma As EkranOpst
  Private bKreiranPanel As Boolean = False
  Private PopUpProdMest As NasPanelPopUpProdMest
  Private ImaPromenaPoPgUpDn As Boolean = False
  ''' <summary>
  ''' Set by ListajSifrovnik so that the next Enter event skips proposing a next key once, then it
  ''' is cleared there.
  ''' </summary>
  Private bStegnaSamF12 As Boolean = False 'Pa ne prepravajve dvapati vo F12 UP

  ''' <summary>
  ''' Table name; "Vozila" is stored as "KatArt", and every table-specific branch in this class
  ''' compares against this value.
  ''' </summary>
  Private sKojSifr As String
  Private iDolz As Int32
  Private oKojaKlasa As BazaOpstObj
  Private BarajPoIme As Boolean
  Private PocnaSoIme As Boolean
  Private sSifra As String
  Private sIme As String = ""
  Private AlfaSifra As Boolean
  Private bSamoNum As Boolean
  Private bKirZaradiPrebar As Boolean = False
  Private bAkoCistNumDodajNuli As Boolean = False 'Za moznost na D/N
  Private bDodajNuliDo6Mesta As Boolean = False
  Private bDodajNuliDo5ili8Mesta As Boolean = False
  ''' <summary>
  ''' Padding width used when it is above zero; set only for "Grupi", where it equals 3 with DM5 or
  ''' the configured group length.
  ''' </summary>
  Private bDodajNuliDoDolz As Int32 = 0
  Private bPocnaBarKod As Boolean = False
  Private pDozvBar As Boolean = False   'Dali tuga direktno na ovaa forma
  ''' <summary>
  ''' Characters collected while bPocnaBarKod is True; reset by "#" on an empty box or by Ctrl+B.
  ''' </summary>
  Private pAkumBar As String    'dozvoluvra bar-kod
  ''' <summary>
  ''' 0 means no proposal on Enter, a positive value is the upper bound to search downward from, and
  ''' -1 derives the bound from bTekSysParam (see Kluc_Enter).
  ''' </summary>
  Private DajSlednaSifra As Integer = 0
  Private bKarakteristikiSifrovnici As Sifrovnici.KarakteristikiSifrovnici
  Private bPoKompaktnaVerzija As Boolean
  ''' <summary>
  ''' Stored procedure names for stepping by key and by PoIme; built in CistNov from the table name.
  ''' </summary>
  Private bRutinaLkpSleden, bRutinaLkpSledenIme As String
  Private bDaliVozilo As String = "N"
  Private bRegExPattern As String = ""
  ''' <summary>
  ''' Cleared before each barcode lookup and passed to BarKod.NajdiSifraOdBar with the barcode.
  ''' </summary>
  Private bSifBoja As String = ""
  Private bSifGol As String = ""

  Private bDodadiDesnoSlika As String = "D"
  Private bImaSlika, bDodSlika As Boolean  'za pokazuvanje slika desno do tuga sifra

  Private bTekSysParam As String = ""
  Public Property TekSysParam() As String
    Get
      Return bTekSysParam
    End Get
    Set(ByVal Value As String)
      bTekSysParam = Value
    End Set
  End Property

  'posebni osvojstva za dopolnitelna specificnost
  ReadOnly Property SamoNum() As Boolean
    Get
      Return bSamoNum
    End Get
  End Property

  Public Property KirZaradiPrebar() As Boolean
    Get
      Return bKirZaradiPrebar
    End Get
    Set(ByVal Value As Boolean)
      bKirZaradiPrebar = Value
    End Set
  End Property

  ReadOnly Property PocnaBarKod() As Boolean
    Get
      Return bPocnaBarKod
    End Get
  End Property

#Region " Constructors "

  ''' <summary>
  ''' Compact form: reads the characteristics of the table from Sifrovnici, sets the zero-padding
  ''' mode from them, and takes the length from them rather than from a parameter.
  ''' </summary>
  Public Sub New(ByVal KojSifr As String, ByVal KojaKlasa As BazaOpstObj, _
                  ByVal DugmeNazad As Button, ByVal DugmeNapred As Button, ByVal DugmePrv As Button, ByVal DugmePosleden As Button)
    bKarakteristikiSifrovnici = Sifrovnici.OdrKarakteristiki(KojSifr)
    If bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuliDo6Mesta Then
      bDodajNuliDo6Mesta = True
    ElseIf bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuliDo5ili8Mesta Then
      bDodajNuliDo5ili8Mesta = True
    End If

    CistNov(KojSifr, bKarakteristikiSifrovnici.Dolzina, KojaKlasa, DugmeNazad, DugmeNapred, DugmePrv, DugmePosleden, True)
  End Sub

  Public Sub New(ByVal KojSifr As String, ByVal Dolz As Int32, ByVal KojaKlasa As BazaOpstObj, _
                  ByVal DugmeNazad As Button, ByVal DugmeNapred As Button, ByVal DugmePrv As Button, ByVal DugmePosleden As Button)
    ' Non-compact form with an explicit length; the per-table rules in CistNov decide SamoNum and
    ' AlfaSifra.
    CistNov(KojSifr, Dolz, KojaKlasa, DugmeNazad, DugmeNapred, DugmePrv, DugmePosleden, False)
  End Sub

  Public Sub New(ByVal KojSifr As String, ByVal Dolz As Int32, ByVal KojaKlasa As BazaOpstObj, _
                  ByVal DaliAlfaSifra As Boolean, ByVal DugmeNazad As Button, ByVal DugmeNapred As Button, ByVal DugmePrv As Button, _
                  ByVal DugmePosleden As Button)
    CistNov(KojSifr, Dolz, KojaKlasa, DugmeNazad, DugmeNapred, DugmePrv, DugmePosleden, False)
    ' Assigned after CistNov, so it overrides whatever AlfaSifra CistNov chose.
    AlfaSifra = DaliAlfaSifra
  End Sub

  ''' <summary>
  ''' Shared body of every constructor. It must run before any key handling, because all later
  ''' methods read the fields it sets.
  ''' </summary>
  Public Sub CistNov(ByRef KojSifr As String, ByVal Dolz As Int32, ByVal KojaKlasa As BazaOpstObj, _
                        ByVal DugmeNazad As Button, ByVal DugmeNapred As Button, ByVal DugmePrv As Button, ByVal DugmePosleden As Button, _
                        ByVal KompaktnaVerzijaKonstruktor As Boolean)
    ' KojSifr is ByRef, so the caller's variable also becomes "KatArt"; the vehicle case is
    ' remembered only through bDaliVozilo.
    If KojSifr = "Vozila" Then
      KojSifr = "KatArt"
      bDaliVozilo = "D"
    End If

    sKojSifr = KojSifr
    iDolz = Dolz
    ' Groups get length 5 padded to 3 when DM5 is "D"; otherwise, if GrupaDolz is above 3, both
    ' the length and the padding width take that value.
    If sKojSifr = "Grupi" Then
      If TekParam.DM5 = "D" Then
        iDolz = 5
        bDodajNuliDoDolz = 3
      ElseIf TekParam.GrupaDolz > 3 Then
        iDolz = TekParam.GrupaDolz
        bDodajNuliDoDolz = iDolz
      End If
    End If

    oKojaKlasa = KojaKlasa
    btnNazad = DugmeNazad
    btnNapred = DugmeNapred
    btnPrv = DugmePrv
    btnPosleden = DugmePosleden
    pDozvBar = BarKod.ProvDaliMozeBar(KojSifr)

    bPoKompaktnaVerzija = KompaktnaVerzijaKonstruktor
    ' The compact path takes alpha, numeric-only and pad-if-numeric directly from the table
    ' characteristics; the else path uses the per-table TekParam switches.
    If bPoKompaktnaVerzija Then
      AlfaSifra = Not bKarakteristikiSifrovnici.ZapocnuvaSoNum
      bSamoNum = bKarakteristikiSifrovnici.CistoNumericki
      If bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum Then
        bAkoCistNumDodajNuli = True
      End If
    Else
      If (sKojSifr = "KatArt" AndAlso TekParam.AlfaKatart = "D") OrElse _
         (sKojSifr = "NadvKor") Then  'SP_lkpPrvDenSlSif_NadvKor ja tera na alfadopolna sifra alfa ili brojka (ja ima 6-ta cifra A/B/C/...)
        bSamoNum = False
        If TekParam.AlfaKatartPoc = "D" OrElse sKojSifr = "NadvKor" Then
          AlfaSifra = True
        ElseIf TekParam.AlfaKatartPoc = "C" Then
          ' Mode "C": alpha keys are allowed, but an all-digit entry is still zero-padded.
          AlfaSifra = True
          bAkoCistNumDodajNuli = True
        End If
      ElseIf sKojSifr = "KatArt" AndAlso TekParam.AlfaKatartPoc = "6" Then
        bSamoNum = True ' soamo kataloska so cel broj, tolku 6-mesta
        bDodajNuliDo6Mesta = True
      ElseIf sKojSifr = "KatArt" AndAlso TekParam.AlfaKatartPoc = "68" Then
        bSamoNum = True ' soamo kataloska so cel broj, tolku 6-mesta
        bDodajNuliDo5ili8Mesta = True
      ElseIf sKojSifr = "Podgrupi" AndAlso TekParam.AlfaPodgrupa = "D" Then
        bSamoNum = False

      ElseIf sKojSifr = "KatHier" AndAlso TekParam.AlfaKatHier = "D" Then  'Lokaliteti
        bSamoNum = False

      ElseIf sKojSifr <> "Anal" AndAlso sKojSifr <> "Gtipkup" AndAlso sKojSifr <> "GrOrg" AndAlso _
             sKojSifr <> "Nivo" AndAlso sKojSifr <> "BankSmetki" AndAlso sKojSifr <> "VidVozila" AndAlso sKojSifr <> "AkciiPromo" AndAlso _
             sKojSifr <> "VidDog" AndAlso sKojSifr <> "TarModel" AndAlso sKojSifr <> "FormulaDef" AndAlso sKojSifr <> "GrKup" AndAlso _
             sKojSifr <> "TipAktivnosti" AndAlso sKojSifr <> "PodZStoka" AndAlso sKojSifr <> "Masini" AndAlso _
             sKojSifr <> "OperaciiNaMasini" AndAlso sKojSifr <> "PriciniZaZastoj" AndAlso sKojSifr <> "Linii" AndAlso sKojSifr <> "ProizProces" AndAlso _
             sKojSifr <> "StilTXT" AndAlso sKojSifr <> "Stil" Then
        bSamoNum = True
      Else
        bSamoNum = False
      End If
    End If 'prasanje ZD ja vrakja sifrata alfa....ili samonum

    ' Catalog and client tables under the per-prefix systems use -1, so the proposed key is
    ' derived from TekSysParam when the box is entered.
    If KojSifr = "KatArt" AndAlso TekParam.TekGrPgrSys = "D" Then
      DajSlednaSifra = -1
    ElseIf KojSifr = "KatArt" Then
      ' The 5-or-8 padding mode widens the key to 8, or to 10 when AlfaKatNad8 is "D"; otherwise
      ' ArtSir sets the width.
      If bDodajNuliDo5ili8Mesta Then
        If TekParam.AlfaKatNad8 = "D" Then
          iDolz = 10
        Else
          iDolz = 8
        End If
      Else
        iDolz = TekParam.ArtSir
      End If

      If Zemi.SlednaSifArtDoLok <> 0 Then
        DajSlednaSifra = Zemi.SlednaSifArtDoLok
      ElseIf TekParam.P_SlSifArt <> 0 Then
        DajSlednaSifra = TekParam.P_SlSifArt
        If bDaliVozilo = "D" AndAlso TekParam.PrefixForsSer <> "" AndAlso TekParam.PrefixForsSerNapustiv <> "D" Then
          ' For vehicles with a forced prefix, the bound is "2" followed by ArtSir-1 nines, e.g.
          ' ArtSir 6 gives 299999.
          DajSlednaSifra = Convert.ToInt32("2" & "".PadRight(TekParam.ArtSir - 1, "9"c))
        End If
      End If

    ElseIf KojSifr = "Komint" AndAlso TekParam.TekRegSys = "D" Then
      DajSlednaSifra = -1
    ElseIf KojSifr = "Komint" Then
      If TekParam.P_SlSifKup <> 0 Then
        DajSlednaSifra = TekParam.P_SlSifKup
      End If

    ElseIf LCase(KojSifr) = "dnevnik" OrElse KojSifr = "Doznaki" OrElse KojSifr = "ProdMest" Then
      DajSlednaSifra = 999999
    ElseIf KojSifr = "Boja" OrElse KojSifr = "Velicina" OrElse KojSifr = "TipPerCenovnik" Then
      DajSlednaSifra = 9999
    ElseIf KojSifr = "Proekt" Then
      DajSlednaSifra = 99999
    ElseIf KojSifr = "KartKor" Then
      If TekParam.SlSifKor > 0 Then
        DajSlednaSifra = TekParam.SlSifKor
      End If
    ElseIf KojSifr = "Operatori" Then
      If TekParam.SlednaSifOper > 0 Then
        DajSlednaSifra = TekParam.SlednaSifOper
      End If
    ElseIf KojSifr = "Podgrupi" AndAlso TekParam.TekGrSys = "D" Then
      DajSlednaSifra = -1
    ElseIf KojSifr = "Grupi" AndAlso TekParam.TekGrSys = "D" Then
      DajSlednaSifra = 999

    End If

    bRutinaLkpSleden = "SP_lkpSleden"
    bRutinaLkpSledenIme = "SP_lkpSleden_Ime"
    ' KatHier and Proekt share the "_MK" procedures; every other table gets its own, e.g. "Komint"
    ' uses SP_lkpSleden_Komint and SP_lkpSleden_Ime_Komint.
    If KojSifr = "KatHier" Then
      bRutinaLkpSleden += "_MK"
      bRutinaLkpSledenIme += "_MK"
    ElseIf KojSifr = "Proekt" Then
      bRutinaLkpSleden += "_MK"
      bRutinaLkpSledenIme += "_MK"
    Else
      bRutinaLkpSleden = bRutinaLkpSleden & "_" & KojSifr
      bRutinaLkpSledenIme = bRutinaLkpSledenIme & "_" & KojSifr
    End If

    SrediDesnoSlika()
  End Sub

#End Region

  Private Function NarPodigni(ByVal sBaraj As String, _
                              ByVal KojaNasoka As String, _
                              ByVal PoIme As Boolean, _
                              ByRef NasaGreska As Greski) As Boolean
    Dim Uspeshno As Boolean = True
    Dim AlfaMoze As String
    Dim CmdLoc As New SqlCommand()
    Dim ParamSlednaSifra As String
    Dim SPime As String
    Dim pomN As Int64

    AlfaMoze = "N"

    ' Returns False without touching Text when ImaKon reports no connection.
    If Not ImaKon() Then
      Return False
    End If

    If PoIme = False Then
      ' Key searches are normalised the same way as typed keys, so the procedure compares
      ' like-padded values. Searches by PoIme are only uppercased.
      If bSamoNum OrElse (bAkoCistNumDodajNuli AndAlso SamoNumVoStr(sBaraj)) Then
        If bDodajNuliDo6Mesta Then
          sBaraj = SrediSifra(sBaraj, 6)
        ElseIf bDodajNuliDo5ili8Mesta Then
          ' The width depends on the digit count after conversion: up to 5 digits uses 6, 6 to 8
          ' uses 8, and more than 8 keeps its own length; e.g. "1234567" is padded to 8.
          Dim StrBarajnuliDo5ili8 As String = TxtVoInt(sBaraj).ToString
          If StrBarajnuliDo5ili8.Length <= 5 Then
            sBaraj = SrediSifra(StrBarajnuliDo5ili8, 6)
          ElseIf StrBarajnuliDo5ili8.Length > 8 Then
            sBaraj = SrediSifra(StrBarajnuliDo5ili8, StrBarajnuliDo5ili8.Length)
          Else
            sBaraj = SrediSifra(StrBarajnuliDo5ili8, 8)
          End If
        ElseIf bDodajNuliDoDolz > 0 Then
          Dim StrBaraj As String = TxtVoInt(sBaraj).ToString
          If StrBaraj.Length <= bDodajNuliDoDolz Then
            sBaraj = SrediSifra(StrBaraj, bDodajNuliDoDolz)
          Else
            sBaraj = StrBaraj
          End If
        Else
          sBaraj = SrediSifra(sBaraj, iDolz)
        End If
      End If
    Else
      sBaraj = UCase(sBaraj)
    End If

    If PoIme Then
      SPime = bRutinaLkpSledenIme
      ParamSlednaSifra = "@Ime"
    Else
      SPime = bRutinaLkpSleden
      ParamSlednaSifra = "@Sifra"
      ' @AlfaMoze is "D" only when the table allows alpha keys for this search; in mode "C" an
      ' all-digit search stays numeric with "N".
      If sKojSifr = "KatArt" AndAlso TekParam.AlfaKatart = "D" Then
        If TekParam.AlfaKatartPoc = "C" AndAlso SamoNumVoStr(sBaraj) Then
          AlfaMoze = "N"
        Else
          AlfaMoze = "D"
        End If
      ElseIf sKojSifr = "Podgrupi" AndAlso TekParam.AlfaPodgrupa = "D" Then
        AlfaMoze = "D"
      ElseIf sKojSifr = "KatHier" AndAlso TekParam.AlfaKatHier = "D" Then
        AlfaMoze = "D"
      ElseIf bPoKompaktnaVerzija AndAlso Not bKarakteristikiSifrovnici.CistoNumericki Then
        If Not bKarakteristikiSifrovnici.ZapocnuvaSoNum AndAlso _
           bKarakteristikiSifrovnici.VodeckiNuli = Sifrovnici.KakviVodeckiNuli.VodeckiNuliAkoPocnuvaSoNum AndAlso _
           SamoNumVoStr(sBaraj) Then
          AlfaMoze = "N"
        Else
          AlfaMoze = "D"
        End If
      End If
    End If

    With CmdLoc
      .CommandType = CommandType.StoredProcedure
      .CommandText = SPime
      .Connection = cn
      .Parameters.Clear()
      .Parameters.Add(New SqlParameter(ParamSlednaSifra, sBaraj)) '@Baraj
      .Parameters.Add(New SqlParameter("@Tabela", sKojSifr)) '@Tabela
      .Parameters.Add(New SqlParameter("@Nacin", KojaNasoka)) '@Nacin
      If PoIme Then
        ' Searches by PoIme also send the current text as @OpcPrethSifra, while key searches send
        ' @AlfaMoze instead.
        .Parameters.Add(New SqlParameter("@OpcPrethSifra", Me.Text))
      Else
        .Parameters.Add(New SqlParameter("@AlfaMoze", AlfaMoze)) ' "@AlfaMoze
      End If
      ' The returned key is sized to iDolz characters and the returned name to 70; both start
      ' empty because they are InputOutput.
      .Parameters.Add("@SlednaSifra", SqlDbType.VarChar, iDolz) 'iDolz -> dolzina na sleden string (placeholder spored Opcii vo program)
      .Parameters("@SlednaSifra").Direction = ParameterDirection.InputOutput
      .Parameters("@SlednaSifra").Value = ""
      .Parameters.Add("@SlednoIme", SqlDbType.VarChar, 70)
      .Parameters("@SlednoIme").Direction = ParameterDirection.InputOutput
      .Parameters("@SlednoIme").Value = ""
      .Parameters.Add("@Greska", SqlDbType.Int)
      .Parameters("@Greska").Direction = ParameterDirection.Output

      .ExecuteNonQuery()

      ' A @Greska of 0 means a row was found; any other value shows the "nepostoi" message in the
      ' status bar and selects the text.
      pomN = CInt(.Parameters("@Greska").Value)
      If pomN = 0 Then
        'Sukces
        oForm.staPrv.Panels(0).Text = ""
        Me.Text = .Parameters("@SlednaSifra").Value
        sIme = .Parameters("@SlednoIme").Value
        Uspeshno = True
      Else
        'No success
        Uspeshno = False
        oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nepostoi")
        Me.SelectAll()
        sIme = ""
      End If
    End With
    Return Uspeshno
  End Function

  Private Function SiteKlucevi() As Boolean
    'Ako nesto e vnisheno
    If Me.Text = "" Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Opens the table list for the current text. If a row is chosen, Tab moves focus on; if not, the
  ''' Enter-suppression flag is cleared again.
  ''' </summary>
  Private Sub ListajSifrovnik(ByVal wSamSkokna As Boolean)
    Dim Izlez As Boolean
    Dim pomS As String = Me.Text
    Dim bParam As String = Nothing
    bStegnaSamF12 = wSamSkokna

    If bTekSysParam <> "" Then
      bParam = bTekSysParam
    End If

    Izlez = TugaSifra.PrikMaticTab(sKojSifr, bPoKompaktnaVerzija, bKarakteristikiSifrovnici, _
                                   pomS, Nothing, False, _
                                   Me.Tag, AlfaSifra, False, iDolz, Nothing, bSamoNum, bParam, False)

    ' pomS is handed to PrikMaticTab and copied back, so Text shows whatever the list left in it.
    Me.Text = pomS
    If Izlez Then
      SendKeys.Send(vbTab)
    Else
      bStegnaSamF12 = False
    End If

  End Sub

  Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
    Try

      ' F12 opens the list, End opens the quick-search popup, and Ctrl+B starts barcode capture;
      ' each exits before the paging logic.
      If e.KeyCode = Keys.F12 Then
        ListajSifrovnik(False)
        Exit Sub
        ' divizi brz prebar
      ElseIf e.KeyCode = Keys.End Then
        ProbajBrzPrebar()
        Exit Sub
      ElseIf e.KeyCode = Keys.B AndAlso e.Control Then
        pAkumBar = ""
        bPocnaBarKod = True
        e.Handled = True
        Exit Sub
      ElseIf e.KeyCode = Keys.PageDown OrElse e.KeyCode = Keys.PageUp Then
        ' Paging is refused while the loaded object is CepnatObj, and Text reverts to the value
        ' saved on Enter.
        If oKojaKlasa.CepnatObj Then
          Beep()
          Me.Text = Me.Tag
          Me.SelectAll()
          Return
        End If
        Dim StrPrebaraj As String
        Dim BarajPrethodnoPoIme As Boolean
        ' For non-alpha keys, new typing (ImaPromenaPoPgUpDn) lets DaliPoIme decide between key
        ' and PoIme search, and an empty box always searches by PoIme.
        If Not AlfaSifra Then
          BarajPrethodnoPoIme = BarajPoIme
          Dim TekaPoIme As Boolean = TekProm.DaliPoIme(Me.Text)
          If ImaPromenaPoPgUpDn Then
            If TekaPoIme Then
              BarajPoIme = True
            Else
              BarajPoIme = False
            End If
          End If

          If Me.Text.Trim = "" Then BarajPoIme = True
          ImaPromenaPoPgUpDn = False

          ' When the previous and the current search are both by PoIme, Text already holds the
          ' returned key, so paging continues from sIme, the last returned name.
          If BarajPoIme = True And BarajPrethodnoPoIme = True Then
            StrPrebaraj = Me.sIme.Trim
          Else
            StrPrebaraj = Me.Text.Trim
          End If
        Else
          StrPrebaraj = Me.Text.Trim
        End If

        If e.KeyCode = Keys.PageDown Then
          Dim Greska1 As New Greski
          ' On success Text holds the neighbour key, which the object then loads; on failure Text
          ' reverts to the value saved on Enter.
          If NarPodigni(StrPrebaraj, "Sleden", BarajPoIme, Greska1) Then
            Dim SledniText As String = Me.Text
            If Not oKojaKlasa.Podigni(SledniText, PodigniOpcii.PostoiNepostoi, Greska1) Then
            End If
            Me.Text = SledniText
          Else
            Beep()
            Me.Text = Me.Tag
          End If
          Me.SelectAll()
        ElseIf e.KeyCode = Keys.PageUp Then
          Dim Greska1 As New Greski
          If NarPodigni(StrPrebaraj, "Prethoden", BarajPoIme, Greska1) Then
            Dim SledniText As String = Me.Text
            If Not oKojaKlasa.Podigni(SledniText, PodigniOpcii.PostoiNepostoi, Greska1) Then
            End If
            Me.Text = SledniText
          Else
            Beep()
            Me.Text = Me.Tag
          End If
          Me.SelectAll()
        End If
      Else
        ' Any other key ends PoIme paging, so the next PageUp/PageDown starts from the key unless
        ' typing or empty text switches it back.
        BarajPoIme = False
      End If
    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try
  End Sub


  ''' <summary>
  ''' Saves the text on entry in Tag; every rejected entry later restores from it. It then may
  ''' propose the next free key for a record that is not loaded from the database.
  ''' </summary>
  Private Sub Kluc_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
    bVlezeVoKluc = True
    Me.Tag = Me.Text

    ImaPromenaPoPgUpDn = False

    'Od verzija 2.14 ja zalagam sledna sifra 
    Dim Greska1 As Greski
    If DajSlednaSifra > 0 OrElse DajSlednaSifra < 0 Then
      If Me.oKojaKlasa.SostObj <> SostDataObj.DefiniranOdBaza Then
        Dim SledPrazen As String
        Dim DajStoTreba As Int64 = DajSlednaSifra

        ' With -1, the bound is the TekSysParam prefix followed by nines, e.g. prefix "12" gives
        ' 12999 for Podgrupi and 129999 for Komint; without a prefix it is 999999, or 99999999999
        ' for KatArt.
        If DajSlednaSifra < 0 AndAlso sKojSifr = "Podgrupi" Then
          If bTekSysParam = "" Then
            DajStoTreba = 999999
          Else
            DajStoTreba = TxtVoInt(bTekSysParam.Trim & "999") 'stavaj 6-mesta
          End If
        ElseIf DajSlednaSifra < 0 AndAlso sKojSifr = "Komint" Then
          If bTekSysParam = "" Then
            DajStoTreba = 999999
          Else
            DajStoTreba = TxtVoInt(bTekSysParam.Trim & "9999") 'stavaj 6-mesta
          End If
        ElseIf DajSlednaSifra < 0 AndAlso sKojSifr = "KatArt" Then
          If bTekSysParam = "" Then
            DajStoTreba = 99999999999
          Else
            DajStoTreba = TxtVoLong(bTekSysParam.Trim & "99999") 'stavaj 11-mesta
          End If
        End If
        If bStegnaSamF12 Then
          bStegnaSamF12 = False
        ElseIf NarPodigni(DajStoTreba.ToString, "Prethoden", False, Greska1) Then
          'ako go podiglo sleden prazen gi namalvame verzijata
          SledPrazen = LongVoStr(TxtVoLong(Me.Text) + 1)
          ' A proposal longer than iDolz is dropped, and Text then keeps the found key.
          If SledPrazen.Length <= Me.iDolz Then
            Me.Text = SledPrazen
            If bDaliVozilo = "D" AndAlso TekParam.PrefixForsSer <> "" AndAlso TekParam.PrefixForsSerNapustiv <> "D" Then
              Me.Text = OdrSlednaBaznaSifra_PrefixForsSer(Me.Text)
            ElseIf DajSlednaSifra < 0 AndAlso sKojSifr = "Podgrupi" Then
              Me.Text = TekProm.SrediSifra(SledPrazen, iDolz)
              ' If padding left the proposal outside the prefix range, it restarts at the prefix
              ' followed by zeros, e.g. "12" becomes "12000".
              If Not Me.Text.StartsWith(bTekSysParam) Then
                Me.Text = bTekSysParam & "000" 'staven 3 nuli
              End If
            ElseIf DajSlednaSifra < 0 AndAlso sKojSifr = "Komint" Then
              Me.Text = TekProm.SrediSifra(SledPrazen, iDolz)
              If Not Me.Text.StartsWith(bTekSysParam) Then
                Me.Text = bTekSysParam & "0000" 'staven 4 nuli
              End If
            ElseIf DajSlednaSifra < 0 AndAlso sKojSifr = "KatArt" Then
              Me.Text = TekProm.SrediSifra(SledPrazen, iDolz)
              If Not Me.Text.StartsWith(bTekSysParam) Then
                Me.Text = bTekSysParam & "00000" 'staven 5 nuli
              End If
            End If
          End If
        End If

      End If
    End If

  End Sub

  ''' <summary>
  ''' Resets MaxLength on every change: 8 or 10 in the 5-or-8 mode, else iDolz. A TextBox treats 0
  ''' as no custom limit, which is used once DaliPoIme accepts the text.
  ''' </summary>
  Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
    If bDodajNuliDo5ili8Mesta Then
      If TekParam.AlfaKatNad8 = "D" Then
        Me.MaxLength = 10
      Else
        Me.MaxLength = 8
      End If
    Else
      Me.MaxLength = Me.iDolz
    End If
    If Not AlfaSifra AndAlso TekProm.DaliPoIme(Me.Text) Then
      Me.MaxLength = 0
    End If
    MyBase.OnTextChanged(e)
  End Sub

  ''' <summary>
  ''' Cancels leaving the box whenever JasSumVoRed rejects the text; a request for the list opens it
  ''' with the flag that skips the next proposal.
  ''' </summary>
  Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
    Dim ValidatingDoKraj As Boolean = False
    Dim KodPrefrlaSaka As TugaSifra.StoSaka = TugaSifra.StoSaka.Nisto
    ValidatingDoKraj = Not JasSumVoRed("D", KodPrefrlaSaka)
    e.Cancel = ValidatingDoKraj
    If (KodPrefrlaSaka = TugaSifra.StoSaka.PoIme OrElse KodPrefrlaSaka = TugaSifra.StoSaka.PoSifra) Then
      ListajSifrovnik(True)
    End If
    bPocnaBarKod = False
  End Sub

  ''' <summary>
  ''' Same checks as Validating, but with "N" the SamF12 setting never turns a PoIme entry into a
  ''' list request.
  ''' </summary>
  Public Overloads Overrides Function VoRed() As Boolean
    Dim KodPrefrlaSaka As TugaSifra.StoSaka = TugaSifra.StoSaka.Nisto
    Return JasSumVoRed("N", KodPrefrlaSaka)
  End Function

  ''' <summary>
  ''' Returns True only when the box is empty, which resets the object, or when Podigni loaded the
  ''' normalised key; every rejection restores or selects the text and returns False.
  ''' </summary>
  Private Function JasSumVoRed(ByVal wOdValidating As String, ByRef wKodStoSaka As TugaSifra.StoSaka) As Boolean
    Dim Uspeshno As Boolean
    Dim Greska1 As New Greski
    Dim StrOdKluc As String

    Me.Text = Me.Text.Trim.ToUpper

    'Kluc e prazen i ima vneseno
    If Not SiteKlucevi() AndAlso Me.oKojaKlasa.SostObj = SostDataObj.DefiniranOdBaza AndAlso Not Me.Tag Is Nothing Then
      Me.Text = Me.Tag
    End If

    BarajPoIme = False

    bSifBoja = ""
    bSifGol = ""
    ' "+" followed by a barcode becomes the matching key; an unknown barcode empties the box,
    ' which then resets the object below.
    If pDozvBar AndAlso Text.StartsWith(KeybPrefixBarKod) Then
      StrOdKluc = BarKod.NajdiSifraOdBar(Text.Substring(1), bSifBoja, bSifGol)
      If StrOdKluc <> "" Then
        Text = StrOdKluc
      Else
        Beep()
        Text = ""
      End If
    End If
    If Not SiteKlucevi() Then
      Me.oKojaKlasa.Odnovo()
      Return True
    End If
    If Not AlfaSifra Then
      ' A PoIme entry never validates: it either requests the list, or steps to the first match at
      ' or after the text and loads it, and focus stays in the box.
      If TekProm.DaliPoIme(Me.Text) Then
        'ako daje vneseno aiven vo ime i e centnato => bipni 
        If Me.oKojaKlasa.CepnatObj Then
          Beep()
          Me.Text = Me.Tag
          Me.SelectAll()
          Return False
        End If
        BarajPoIme = True
        'Ake samo tab prasani po ime....
        If TekParam.SamF12 = "D" AndAlso wOdValidating = "D" Then
          wKodStoSaka = TugaSifra.StoSaka.PoIme
        ElseIf NarPodigni(Me.Text, "SledenEdnakov", Me.BarajPoIme, Greska1) Then
          Me.oKojaKlasa.Podigni(Me.Text, PodigniOpcii.PostoiNepostoi, Greska1)
        Else
          Beep()
          Me.Text = Me.Tag
        End If

        Me.SelectAll()
        Return False
      ElseIf bSamoNum AndAlso (Me.Text.IndexOf("-") >= 0 OrElse Me.Text.IndexOf("+") >= 0) Then
        Beep()
        Me.Text = Me.Tag
        Me.SelectAll()
        Return False
      End If
    ElseIf bAkoCistNumDodajNuli AndAlso SamoNumVoStr(Me.Text) Then
      'toa e dodadeno za da koe znace - nema okolu broeviov
      If bDodajNuliDo6Mesta Then
        Me.Text = SrediSifra(Me.Text, 6)
      ElseIf bDodajNuliDo5ili8Mesta Then
        Dim iTekText As Int32 = TxtVoInt(Me.Text)
        Dim StrTekText As String = iTekText.ToString
        If StrTekText.Length <= 5 Then
          Me.Text = SrediSifra(StrTekText, 6)
        ElseIf StrTekText.Length > 8 Then
          Me.Text = SrediSifra(StrTekText, StrTekText.Length)
        Else
          Me.Text = SrediSifra(StrTekText, 8)
        End If
      ElseIf bDodajNuliDoDolz > 0 Then
        Dim iTekText As Int32 = TxtVoInt(Me.Text)
        Dim StrTekText As String = iTekText.ToString
        If StrTekText.Length <= bDodajNuliDoDolz Then
          Me.Text = SrediSifra(StrTekText, bDodajNuliDoDolz)
        Else
          Me.Text = StrTekText
        End If
      Else
        Me.Text = SrediSifra(Me.Text, iDolz)
      End If 'tuka zavrshuva da ja srede prazen broj...
    End If

    ' When DaliPelveLin is "D", catalog keys may not contain spaces.
    If TekParam.DaliPelveLin = "D" AndAlso sKojSifr = "KatArt" Then
      If Me.Text.IndexOf(" ") >= 0 Then
        Beep()
        Me.Text = Me.Tag
        Me.SelectAll()
        Return False
      End If
    End If

    ' An empty bRegExPattern skips this format check.
    If Me.bRegExPattern <> "" AndAlso Not PropisanFormat(Me.Text, Me.bRegExPattern) Then
      Me.SelectAll()
      Return False
    End If
    Uspeshno = Me.oKojaKlasa.Podigni(Me.Text, PodigniOpcii.PostoiNepostoi, Greska1)

    If Not Uspeshno Then
      MsgBox(Greska1.Poraka)
      Return False
    Else
      ' A key that does not exist yet gives a new object, which is reset through DrugoReset unless
      ' it is CepnatObj.
      If oKojaKlasa.SostObj = SostDataObj.DefiniranNov AndAlso Not oKojaKlasa.CepnatObj Then
        oKojaKlasa.DrugoReset()
      End If
      Return True
    End If

  End Function

  ''' <summary>
  ''' Used by the four buttons. With DaliKrajni it searches from sentinels: "000" or "  " upward to
  ''' reach the first row, and "99999999" or "ZZZZZZZZZZZZ" downward to reach the last row.
  ''' </summary>
  Private Sub DviziNapredNazad(ByVal Nasoka As String, ByVal DaliKrajni As Boolean)
    Dim RestOdStringBaraj As String
    Dim Greska1 As New Greski
    If Me.oKojaKlasa.CepnatObj Then
      Beep()
      Exit Sub
    End If

    ' PocnaSoIme comes from the last key press, so typing letters makes the buttons step by PoIme
    ' from sIme.
    If Me.PocnaSoIme = True Then
      If DaliKrajni = True Then
        If Nasoka = "Sleden" Then
          RestOdStringBaraj = "  "
        Else
          RestOdStringBaraj = "ZZZZZZZZZZZZ"
        End If
      Else
        RestOdStringBaraj = UCase(Me.sIme.Trim)
      End If
    Else
      If DaliKrajni = True Then
        If Nasoka = "Sleden" Then
          RestOdStringBaraj = "000"
        Else
          RestOdStringBaraj = "99999999"
        End If
      Else
        RestOdStringBaraj = Me.Text
      End If
    End If
    If NarPodigni(RestOdStringBaraj, Nasoka, Me.PocnaSoIme, Greska1) Then
      Dim SledniText As String = Me.Text
      Me.oKojaKlasa.Podigni(SledniText, PodigniOpcii.PostoiNepostoi, Greska1)
      Me.Text = SledniText
    Else
      Beep()
    End If
  End Sub

  Private Sub btnNazad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNazad.Click
    DviziNapredNazad("Prethoden", False)
  End Sub

  Private Sub btnNapred_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNapred.Click
    DviziNapredNazad("Sleden", False)
  End Sub

  ''' <summary>
  ''' Handles barcode capture and records whether typing looks numeric; it runs before the typed
  ''' character is added to Text.
  ''' </summary>
  Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
    Dim pomCek As Char = e.KeyChar

    ' "#" typed into an empty box, or into a box holding only "#", starts barcode capture, and the
    ' character itself is swallowed.
    If pomCek = "#" Then
      Dim VoRedText As String = Me.Text.Trim
      If VoRedText = "" OrElse VoRedText = "#" Then
        pAkumBar = ""
        bPocnaBarKod = True
        e.Handled = True
        Exit Sub
      End If
    End If
    bSifBoja = ""
    bSifGol = ""
    ' During capture, letters and digits are collected and not shown. Enter ends capture, puts the
    ' translated key into Text and, when a key is found, re-sends Enter.
    If bPocnaBarKod Then
      If Char.IsLetterOrDigit(pomCek) Then
        pAkumBar = pAkumBar & pomCek
        e.Handled = True
        Exit Sub
      ElseIf pomCek = vbCr Then
        bPocnaBarKod = False
        e.Handled = True
        If pDozvBar Then
          Me.Text = BarKod.NajdiSifraOdBar(pAkumBar, bSifBoja, bSifGol)
          If Me.Text <> "" Then
            SendKeys.Send(vbCr)
          End If
        End If
        Exit Sub
      End If
    Else
      ' IsNumeric on the text plus the new character: "12" then "a" gives "12a", so PocnaSoIme
      ' becomes True.
      If IsNumeric(Me.Text & pomCek) Then
        PocnaSoIme = False
      Else
        PocnaSoIme = True
      End If
    End If

    If Char.IsLetterOrDigit(pomCek) Then
      'foce save on scroll next
      ImaPromenaPoPgUpDn = True
    End If
  End Sub

  Private Sub btnPrv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrv.Click
    DviziNapredNazad("Sleden", True)
  End Sub

  Private Sub btnPosleden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPosleden.Click
    DviziNapredNazad("Prethoden", True)
  End Sub

  Public WriteOnly Property VoForma() As EkranOpst
    Set(ByVal Value As EkranOpst)
      Me.bVoForma = Value
    End Set
  End Property

  ''' <summary>
  ''' End key: opens a popup search kept for the lifetime of the box. bKreiranPanel is shared by all
  ''' popup kinds, but a box uses only one kind because sKojSifr is fixed.
  ''' </summary>
  Private Sub ProbajBrzPrebar()
    If sKojSifr = "KatArt" OrElse sKojSifr = "Vozila" Then
      If Not Me.bKreiranPanel Then
        ' The article popup needs the form from VoForma; the other popups fall back to the main
        ' form WTrgP.oForm.
        If Me.bVoForma Is Nothing Then
          Beep()
          Exit Sub
        End If
        PopUpArtikl = New NasPanelPopUpArtikl(Me.bVoForma, 5, 100, Me, Nothing)
        bKreiranPanel = True
      End If
      PopUpArtikl.Aktiviraj()
    ElseIf sKojSifr = "Komint" Then
      ProbajBrzPrebarKomint()
    ElseIf sKojSifr = "KartKor" Then
      ProbajBrzPrebarKor()
    ElseIf sKojSifr = "ProdMest" Then
      ProbajBrzPrebarProdMest()
    End If
  End Sub

  Private Sub ProbajBrzPrebarKomint()
    If Not Me.bKreiranPanel Then
      Dim oParentForm As Form
      If bVoForma Is Nothing Then
        oParentForm = WTrgP.oForm
      Else
        oParentForm = bVoForma
      End If
      PopUpKomint = New NasPanelPopUpKomint(oParentForm, 5, 100, Me, Nothing, False)
      bKreiranPanel = True
    End If
    PopUpKomint.Aktiviraj()
  End Sub

  Private Sub ProbajBrzPrebarProdMest()
    If Not Me.bKreiranPanel Then
      Dim oParentForm As Form
      If bVoForma Is Nothing Then
        oParentForm = WTrgP.oForm
      Else
        oParentForm = bVoForma
      End If
      PopUpProdMest = New NasPanelPopUpProdMest(oParentForm, 5, 100, Me, Nothing, False)
      bKreiranPanel = True
    End If
    PopUpProdMest.Aktiviraj()
  End Sub

  Private Sub ProbajBrzPrebarKor()
    If Not Me.bKreiranPanel Then
      Dim oParentForm As Form
      If bVoForma Is Nothing Then
        oParentForm = WTrgP.oForm
      Else
        oParentForm = bVoForma
      End If
      PopUpKor = New NasPanelPopUpKor(oParentForm, 5, 100, Me, Nothing, False)
      bKreiranPanel = True
    End If
    PopUpKor.Aktiviraj()
  End Sub

  Public Property VlezeVoKluc() As Boolean
    Get
      Return bVlezeVoKluc
    End Get
    Set(ByVal Value As Boolean)
      bVlezeVoKluc = Value
    End Set
  End Property

#Region " Pomosno za SasijaKakoSifraOdVozilo "

  ''' <summary>
  ''' Replaces the last three characters with "001", e.g. "123456" gives "123001"; the input must
  ''' have at least three characters.
  ''' </summary>
  Public Shared Function OdrBaznaSifra_PrefixForsSer(ByVal wSifArt As String) As String
    Return wSifArt.Substring(0, wSifArt.Length - 3) & "001"
  End Function

  ''' <summary>
  ''' Adds 1 to the part before the last three characters and appends "001", e.g. "123456" gives
  ''' "124001".
  ''' </summary>
  Public Shared Function OdrSlednaBaznaSifra_PrefixForsSer(ByVal wSifArt As String) As String
    Return (TxtVoInt(wSifArt.Substring(0, wSifArt.Length - 3)) + 1).ToString & "001"
  End Function

  ''' <summary>
  ''' Accepts only keys that start with PrefixForsSer and are exactly ArtSir characters long.
  ''' </summary>
  Public Shared Function DozvKakoSifraNaVozilo(ByVal wSifArt As String) As Boolean
    If wSifArt.StartsWith(TekParam.PrefixForsSer) AndAlso wSifArt.Length = TekParam.ArtSir Then Return True
    Return False
  End Function

  Public Shared Function PrebarPoSasijaMoze() As Boolean
    If TekParam.PrefixForsSer = "" Then Return False
    Return True
  End Function

#End Region

  Public Property RegExPattern() As String
    Get
      Return bRegExPattern
    End Get
    Set(ByVal Value As String)
      bRegExPattern = Value
    End Set
  End Property

  ''' <summary>
  ''' bDodadiDesnoSlika starts as "D" and nothing here changes it, so the list image is created for
  ''' every box during construction.
  ''' </summary>
  Private Sub SrediDesnoSlika()
    If bDodadiDesnoSlika.Trim = "D" Then
      bOpstLblSlika = New OpstLblSlika(PatekaExe & "Lista.ico")
      bImaSlika = True
    End If
  End Sub

  Public Property ImaSlika() As Boolean
    Get
      Return bImaSlika
    End Get
    Set(ByVal bNTImaSlika As Boolean)
      bImaSlika = bNTImaSlika
    End Set
  End Property

  Public ReadOnly Property SlikaTugaSifra() As OpstLblSlika
    Get
      Return bOpstLblSlika
    End Get
  End Property

  ''' <summary>
  ''' The image is added to the parent only once, then on each focus it is sized to two thirds of
  ''' the box height (e.g. 21 gives 14) and placed 3 pixels to the right.
  ''' </summary>
  Private Sub TugaSifra_Focus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
    If bDodadiDesnoSlika.Trim = "D" AndAlso Not bOpstLblSlika Is Nothing Then
      If Not bDodSlika Then
        Me.Parent.Controls.Add(bOpstLblSlika)
        bDodSlika = True
      End If
      bOpstLblSlika.Postavi(CInt(Me.Height / 1.5))
      bOpstLblSlika.Location = New Point(Me.Right + 3, Me.Top)
      bOpstLblSlika.Visible = True
      bOpstLblSlika.BringToFront()
    End If
  End Sub

  ''' <summary>
  ''' Hides the image and sends it to the back when the box is left, so it shows only beside the box
  ''' that has focus.
  ''' </summary>
  Private Sub TugaSifra_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
    If bDodadiDesnoSlika.Trim = "D" AndAlso Not bOpstLblSlika Is Nothing Then
      With bOpstLblSlika
        .Visible = False
        .SendToBack()
      End With
    End If
  End Sub

  ''' <summary>
  ''' Clicking the image opens the list like F12, without skipping the next proposal.
  ''' </summary>
  Private Sub bOpstLblSlika_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bOpstLblSlika.Click
    ListajSifrovnik(False)
  End Sub

End Class
