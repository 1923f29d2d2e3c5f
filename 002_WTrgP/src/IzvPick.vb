' Shows modal pick lists over DataSets that the caller has already filled and returns the chosen
' value through a ByRef string. Each routine renames the first table to its pick name and creates
' an IzvPreglPick with that name, a caption and size numbers, placed at (100,100). It sets any
' search or mode properties and passes the data with two callbacks through PostTekRep. Only when
' that table has rows does it call Startuvaj and ShowDialog and copy OdbranaVrednost back;
' otherwise the caller's value is left unchanged.
Imports VB = Microsoft.VisualBasic

Public Class IzvPick


  Public Shared Sub PickListGr(ByVal dsSpremen As DataSet, ByVal wKalBackNaSekoePole As IzvPreglOpstPick.KalBackNaSekoePole, ByVal wKalBackCistoSprovediPress As IzvPreglOpstPick.KalBackCistoSprovediNesto, ByRef wVratiVrednost As String)
    Dim wImeSP As String = "pck_Grupi"
    Dim wImeForma As String = "Grupi"
    Dim RP As IzvPreglPick
    Dim wSQlUslovPoKolVo As String = ""
    Dim wOpisPar As String = ""
    ' Tables(0) must exist, because this line sits outside the Try and a DataSet with no tables
    ' raises an error to the caller; the table name is set to the same name later given to the
    ' constructor.
    dsSpremen.Tables(0).TableName = wImeSP


    RP = New IzvPreglPick(wImeSP, wImeForma, wSQlUslovPoKolVo, wOpisPar, 400, 400)
    RP.StartPosition = FormStartPosition.Manual
    RP.Location = New System.Drawing.Point(100, 100)
    RP.Text = wImeForma

    ' PredPriem is called before PostTekRep only in this routine and in PickListArt.
    RP.PredPriem()
    RP.PostTekRep(dsSpremen, wKalBackNaSekoePole, wKalBackCistoSprovediPress)
    Try
      ' With an empty table no dialog opens and wVratiVrednost keeps whatever the caller passed
      ' in.
      If dsSpremen.Tables(0).Rows.Count > 0 Then
        RP.Startuvaj()
        RP.ShowDialog()
        wVratiVrednost = RP.OdbranaVrednost
      End If
    Catch ex As Exception
      Exit Sub
    End Try


    Exit Sub


  End Sub

  Public Shared Sub PickListArt(ByVal dsSpremen As DataSet, ByVal wKalBackNaSekoePole As IzvPreglOpstPick.KalBackNaSekoePole, ByVal wKalBackCistoSprovediPress As IzvPreglOpstPick.KalBackCistoSprovediNesto, ByRef wVratiVrednost As String)
    Dim wImeSP As String = "pck_Art"
    Dim wImeForma As String = "Artikli"
    Dim RP As IzvPreglPick
    Dim wSQlUslovPoKolVo As String = ""
    Dim wOpisPar As String = ""
    dsSpremen.Tables(0).TableName = wImeSP


    RP = New IzvPreglPick(wImeSP, wImeForma, wSQlUslovPoKolVo, wOpisPar, 400, 400)
    RP.StartPosition = FormStartPosition.Manual
    RP.Location = New System.Drawing.Point(100, 100)
    RP.Text = wImeForma

    RP.PredPriem()
    RP.PostTekRep(dsSpremen, wKalBackNaSekoePole, wKalBackCistoSprovediPress)
    Try
      If dsSpremen.Tables(0).Rows.Count > 0 Then
        RP.Startuvaj()
        RP.ShowDialog()
        wVratiVrednost = RP.OdbranaVrednost
      End If
    Catch ex As Exception
      Exit Sub
    End Try


    Exit Sub


  End Sub

  ''' <summary>
  ''' DaliStilPoSifra chooses the procedure name, the IzvestajTekoven mode and, only in the code
  ''' case, the ImeStil priority search field. Both cases search on Stil, and wOpisPick is passed as
  ''' the constructor's third argument.
  ''' </summary>
  Public Shared Sub PickListStil(ByVal DaliStilPoSifra As Boolean, ByVal dsSpremen As DataSet, ByVal wKalBackNaSekoePole As IzvPreglOpstPick.KalBackNaSekoePole, ByVal wKalBackCistoSprovediPress As IzvPreglOpstPick.KalBackCistoSprovediNesto, ByRef wVratiVrednost As String, ByVal wOpisPick As String)
    Dim wImeSP As String = "pck_stil"
    If DaliStilPoSifra = True Then wImeSP = "pck_stil_sifra"
    Dim wImeForma As String = "Stilovi (KODOVI)"
    Dim RP As IzvPreglPick
    Dim wSQlUslovPoKolVo As String = wOpisPick
    Dim wOpisPar As String = ""
    dsSpremen.Tables(0).TableName = wImeSP


    RP = New IzvPreglPick(wImeSP, wImeForma, wSQlUslovPoKolVo, wOpisPar, 400, 400)
    RP.StartPosition = FormStartPosition.Manual
    RP.Location = New System.Drawing.Point(100, 100)
    RP.Text = wImeForma
    If DaliStilPoSifra = True Then
      RP.IzvestajTekoven = IzvPreglPick.IzvestaiMozni.StilSifra
      RP.ImePolePrebarPrior = "ImeStil"
    Else
      RP.IzvestajTekoven = IzvPreglPick.IzvestaiMozni.StilTXT
    End If
    RP.ImePolePrebar = "Stil"

    RP.PostTekRep(dsSpremen, wKalBackNaSekoePole, wKalBackCistoSprovediPress)
    Try
      If dsSpremen.Tables(0).Rows.Count > 0 Then
        RP.Startuvaj()
        RP.ShowDialog()
        wVratiVrednost = RP.OdbranaVrednost
      End If
    Catch ex As Exception
      Exit Sub
    End Try


    Exit Sub


  End Sub

  ''' <summary>
  ''' The mode is fixed at ArtOdStil, with Sifra_Art as the search field and ImeArt as the priority
  ''' search field; the caller's wOpisPick goes in as the third constructor argument.
  ''' </summary>
  Public Shared Sub PickListArtOdStil(ByVal dsSpremen As DataSet, ByVal wKalBackNaSekoePole As IzvPreglOpstPick.KalBackNaSekoePole, ByVal wKalBackCistoSprovediPress As IzvPreglOpstPick.KalBackCistoSprovediNesto, ByRef wVratiVrednost As String, ByVal wOpisPick As String)
    Dim wImeSP As String = "pck_art_od_stil"
    Dim wImeForma As String = "Artikli so ist stil (KOD)"
    Dim RP As IzvPreglPick
    Dim wSQlUslovPoKolVo As String = wOpisPick
    Dim wOpisPar As String = ""
    dsSpremen.Tables(0).TableName = wImeSP


    RP = New IzvPreglPick(wImeSP, wImeForma, wSQlUslovPoKolVo, wOpisPar, 650, 400)
    RP.StartPosition = FormStartPosition.Manual
    RP.Location = New System.Drawing.Point(100, 100)
    RP.Text = wImeForma
    RP.IzvestajTekoven = IzvPreglPick.IzvestaiMozni.ArtOdStil
    RP.ImePolePrebar = "Sifra_Art"
    RP.ImePolePrebarPrior = "ImeArt"

    RP.PostTekRep(dsSpremen, wKalBackNaSekoePole, wKalBackCistoSprovediPress)
    Try
      If dsSpremen.Tables(0).Rows.Count > 0 Then
        RP.Startuvaj()
        RP.ShowDialog()
        wVratiVrednost = RP.OdbranaVrednost
      End If
    Catch ex As Exception
      Exit Sub
    End Try


    Exit Sub


  End Sub

  ''' <summary>
  ''' This routine searches on ImeKorisnik and is the only one here that sets ImePoleVrati, to
  ''' Broj_Doznaka.
  ''' </summary>
  Public Shared Sub PickListDoznaki(ByVal dsSpremen As DataSet, ByVal wKalBackNaSekoePole As IzvPreglOpstPick.KalBackNaSekoePole, ByVal wKalBackCistoSprovediPress As IzvPreglOpstPick.KalBackCistoSprovediNesto, ByRef wVratiVrednost As String)
    Dim wImeSP As String = "pck_doznaki"
    Dim wImeForma As String = "DOZNAKI"
    Dim RP As IzvPreglPick
    Dim wSQlUslovPoKolVo As String = ""
    Dim wOpisPar As String = ""
    dsSpremen.Tables(0).TableName = wImeSP


    RP = New IzvPreglPick(wImeSP, wImeForma, wSQlUslovPoKolVo, wOpisPar, 700, 400)
    RP.StartPosition = FormStartPosition.Manual
    RP.Location = New System.Drawing.Point(100, 100)
    RP.Text = wImeForma
    RP.IzvestajTekoven = IzvPreglPick.IzvestaiMozni.Doznaki
    RP.ImePolePrebar = "ImeKorisnik"
    RP.ImePoleVrati = "Broj_Doznaka"

    RP.PostTekRep(dsSpremen, wKalBackNaSekoePole, wKalBackCistoSprovediPress)
    Try
      If dsSpremen.Tables(0).Rows.Count > 0 Then
        RP.Startuvaj()
        RP.ShowDialog()
        wVratiVrednost = RP.OdbranaVrednost
      End If
    Catch ex As Exception
      Exit Sub
    End Try


    Exit Sub


  End Sub

End Class
