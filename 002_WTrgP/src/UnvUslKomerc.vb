' Looks up commercial conditions (prices, Uces, Rok_Dosp) for a customer and article on a date
' through stored procedures. Four of the methods call SP_Fix_DajCenaZaDatum with the same
' seven-parameter shape: VlIzl, customer type and code, article type and code, date, and the
' return value. They differ in how they build that key and in which columns they keep. Private
' helpers take key pieces from position strings: the second character of TekParam.TipCen gives the
' customer type, and a slot map picks C or M. Every database call catches exceptions and shows
' them in a message box rather than rethrowing.
Imports System.Data.SqlClient

Public Class UnvUslKomerc

  ''' <summary>
  ''' Returns the first matching row's Cena, or MalCena when KvalifCena picked M, together with its
  ''' Uces. With BaramCena False the slot check is skipped, KojaUslCena stays unset and the Cena
  ''' column is read.
  ''' </summary>
  Public Shared Function NajdiUslCena(ByVal BaramCena As Boolean, ByVal wKojaCena As Integer, ByVal wSifArt As String, ByVal wSifKup As String, _
                                      ByRef Cena As Decimal, ByVal Datum As Date, ByVal UslCeniFixMap As String, ByRef Uces As Decimal) As Boolean

    Dim Tabela As String
    Dim Cmd As SqlCommand
    Dim dr As SqlDataReader
    Dim VlIzl As String, Tip_Sif_Kup As String, Sif_Kup_Gen As String, Tip_Sif_Art As String, Sif_Art_Gen As String
    Dim Rezult As Boolean = False, Greska As Integer
    Dim KojaUslCena As String
    Dim Tekst As String

    NajdiUslCena = False

If BaramCena Then
    ' A rejected slot returns False before Cena and Uces are zeroed, so the caller's values
    ' survive.
    If Not KvalifCena(wKojaCena, UslCeniFixMap, KojaUslCena) Then
      Exit Function
    End If
End If

    Cena = 0
    Uces = 0

    VlIzl = "I"
    Tip_Sif_Kup = ""
    Tip_Sif_Art = "A"

    ' This is trimmed before position 1 is read, so leading spaces shift the type character;
    ' RabatTreba reads TipCen untrimmed.
    Tekst = TekParam.TipCen.Trim
    If Tekst <> "" Then
      Tip_Sif_Kup = SrediUslKom(Tekst)
    End If

    Sif_Art_Gen = wSifArt

    ' The customer code is sent only when a customer type was derived; otherwise both are blank.
    SrediSifKup(Tip_Sif_Kup, wSifKup, Sif_Kup_Gen)

    Try
      Cmd = New SqlCommand

      Tabela = "SP_Fix_DajCenaZaDatum"

      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = Tabela
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", Tip_Sif_Kup))
        .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", Sif_Kup_Gen))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", Tip_Sif_Art))
        .Parameters.Add(New SqlParameter("@Sif_Art_Gen", Sif_Art_Gen))
        .Parameters.Add(New SqlParameter("@Datum", Datum))
        ' The procedure's RETURN value arrives in @Greska, and a nonzero value discards any row
        ' that was read.
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        dr = .ExecuteReader

        ' Only the first row is used; further rows are ignored.
        If dr.Read() = True Then 'partner koj treba da se slika postoi vo tabelata
          Rezult = True


          With dr
            If KojaUslCena = "M" Then
              Cena = Konv.ObjVoDec(.Item("MalCena"))
            Else
              Cena = Konv.ObjVoDec(.Item("Cena"))
            End If
            ' Uces is read whichever price column was chosen.
            Uces = (Konv.ObjVoDec(.Item("Uces")))
          End With

        Else
          Rezult = False
        End If

        dr.Close()
        ' The return value is set only after the reader is closed.
        Greska = Convert.ToInt32(.Parameters("@Greska").Value)
        ' A nonzero return value zeroes both outputs even when a row was read, so callers see a
        ' failure and no price.
        If Greska <> 0 Then
          Rezult = False
          Cena = 0
          Uces = 0
        End If

      End With
      Cmd = Nothing

    Catch ex As Exception
      Try
        dr.Close()
      Catch
      End Try
      MsgBox(ex.Message)
    Finally
      ' This runs on every path, so after an exception the result is whatever Rezult held at that
      ' moment.
      NajdiUslCena = Rezult
    End Try

  End Function


  ''' <summary>
  ''' Treats KojaCena as a 1-based position in UslCeniFixMap. With map CXM, 1 gives C and 3 gives M
  ''' (True), while 2 gives X and 4 is out of range (False). KojaUslCena is set only on success.
  ''' </summary>
  Private Shared Function KvalifCena(ByVal KojaCena As Integer, ByVal UslCeniFixMap As String, ByRef KojaUslCena As String) As Boolean
    Dim Klc As String

    KvalifCena = False

    If KojaCena <= 0 OrElse KojaCena > UslCeniFixMap.Length Then
      Exit Function
    End If

    Klc = UslCeniFixMap.Substring(KojaCena - 1, 1)
    If Klc = "C" OrElse Klc = "M" Then

    Else
      Exit Function
    End If
    KojaUslCena = Klc
    KvalifCena = True

  End Function

  ''' <summary>
  ''' Takes the whole lookup key from KoiUslKomerc and copies Rok_Dosp, Uces, Dod_Uces, both prices
  ''' and their DanCena/DanMalCena texts from the first row into SiteUsl. With no row, SiteUsl is
  ''' not touched and the result is False.
  ''' </summary>
  Public Shared Function NajdiSiteUsl(ByVal KoiUslKomerc As DefUslKomerc, ByVal Datum As Date, ByRef SiteUsl As StavkiUslKomerc) As Boolean

    Dim Cmd As SqlCommand
    Dim dr As SqlDataReader
    Dim VlIzl As String, Tip_Sif_Kup As String, Sif_Kup_Gen As String, Tip_Sif_Art As String, Sif_Art_Gen As String
    Dim Rezult As Boolean = False, Greska As Integer

    NajdiSiteUsl = False

    VlIzl = KoiUslKomerc.VlIzl
    Tip_Sif_Kup = KoiUslKomerc.Tip_Sif_Kup
    Sif_Kup_Gen = KoiUslKomerc.Sif_Kup_Gen
    Tip_Sif_Art = KoiUslKomerc.Tip_Sif_Art
    Sif_Art_Gen = KoiUslKomerc.Sif_Art_Gen

    Try
      Cmd = New SqlCommand

      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "SP_Fix_DajCenaZaDatum"
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", Tip_Sif_Kup))
        .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", Sif_Kup_Gen))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", Tip_Sif_Art))
        .Parameters.Add(New SqlParameter("@Sif_Art_Gen", Sif_Art_Gen))
        .Parameters.Add(New SqlParameter("@Datum", Datum))
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        Dim Staro As StavkiUslKomerc = SiteUsl
        dr = .ExecuteReader

        If dr.Read() = True Then 'partner koj treba da se slika postoi vo tabelata
          Rezult = True

          With dr
            SiteUsl.Rok_Dosp = Konv.ObjVoInt(.Item("Rok_Dosp"))
            SiteUsl.Uces = Konv.ObjVoDec(.Item("Uces"))
            SiteUsl.DodUces = Konv.ObjVoDec(.Item("Dod_Uces"))
            SiteUsl.MalCena = Konv.ObjVoDec(.Item("MalCena"))
            SiteUsl.Cena = Konv.ObjVoDec(.Item("Cena"))
            ' DanCena and DanMalCena are kept as text, unlike the numeric prices.
            SiteUsl.DanCena = Konv.ObjVoStr(.Item("DanCena"))
            SiteUsl.DanMalCena = Konv.ObjVoStr(.Item("DanMalCena"))
          End With

        Else
          Rezult = False
        End If

        dr.Close()
        ' The return value is set only after the reader is closed; on an error SiteUsl is put back.
        Greska = Convert.ToInt32(.Parameters("@Greska").Value)
        If Greska <> 0 Then
          Rezult = False
          SiteUsl = Staro
        End If

      End With
      Cmd = Nothing

    Catch ex As Exception
      Try
        dr.Close()
      Catch
      End Try
      MsgBox(ex.Message)
    Finally
      NajdiSiteUsl = Rezult
    End Try

  End Function

  ''' <summary>
  ''' Returns the second character of wTipCen as the customer type: AKR gives K, while AX or a
  ''' one-character string gives an empty type.
  ''' </summary>
  Private Shared Function SrediUslKom(ByVal wTipCen As String) As String

    SrediUslKom = ""
    Dim Pozicija As Integer = 1
    If wTipCen.Length < Pozicija + 1 Then
      Exit Function
    End If

    Dim Tekst As String

    Tekst = wTipCen.Substring(Pozicija, 1)

    If Tekst = "X" Then
      Exit Function
    End If

    SrediUslKom = Tekst
  End Function

  Private Shared Sub SrediSifKup(ByVal wTipSifKup As String, ByVal wSifKup As String, ByRef wSifKupGen As String)
    ' For example, type K with code 123 sends 123, while a blank type sends a blank code whatever
    ' wSifKup holds.
    If wTipSifKup = "" Then
      wSifKupGen = ""
    Else
      wSifKupGen = wSifKup
    End If
  End Sub

  ''' <summary>
  ''' True when the third character of TekParam.TipCen is R: AKR gives True, while AK or AKX gives
  ''' False.
  ''' </summary>
  Public Shared Function RabatTreba() As Boolean
    Dim Tekst As String
    Dim Pozicija As Integer = 2
    RabatTreba = False

    Tekst = TekParam.TipCen

    If Tekst.Length < Pozicija + 1 Then
      Exit Function
    End If

    If Tekst.Substring(Pozicija, 1) = "R" Then
      RabatTreba = True
    Else
      RabatTreba = False
    End If
  End Function

  ''' <summary>
  ''' Collects one Rok_Dosp and Uces pair per row for customer Sifra_Kup (type K), with the trimmed
  ''' wPodelArt as code and a blank article type. Pairs are appended to SiteUsl in the order the
  ''' procedure returns them.
  ''' </summary>
  Public Shared Function ZemiOsnUslProdZaEdenKom(ByVal Sifra_Kup As String, ByVal Datum As Date, ByRef SiteUsl() As StavkiUslKomerc, _
                           ByVal wRabatPoPodelArt As String, ByVal wPodelArt As String) As Boolean
    Dim cmd As SqlCommand, Greska As Integer
    Dim dr As SqlDataReader
    Dim Rezult As Boolean = False

    Dim VlIzl As String, Tip_Sif_Kup As String, Sif_Kup_Gen As String, Tip_Sif_Art As String, Sif_Art_Gen As String
    VlIzl = "I"
    Tip_Sif_Kup = "K"
    Sif_Kup_Gen = Sifra_Kup
    Tip_Sif_Art = ""
    Sif_Art_Gen = wPodelArt.Trim

    Dim Pozicija As Integer = 0
    Dim KojaPozOcisti As Integer = -1, KolPoz As Integer = 20
    Dim Dojdeni As Boolean
    Dim Uces As Decimal
    Dim Rok_Dosp As Integer

    Try
      cmd = New SqlCommand

      With cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "SP_Fix_DajCenaZaDatum"
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", Tip_Sif_Kup))
        .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", Sif_Kup_Gen))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", Tip_Sif_Art))
        .Parameters.Add(New SqlParameter("@Sif_Art_Gen", Sif_Art_Gen))
        .Parameters.Add(New SqlParameter("@Datum", Datum))
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        Dim Staro() As StavkiUslKomerc = SiteUsl
        dr = .ExecuteReader

        KolPoz = 20
        KojaPozOcisti = -1

        ' Starts with 21 slots (0 to 20); KojaPozOcisti is the last filled index, and -1 while
        ' empty.
        ReDim SiteUsl(KolPoz)

        ' Rezult turns True on the first row, so a False result with no error means no row
        ' matched.
        While dr.Read() = True
          Rezult = True

          With dr
            Rok_Dosp = Konv.ObjVoInt(.Item("Rok_Dosp"))
            Uces = (Konv.ObjVoDec(.Item("Uces")))
          End With

          Dojdeni = False
          ' With D, a row whose Rok_Dosp is already collected is dropped, so the first Uces for
          ' each Rok_Dosp wins. Any other value keeps every row, duplicates included.
          If wRabatPoPodelArt = "D" Then    'pod rabat postoi rabat za podelArt
            ' With KojaPozOcisti at -1 this loop runs zero times, so the first row is always
            ' added.
            For Pozicija = 0 To KojaPozOcisti
              If SiteUsl(Pozicija).Rok_Dosp = Rok_Dosp Then
                Dojdeni = True
                Exit For
              End If
            Next
          End If

          If Dojdeni = False Then
            'dodadi u site
            KojaPozOcisti = KojaPozOcisti + 1
            ' Grows in steps of 20: the 22nd row needs index 21, which exceeds 20, so KolPoz
            ' becomes 40 and the array gets 41 slots.
            If KojaPozOcisti > KolPoz Then
              KolPoz = KolPoz + 20
              ReDim Preserve SiteUsl(KolPoz)
            End If
            SiteUsl(KojaPozOcisti).Rok_Dosp = Rok_Dosp
            SiteUsl(KojaPozOcisti).Uces = Uces
          End If

        End While

        ' Trims the array to the filled entries. With no rows the upper bound becomes -1, which
        ' leaves an empty array and a False result.
        ReDim Preserve SiteUsl(KojaPozOcisti)

        dr.Close()
        ' The return value is set only after the reader is closed; on an error SiteUsl is put back.
        Greska = Convert.ToInt32(.Parameters("@Greska").Value)
        If Greska <> 0 Then
          Rezult = False
          SiteUsl = Staro
        End If

      End With
      cmd = Nothing

    Catch ex As Exception
      ' An exception after the ReDim leaves SiteUsl padded to KolPoz+1 slots, since the trim is
      ' skipped.
      Try
        dr.Close()
      Catch
      End Try
      MsgBox(ex.Message)

    End Try

    Return Rezult

  End Function

  ''' <summary>
  ''' Works like NajdiUslCena but without the slot check or the TipCen-derived type: the customer
  ''' type is fixed at 1 and wSifKup is sent as given. Cena and Uces are zeroed first, so a lookup
  ''' with no row leaves them 0.
  ''' </summary>
  Public Shared Function NajdiUslCena1(ByVal wKojaCena As Integer, ByVal wSifArt As String, ByVal wSifKup As String, ByRef Cena As Decimal, ByVal Datum As Date, ByRef Uces As Decimal) As Boolean
    Dim Tabela As String
    Dim Cmd As SqlCommand
    Dim dr As SqlDataReader
    Dim VlIzl As String, Tip_Sif_Kup As String, Tip_Sif_Art As String, Sif_Art_Gen As String
    Dim Rezult As Boolean = False, Greska As Integer
    Dim KojaUslCena As String
    Dim Tekst As String

    Cena = 0
    Uces = 0

    VlIzl = "I"
    Tip_Sif_Kup = ""
    Tip_Sif_Art = "A"

    Tekst = TekParam.TipCen.Trim

    Sif_Art_Gen = wSifArt

    Try
      Cmd = New SqlCommand

      Tabela = "SP_Fix_DajCenaZaDatum"

      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = Tabela
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", "1"))       'tip 1-partneri
        .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", wSifKup))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", Tip_Sif_Art))
        .Parameters.Add(New SqlParameter("@Sif_Art_Gen", Sif_Art_Gen))
        .Parameters.Add(New SqlParameter("@Datum", Datum))
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        dr = .ExecuteReader

        If dr.Read() = True Then 'partner koj treba da se slika postoi vo tabelata
          Rezult = True


          With dr
            If KojaUslCena = "M" Then
              Cena = Konv.ObjVoDec(.Item("MalCena"))
            Else
              Cena = Konv.ObjVoDec(.Item("Cena"))
            End If
            Uces = (Konv.ObjVoDec(.Item("Uces")))
          End With

        Else
          Rezult = False
        End If

        dr.Close()
        ' The return value is set only after the reader is closed.
        Greska = Convert.ToInt32(.Parameters("@Greska").Value)
        If Greska <> 0 Then
          Rezult = False
          Cena = 0
          Uces = 0
        End If

      End With
      Cmd = Nothing

    Catch ex As Exception
      Try
        dr.Close()
      Catch
      End Try
      MsgBox(ex.Message)
    Finally
      NajdiUslCena1 = Rezult
    End Try
  End Function

  ''' <summary>
  ''' Asks SP_Fix_DajRabatOdCenPoPodgr for a Uces value through an output parameter. The value is
  ''' read and True returned only when the return value is 0; otherwise Uces stays 0.
  ''' </summary>
  Public Shared Function ZemiStatickiUsloviOdCenPoPodgr(ByVal wSifArt As String, ByVal wSifKup As String, ByRef Uces As Decimal) As Boolean

    Dim Cmd As SqlCommand, Greska As Integer
    Dim CmdText As String
    Dim Pom As String
    Dim Rezult As Boolean = False
    Uces = 0
    Pom = wSifArt
    Dim SifraKup As String = wSifKup

    Try
      Cmd = New SqlCommand
      CmdText = "SP_Fix_DajRabatOdCenPoPodgr"

      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = CmdText
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@Sifra_Kup", SifraKup))
        .Parameters.Add(New SqlParameter("@Sifra_Art", Pom))

        ' Scale 4 keeps four decimal places in the returned value.
        .Parameters.Add(New SqlParameter("@Uces", SqlDbType.Decimal, 20))
        .Parameters("@Uces").Direction = ParameterDirection.Output
        .Parameters("@Uces").Scale = 4

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        Greska = Convert.ToInt32(.Parameters("@Greska").Value)

        If Greska = 0 Then
            Uces = Konv.ObjVoDec(Cmd.Parameters("@Uces").Value)
            Rezult = True
        End If

      End With
      Cmd = Nothing

    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

    Return Rezult

  End Function

  Public Shared Function ZemiRabatOdCenPoPodgr(ByVal wSifArt As String, ByVal wSifKup As String, ByRef Uces As Decimal, ByVal wSifKupEkup As String) As Boolean

    Dim Cmd As SqlCommand

    Dim Rezult As Boolean = False


    Try
      Cmd = New SqlCommand

      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_DajRabatZaTipKupDelPodg"
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
        .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
        .Parameters.Add(New SqlParameter("@TocnoZaKup", wSifKupEkup))

        .Parameters.Add(New SqlParameter("@Uces", SqlDbType.Decimal, 20))
        .Parameters("@Uces").Direction = ParameterDirection.Output
        .Parameters("@Uces").Scale = 4

        .ExecuteNonQuery()

            Uces = Konv.ObjVoDec(Cmd.Parameters("@Uces").Value)
            Rezult = True

      End With
      Cmd = Nothing

    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

    Return Rezult

  End Function

  Public Shared Function ImaTocniUsloviKomintArt(ByVal wSifArt As String, ByVal wSifKup As String, ByRef Uces As Decimal) As Boolean

    Dim Cmd As SqlCommand, Greska As Integer
    Dim CmdText As String
    Dim Pom As String, Rezult As Boolean = False
    Uces = 0
    Pom = wSifArt
    Dim SifraKup As String = wSifKup

    Dim VlIzl As String, Tip_Sif_Kup As String, Tip_Sif_Art As String
    VlIzl = "I"
    Tip_Sif_Kup = "K"
    Tip_Sif_Art = "A"

    Try
      Cmd = New SqlCommand
      CmdText = "SP_Fix_ImaTocniUsloviKomintArt"

      With Cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = CmdText
        .Connection = cn
        .Parameters.Clear()

        .Parameters.Add(New SqlParameter("@VlIzl", VlIzl))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", Tip_Sif_Kup))
        .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", SifraKup))
        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", Tip_Sif_Art))
        .Parameters.Add(New SqlParameter("@Sif_Art_Gen", Pom))

        .Parameters.Add(New SqlParameter("@Uces", SqlDbType.Decimal, 20))
        .Parameters("@Uces").Direction = ParameterDirection.Output
        .Parameters("@Uces").Scale = 4

        .Parameters.Add(New SqlParameter("@ImaUslovi", SqlDbType.Char, 1))
        .Parameters("@ImaUslovi").Direction = ParameterDirection.Output

        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        Greska = Convert.ToInt32(.Parameters("@Greska").Value)

        If Greska = 0 Then
            Uces = Konv.ObjVoDec(Cmd.Parameters("@Uces").Value)
            If Konv.ObjVoStr(Cmd.Parameters("@ImaUslovi").Value) = "D" Then
              Rezult = True
            Else
              Rezult = False
            End If
        End If

      End With
      Cmd = Nothing

    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

    Return Rezult

  End Function


End Class
