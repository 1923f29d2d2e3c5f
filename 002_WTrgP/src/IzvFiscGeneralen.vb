' Sends one document's sales lines to a fiscal printer. The public FiscSmetka overloads route the
' request to the FiskDriv driver, to another printer class chosen by the FiscPrn setting, or to
' FiscSmetkaGen. FiscSmetkaGen runs a fixed chain: it checks that the document may be printed,
' loads its lines from the database into FiscStavkiGen records, formats them as text, writes that
' text to the file named by FiscPrnFile, runs the command in FiscPrnKomanda, and then raises the
' stored print count. Each step shows its own failure in a message box and returns False, which
' stops the chain.
Imports System.Data.SqlClient
Imports System.IO

Public Class IzvFiscGeneralen

  ''' <summary>
  ''' One receipt line. CenaSoDDV holds the unit price after tax and cash discount, Popust the
  ''' scheme discount percent, and POsn the tax rate percent.
  ''' </summary>
  Structure FiscStavkiGen
    Dim Sifra_Art As String
    Dim ImeArt As String
    Dim EdMera As String
    Dim CenaSoDDV As Decimal
    Dim Kolic As Decimal
    Dim Popust As Decimal
    Dim POsn As Decimal
  End Structure

  ''' <summary>
  ''' Picks the printer path from the single-letter FiscPrn value. PoOpseg is not passed on; every
  ''' branch that takes that argument gets False.
  ''' </summary>
  Public Shared Sub FiscSmetka(ByVal SifOrgEd As String, _
                       ByVal SifTipDok As String, _
                       ByVal BrDok As String, _
                       ByVal PoOpseg As Boolean)

    If FiscPrn = "D" Then
      IzvFiscDuna.FiscSmetka(SifOrgEd, SifTipDok, BrDok, False)
    ElseIf FiscPrn = "B" Then
        IzvFiscBravo.FiscSmetka(SifOrgEd, SifTipDok, BrDok, False)
    ElseIf FiscPrn = "G" Then
      FiscSmetkaGen(SifOrgEd, SifTipDok, BrDok)
    Else
      IzvFiscPrn.FiscSmetka(SifOrgEd, SifTipDok, BrDok, False, Nothing)
    End If

  End Sub

  ''' <summary>
  ''' When FiskDriv is active, the driver prints the lines taken from BazaDokr and hands back the
  ''' fiscal receipt number, which is then saved on the document. Otherwise the call falls back to
  ''' the four-argument overload, so FlexSys has no effect on that path.
  ''' </summary>
  Public Shared Sub FiscSmetka(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal PoOpseg As Boolean, ByVal FlexSys As Boolean)

    If FiskDriv.AktivenDriv Then

      Dim BDInst As New BazaDokr
      Dim acStavki() As Stavr
      Dim wNovBroj As Boolean = False

      With BDInst
        .Sifra_Oe = SifOrgEd
        .Sifra_Dok = SifTipDok
        .Broj_Dok = BrDok
        acStavki = .Stavki

        ' A negative Toc200 marks the document as needing a new fiscal number. Only in that case
        ' is the option read below.
        If .Toc200 < 0 Then
          wNovBroj = True
        End If
      End With

      'ako ima parametar "po-fisk-smetka-broj" i vo njega ima vrednost, togas ima posebna postavka
      'za prvata smetka da star nov broj
      'dodeka ako nema ovoj parametar, togas - spored staro, prvata smetka ima isti broj kako naredovata (koja sakaat da ja napravat)
      Dim wFiskNovBroj As Int32 = 0
      If wNovBroj Then
        Dim wObj As Decimal = 0
        ' The option value is rounded to a whole number, for example 12.6 becomes 13. When the
        ' option is absent, wFiskNovBroj stays 0.
        If Izbor.Opcii(EkranOpst.PrefixNeKod & "", "po-fisk-smetka-broj", wObj) Then
          wFiskNovBroj = Konv.ObjVoInt(Math.Round(wObj, 0))
        End If
      End If

      Dim FiskSmetkaBroj As Int32 'se vrakja fiskalniot broj na smetkata

      ' The driver fills FiskSmetkaBroj ByRef, and StaviFiskSmetkaBroj then stores it along with
      ' the new-number value.
      FiskDriv.PecatiEdenDok(wFiskNovBroj, Konv.TxtVoInt(SifOrgEd), Konv.TxtVoInt(SifTipDok), Konv.ObjVoInt(BrDok), acStavki, FiskSmetkaBroj)
      UnvMater.StaviFiskSmetkaBroj(SifOrgEd, SifTipDok, BrDok, Nothing, FiskSmetkaBroj, wFiskNovBroj)

    Else

      FiscSmetka(SifOrgEd, SifTipDok, BrDok, PoOpseg)

    End If

  End Sub

  Public Shared Sub FiscSmetkaGen(ByVal SifOrgEd As String, _
                                  ByVal SifTipDok As String, _
                                  ByVal BrDok As String)

    Dim acFiscStavki() As FiscStavkiGen
    Dim AlGreski As Greski
    Dim BTDok As BazaTipDok
    Dim FileStr As String
    Dim KolkuPatiIspecaten As Integer
    Dim ZnakDok As String

    Try

      ' Trimming makes values that are only whitespace count as empty in ProvDaliSmeePec.
      SifOrgEd = SifOrgEd.Trim
      SifTipDok = SifTipDok.Trim
      BrDok = BrDok.Trim

      If Not ProvDaliSmeePec(SifOrgEd, SifTipDok, BrDok, KolkuPatiIspecaten) Then
        Exit Sub
      End If

      ' The sign defaults to "+" and keeps that value when the document type cannot be loaded. A
      ' "-" switches the VIVO footer to its shorter S record.
      ZnakDok = "+"

      BTDok = New BazaTipDok
      With BTDok
        .Odnovo()
        If .Podigni(SifTipDok, PodigniOpcii.Postoecki, AlGreski) Then
          ZnakDok = .Plus_Minus
        End If
      End With

      If Not NapolniFiscStavki(SifOrgEd, SifTipDok, BrDok, acFiscStavki) Then
        Exit Sub
      End If

      If Not FormatirajStavkiZaFile(ZnakDok, SifOrgEd, SifTipDok, BrDok, acFiscStavki, FileStr) Then
        Exit Sub
      End If

      If Not ZapisiVoFile(FileStr) Then
        Exit Sub
      End If

      If Not IzvrsiKomanda() Then
        Exit Sub
      End If

      ' The count is raised only after the command has run, starting from the value read before
      ' printing, so 1 becomes 2.
      IzvFiscDuna.OznaciIspecaten(SifOrgEd, SifTipDok, BrDok, KolkuPatiIspecaten + 1)

    Catch ex As Exception

      MsgBox(ex.Message)

    End Try

  End Sub

  Private Shared Function ProvDaliSmeePec(ByVal SifOrgEd As String, _
                                          ByVal SifTipDok As String, _
                                          ByVal BrDok As String, _
                                          ByRef wKolkuPatiIspecaten As Integer) As Boolean
    If SifOrgEd = "" OrElse _
       SifTipDok = "" OrElse _
       BrDok = "" Then
      MessageBox.Show("MORA DA SE VNESE ORGANIZACIONA EDINICA, SIFRA I BROJ NA DOKUMENT")
      Return False
    End If

    ' The count goes back ByRef so that FiscSmetkaGen can store it plus one after printing.
    wKolkuPatiIspecaten = IzvFiscDuna.KolkuPatiIspecaten(SifOrgEd, SifTipDok, BrDok)
    If wKolkuPatiIspecaten > 0 Then
      ' If kolku pati ispecaten>0 then proveri dali dozvoluva dvapati da se pecati token isto
      If Not Msg.Norrelor("veke-ispecaten", UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok), DaNe.Ne) Then
        Return False
      End If
    End If
    Return True
  End Function

  Private Shared Function NapolniFiscStavki(ByVal SifOrgEd As String, _
                                            ByVal SifTipDok As String, _
                                            ByVal BrDok As String, _
                                            ByRef acFiscStavki() As FiscStavkiGen) As Boolean

    Dim cm As New SqlCommand
    Dim rd As SqlDataReader
    Dim bRes As Boolean = False

    Try
      With cm
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_StavkiPoDok"
        .Parameters.Clear()
        ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric or out-of-range text. The Catch
        ' below reports the error, and the function returns False.
        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
        .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
        .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
        .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
        .Parameters.Add(New SqlParameter("@ImaDodatna", DBNull.Value))
        rd = .ExecuteReader

        bRes = CistoNapolniFiscStavki(rd, acFiscStavki)

        rd.Close()
      End With
    Catch ex As Exception
      Try
        ' rd is still Nothing if ExecuteReader failed, so any error from Close is ignored here.
        rd.Close()
      Catch
      End Try
      MsgBox(ex.Message)
    End Try

    Return bRes
  End Function

  Private Shared Function CistoNapolniFiscStavki(ByVal TekReader As SqlDataReader, _
                                                 ByRef acFiscStavki() As FiscStavkiGen) As Boolean

    Dim wDokCena As Decimal
    Dim wDanDokCena As String
    Dim wEdMera As String
    Dim wImeArt As String
    Dim wKasa As Decimal
    Dim wKolic As Decimal
    Dim wPopust As Decimal
    Dim wPosn As Decimal
    Dim wSifraArt As String
    Dim wUcesShema As Decimal
    Dim TekBrojStavki As Int32
    ' An upper bound of 100 gives 101 slots, indexes 0 to 100.
    Dim g_MaxArtikli As Int32 = 100

    TekBrojStavki = -1
    ReDim acFiscStavki(g_MaxArtikli)

    While TekReader.Read

      ' The quantity is stored as a positive value. Whether the document is a return is carried
      ' only by ZnakDok in the footer.
      wKolic = Math.Abs(Konv.ObjVoDec(TekReader("kolic")))
      wDokCena = Konv.ObjVoDec(TekReader("dokcena"))
      wUcesShema = Konv.ObjVoDec(TekReader("uces"))
      wKasa = Konv.ObjVoDec(TekReader("kasa"))
      wPosn = Konv.ObjVoDec(TekReader("posn"))
      wSifraArt = Konv.ObjVoStr(TekReader("sifra_art"))
      wImeArt = Konv.ObjVoStr(TekReader("imeart"))
      wEdMera = Konv.ObjVoStr(TekReader("SEdmera"))
      wDanDokCena = Konv.ObjVoStr(TekReader("dandokcena"))

      ' Unless the price already includes tax, tax is added and then the cash discount is taken
      ' off. For example, dokcena 100 with posn 18 gives 118, and kasa 10 then gives 106.2.
      If wDanDokCena <> "D" Then
        'So CenaSoDDV
        wDokCena = wDokCena * (1 + wPosn / 100)
      End If

      wDokCena = wDokCena * (1 - (wKasa) / 100)

      TekBrojStavki = TekBrojStavki + 1
      ' The array doubles when it is full: writing index 101 grows the upper bound to 200.
      If TekBrojStavki > g_MaxArtikli Then
        g_MaxArtikli = g_MaxArtikli * 2
        ReDim Preserve acFiscStavki(g_MaxArtikli)
      End If

      With acFiscStavki(TekBrojStavki)
        .Sifra_Art = wSifraArt
        .ImeArt = wImeArt
        .EdMera = wEdMera
        .CenaSoDDV = wDokCena
        .Kolic = wKolic
        .POsn = wPosn
        .Popust = wUcesShema
      End With
    End While

    ' Trims the array to the lines actually read. With no rows the bound is -1, which gives an
    ' empty array that FormatirajStavkiZaFile rejects.
    ReDim Preserve acFiscStavki(TekBrojStavki)

    Return True
  End Function

  Private Shared Function ZapisiVoFile(ByVal wFileStr As String) As Boolean

    Dim SW As StreamWriter
    Dim wSekundarenImenik As String
    Dim bFileZapisha As Boolean = False
    Dim bZapishan As Boolean = False

    wSekundarenImenik = FiscPrnFile.Trim
    If wSekundarenImenik = "" Then
      MsgBox("Ne e zadadeno ime na izlezna datoteka (tag FiscPrnFile)")
      Return False
    End If

    Try
      ' CreateText replaces any existing file, so each receipt overwrites the previous one.
      SW = File.CreateText(wSekundarenImenik)
      bFileZapisha = True

      SW.Write(wFileStr)

      If bFileZapisha Then
        Try
          SW.Close()
        Catch
        End Try
        bZapishan = True
      End If
    Catch ex As Exception
      MsgBox(ex.Message)

      If bFileZapisha Then
        Try
          SW.Close()
        Catch
        End Try
      End If
    End Try

    Return bZapishan
  End Function

  Private Shared Function IzvrsiKomanda() As Boolean
    Dim bIzvrsena As Boolean = False
    Try
      Dim wIzvrsnaKomanda As String

      wIzvrsnaKomanda = FiscPrnKomanda.Trim
      If wIzvrsnaKomanda = "" Then
        MsgBox("Ne e zadadeno ime na izvrsnata komanda (tag FiscPrnKomanda)")
        Return False
      End If

      ' Wait is True, so the call blocks until the command exits. Its exit code is not checked.
      Shell(wIzvrsnaKomanda, AppWinStyle.MaximizedFocus, True)
      bIzvrsena = True
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    Return bIzvrsena
  End Function

  Private Shared Function ZameniZapirkaVoTocka(ByVal wStr As String) As String
    ' ToString formats numbers with the current culture, so a comma decimal separator is turned
    ' into a dot here.
    Return wStr.Replace(","c, "."c)
  End Function

  Private Shared Function FormatirajStavkiZaFile(ByVal ZnakDok As String, _
                                                 ByVal SifOrgEd As String, _
                                                 ByVal SifTipDok As String, _
                                                 ByVal BrDok As String, _
                                                 ByVal acFiscStavki() As FiscStavkiGen, _
                                                 ByRef wFileStr As String) As Boolean
    Dim brojstavki As Integer

    bRojStavki = acFiscStavki.Length
    If bRojStavki <= 0 Then
      MsgBox("Vo smetkata nema nieden artikl")
      Return False
    End If

    wFileStr = ""

    ' Only the VIVO driver produces content. For any other value the string stays empty and the
    ' function still returns True.
    If FiscPrnDriver = "VIVO" Then
      FormatirajStavkiVivo(ZnakDok, SifOrgEd, SifTipDok, BrDok, acFiscStavki, wFileStr)
    End If

    Return True
  End Function

  Private Shared Function FormatirajStavkiVivo(ByVal ZnakDok As String, _
                                               ByVal SifOrgEd As String, _
                                               ByVal SifTipDok As String, _
                                               ByVal BrDok As String, _
                                               ByVal acFiscStavki() As FiscStavkiGen, _
                                               ByRef wFileStr As String) As Boolean
    Dim Tek As String
    Dim CrLf As String
    Dim Kolic As Decimal
    Dim Cena As Decimal
    Dim Rabat As Decimal
    Dim Ipos As Integer
    Dim SkTek As Decimal
    Dim SumaIznos As Decimal
    Dim bRojStavki As Integer

    bRojStavki = acFiscStavki.Length
    CrLf = Chr(13) + Chr(10)

    SumaIznos = 0

    wFileStr = ""
    For Ipos = 0 To bRojStavki - 1
      Kolic = Math.Round(acFiscStavki(Ipos).Kolic, 3)
      ' Takes the scheme discount off and rounds to cents. For example, 106.2 with Popust 5 gives
      ' 100.89.
      Cena = Math.Round(acFiscStavki(Ipos).CenaSoDDV * (1 - (acFiscStavki(Ipos).Popust / 100)), 2)
      Rabat = 0
      Tek = "A"
      ' Each line starts with "A" followed by its 1-based position padded to three digits, so item
      ' 7 becomes "A007".
      Tek = Tek & (Ipos + 1).ToString.PadLeft(3, "0"c)

      Tek = Tek & DesnoPopolni(acFiscStavki(Ipos).ImeArt, 40, " "c)
      Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(Kolic.ToString("0.000"), 16, " "c))
      ' The tax letter is C for a rate of 0, B for rates below 15 (such as 5), and A for anything
      ' higher (such as 18).
      If acFiscStavki(Ipos).POsn = 0 Then
        Tek = Tek & "C"
      ElseIf acFiscStavki(Ipos).POsn < 15 Then
        Tek = Tek & "B"
      Else
        Tek = Tek & "A"
      End If

      Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(Cena.ToString("0.00"), 10, " "c))

      ' The line amount is rounded quantity times rounded price, so 2.000 × 100.89 gives 201.78.
      ' These rounded amounts add up to SumaIznos.
      SkTek = Math.Round(Kolic * Cena, 2)

      Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(SkTek.ToString("0.00"), 10, " "c))
      ' Rabat is set to 0 just above, so each line ends with "0" and a zero amount.
      If Rabat = 0 Then
        Tek = Tek & "0"
        Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(0.ToString("0.00"), 10, " "c))
      Else
        Tek = Tek & "2"
        If Rabat > 99.99 Then
          Rabat = 99.99
        End If
        Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(Rabat.ToString("0.00"), 10, " "c))
      End If
      SumaIznos = SumaIznos + SkTek

      wFileStr = wFileStr & Tek & CrLf
    Next

    ' The footer type is S for a "-" document and T otherwise. The S record leaves out the guest
    ' and period fields.
    If ZnakDok = "-" Then
      Tek = "S"
    Else
      Tek = "T"
    End If
    Tek = Tek & "1" 'na koja blagajna
    Tek = Tek & "1" 'koj kelner

    If ZnakDok <> "-" Then
      Tek = Tek & "0" 'Ime na Gosti - vo pocetok
      Tek = Tek & "0" 'Gosti
      Tek = Tek & "0" 'Periodi
    End If

    Tek = Tek & "0" 'Broj na smetkata - ja nema

    If ZnakDok <> "-" Then
      Tek = Tek & "0" 'Ime na Gosti - na kraj
    End If

    ' The receipt total is written twice, each time in a 10-wide field.
    Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(SumaIznos.ToString("0.00"), 10, " "c))
    Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(SumaIznos.ToString("0.00"), 10, " "c))

    ' Three more zero amount fields are added only when the document is not "-".
    If ZnakDok <> "-" Then
      Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(0.ToString("0.00"), 10, " "c))
      Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(0.ToString("0.00"), 10, " "c))
      Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(0.ToString("0.00"), 10, " "c))
    End If

    Tek = Tek & ZameniZapirkaVoTocka(LevoPopolni(0.ToString("0.00"), 10, " "c))
    Tek = Tek & DesnoPopolni("Vi blagodarime za dooverbata", 40, " "c)

    wFileStr = wFileStr & Tek & CrLf

    Return True
  End Function

End Class
