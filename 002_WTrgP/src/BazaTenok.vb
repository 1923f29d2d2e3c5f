' Runs SQL Server stored procedures for several small lookups and saves: a margin for a price, a
' document mapping configuration, links between credit transactions, a per-user view setting, and
' a list of financial key items for one GstID. Most methods use the shared connection cn, which
' must already be open. The credit-link save and delete methods instead fill a command supplied by
' the caller. Failures are caught and either shown in a message box or returned as text through a
' ByRef argument, with a Boolean or neutral value as the result. The financial key delete and save
' methods take a transaction, so a caller can delete and then re-save the items as one unit.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Public Class BazaTenokParticMarza

  ''' <summary>
  ''' Passes the price to SP_DajIzn_MarzaZaCena and reads the margin from its output parameter. On
  ''' any exception the error is shown and 0 is returned, so a caller cannot tell a failure from a
  ''' real zero margin.
  ''' </summary>
  Public Shared Function DajMarza(ByVal wCena As Decimal) As Decimal
    Dim SqlCmd As SqlClient.SqlCommand
    Dim CmdTekst As String
    Dim pRez As Boolean
    Dim wMarza As Decimal = 0

    SqlCmd = New SqlClient.SqlCommand
    CmdTekst = "SP_DajIzn_MarzaZaCena"

    Try
      With SqlCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = CmdTekst
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Cena", wCena))
        .Parameters.Add(New SqlParameter("@Izn_Marza", SqlDbType.Decimal))
        .Parameters("@Izn_Marza").Direction = ParameterDirection.Output
        ' Scale 4 means the margin comes back rounded to four decimal places.
        .Parameters("@Izn_Marza").Scale = 4

        .ExecuteNonQuery()

        wMarza = Konv.ObjVoDec(SqlCmd.Parameters("@Izn_Marza").Value)
      End With
    Catch ex As Exception
      pRez = False
      MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
    End Try
    Return wMarza
  End Function

  '-- Procedura za utvrduvanje na minimalna referentna cena
  '-- Vo promenetata wRefCena od povik mora da bide zadadena veli~inata na popustot
  '-- vo ovoj slu~aj marzata
  '-- Vo wRefCena se vra}a najniskata referentna cena
  Public Shared Sub ReferentnaCenaOdredi(ByVal wSpeCena As Decimal, ByVal wMalCena As Decimal, ByRef wRefCena As Decimal)

    ' On entry wRefCena holds the starting value, and it is lowered only by a positive special
    ' price below it. For example, wRefCena 10 and wSpeCena 8 give 8, while wSpeCena 0 or 12
    ' leaves 10. When TekParam.AptFondIntegr is off, this lowering also requires wMalCena to equal
    ' 2.
    If TekParam.AptFondIntegr Then
      '-- APT integrirana so fond
      If wSpeCena > 0 Then
        If wSpeCena < wRefCena Then
          wRefCena = wSpeCena
        End If
      End If
    Else
      '-- Ne e APT integrirana so fond
      If wMalCena = 2 Then
        If wSpeCena > 0 Then
          If wSpeCena < wRefCena Then
            wRefCena = wSpeCena
          End If
        End If
      End If
    End If
  End Sub

End Class

Public Class BazaTenokMapSwap
  ''' <summary>
  ''' ImaPodatok says whether the three map codes were filled. When it is False, the map fields keep
  ''' whatever the caller's variable already held, because they are not reset.
  ''' </summary>
  Public Structure SwapStru
    Public ImaPodatok As Boolean
    Public Map_Sifra_Oe As Integer
    Public Map_Sifra_Dok As Integer
    Public Map_Upl_Dok As Integer
  End Structure

  ''' <summary>
  ''' A True result only means the procedure ran without an exception. Whether a mapping exists must
  ''' be read from wSwapStru.ImaPodatok.
  ''' </summary>
  Public Shared Function DajMapSwap(ByVal wSifOe As String, ByVal wSifDok As String, ByRef wSwapStru As SwapStru) As Boolean
    Dim SelCom As SqlClient.SqlCommand
    Dim RezBulit As Boolean
    SelCom = New SqlClient.SqlCommand
    RezBulit = False

    Try
      With SelCom
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_Daj_KonfMapSwap"

        .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
        .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifDok))
        .Parameters.Add(New SqlParameter("@ImaZapis", SqlDbType.Char, 1))
        .Parameters("@ImaZapis").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlParameter("@Map_Sifra_Oe", SqlDbType.SmallInt))
        .Parameters("@Map_Sifra_Oe").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlParameter("@Map_Sifra_Dok", SqlDbType.SmallInt))
        .Parameters("@Map_Sifra_Dok").Direction = ParameterDirection.Output
        .Parameters.Add(New SqlParameter("@Map_Upl_Dok", SqlDbType.SmallInt))
        .Parameters("@Map_Upl_Dok").Direction = ParameterDirection.Output
        .ExecuteNonQuery()
        ' The procedure signals a found record with the one-character flag "D". Any other value,
        ' including an empty one, counts as no record.
        If Konv.ObjVoStr(.Parameters("@ImaZapis").Value) = "D" Then
          wSwapStru.ImaPodatok = True
          wSwapStru.Map_Sifra_Oe = Konv.ObjVoInt(.Parameters("@Map_Sifra_Oe").Value)
          wSwapStru.Map_Sifra_Dok = Konv.ObjVoInt(.Parameters("@Map_Sifra_Dok").Value)
          wSwapStru.Map_Upl_Dok = Konv.ObjVoInt(.Parameters("@Map_Upl_Dok").Value)
        Else
          wSwapStru.ImaPodatok = False
        End If
        RezBulit = True
      End With
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
    Return RezBulit
  End Function
End Class

Public Class BazaTenokKreditVrskaZatv
  ''' <summary>
  ''' Holds one linked transaction, filled from the "_2" columns when links of a first transaction
  ''' are read.
  ''' </summary>
  Public Structure KreditVrskaZatv
    Public Sifra_Oe As Integer
    Public Broj_Kredit As Integer
    Public Rbr_KreditTrans As Integer
    Public Iznos As Decimal
    Public Datum_Zatv As Date
  End Structure

  Public Shared Function ZacuvajKreditVrskaZatv(ByVal selCmd As SqlClient.SqlCommand, _
                                              ByVal wSifOe1 As Integer, ByVal wBrojKredit1 As Integer, ByVal wRbrKredit1 As Integer, _
                                              ByVal wSifOe2 As Integer, ByVal wBrojKredit2 As Integer, ByVal wRbrKredit2 As Integer, _
                                              ByVal wIznos As Decimal, _
                                              ByVal wDatum_Zatv As Date, _
                                              ByRef GreskaTekst As String) As Boolean
    Dim Rezultat As Boolean = False
    Try
      With selCmd
        .CommandText = "SP_ZacuvajKreditVrskaZatv"
        .Parameters.Clear()
        Klucevi1(selCmd, wSifOe1, wBrojKredit1, wRbrKredit1)
        Klucevi2(selCmd, wSifOe2, wBrojKredit2, wRbrKredit2)
        .Parameters.Add(New SqlParameter("@Iznos", wIznos))
        .Parameters.Add(New SqlParameter("@Datum_Zatv", wDatum_Zatv))
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        .ExecuteNonQuery()
        Rezultat = True
      End With
    Catch ex As Exception
      ' GreskaTekst is assigned only on failure, so on success it keeps the caller's value.
      GreskaTekst = ex.Message
    End Try
    Return Rezultat
  End Function

  ''' <summary>
  ''' Removes the links stored for the first transaction key. It has the same preconditions on
  ''' selCmd and the same error handling as the save method.
  ''' </summary>
  Public Shared Function BrisiKreditVrskaZatv(ByVal selCmd As SqlClient.SqlCommand, _
                                              ByVal wSifOe1 As Integer, ByVal wBrojKredit1 As Integer, ByVal wRbrKredit1 As Integer, _
                                              ByRef GreskaTekst As String) As Boolean
    Dim Rezultat As Boolean = False
    Try
      With selCmd
        .CommandText = "SP_BrisiKreditVrskaZatv"
        .Parameters.Clear()
        Klucevi1(selCmd, wSifOe1, wBrojKredit1, wRbrKredit1)
        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        .ExecuteNonQuery()
        Rezultat = True
      End With

    Catch ex As Exception
      GreskaTekst = ex.Message
    End Try
    Return Rezultat
  End Function


  ''' <summary>
  ''' Reads every link of the first transaction key on the given connection into acVrski. The array
  ''' grows in blocks of 100 and is trimmed to the row count at the end. With 150 rows, Max reaches
  ''' 101 and the upper bound grows to 200, then the array is trimmed to bound 149, which is 150
  ''' elements.
  ''' </summary>
  Public Shared Function PodigniKreditVrskaZatv(ByVal cnTek As System.Data.SqlClient.SqlConnection, _
                                               ByVal wSifOe1 As Integer, ByVal wBrojKredit1 As Integer, ByVal wRbrKredit1 As Integer, _
                                               ByRef GreskaTekst As String, _
                                               ByRef acVrski() As KreditVrskaZatv) As Boolean

    Dim cmdRead As New SqlClient.SqlCommand
    Dim rsRead As SqlClient.SqlDataReader
    Dim Rezultat As Boolean = False
    Dim Max, TekMax, i As Integer

    Max = -1
    TekMax = 100
    ' The starting capacity is 101 elements, indexes 0 to 100.
    ReDim acVrski(TekMax)
    Try
      With cmdRead
        .Connection = cnTek
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_PodigniKreditVrskaZatv"
        .Parameters.Clear()
        Klucevi1(cmdRead, wSifOe1, wBrojKredit1, wRbrKredit1)
      End With
      rsRead = cmdRead.ExecuteReader()

      While rsRead.Read()
        Max = Max + 1
        If Max > TekMax Then
          TekMax = TekMax + 100
          ReDim Preserve acVrski(TekMax)
        End If
        i = Max

        acVrski(i).Sifra_Oe = Konv.ObjVoInt(rsRead("Sifra_Oe_2"))
        acVrski(i).Broj_Kredit = Konv.ObjVoInt(rsRead("Broj_Kredit_2"))
        acVrski(i).Rbr_KreditTrans = Konv.ObjVoInt(rsRead("Rbr_KreditTrans2"))
        acVrski(i).Iznos = Konv.ObjVoDec(rsRead("Iznos"))
        acVrski(i).Datum_Zatv = Konv.ObjVoDate(rsRead("Datum_Zatv"))

      End While
      rsRead.Close()
      ' With no rows Max stays -1, so acVrski becomes an empty array rather than Nothing.
      ReDim Preserve acVrski(Max)
      Rezultat = True
    Catch ex As Exception
      MsgBox(ex.Message)
      ' The close is wrapped again because rsRead was never assigned if ExecuteReader failed.
      Try
        rsRead.Close()
      Catch ex1 As Exception
      End Try
    End Try
    Return Rezultat
  End Function


  ''' <summary>
  ''' Appends the "_1" key parameters without clearing, so every caller clears Parameters first.
  ''' Klucevi2 is then added after it for the save call.
  ''' </summary>
  Private Shared Sub Klucevi1(ByVal sqlCom As SqlClient.SqlCommand, ByVal wSifOe1 As Integer, ByVal wBrojKredit1 As Integer, ByVal wRbrKredit1 As Integer)
    With sqlCom
      .Parameters.Add(New SqlParameter("@Sifra_Oe_1", wSifOe1))
      .Parameters.Add(New SqlParameter("@Broj_Kredit_1", wBrojKredit1))
      .Parameters.Add(New SqlParameter("@Rbr_KreditTrans_1", wRbrKredit1))
    End With
  End Sub

  Private Shared Sub Klucevi2(ByVal sqlCom As SqlClient.SqlCommand, ByVal wSifOe2 As Integer, ByVal wBrojKredit2 As Integer, ByVal wRbrKredit2 As Integer)
    With sqlCom
      .Parameters.Add(New SqlParameter("@Sifra_Oe_2", wSifOe2))
      .Parameters.Add(New SqlParameter("@Broj_Kredit_2", wBrojKredit2))
      .Parameters.Add(New SqlParameter("@Rbr_KreditTrans_2", wRbrKredit2))
    End With
  End Sub
End Class

Public Class BazaTenokKonfPregled

  ''' <summary>
  ''' Returns "" at once unless TekParam.KonfPregled is "D". Otherwise it asks the procedure for a
  ''' one-character code for the operation and the current user ImeNaUserot, trimmed of padding.
  ''' Exceptions are swallowed silently, so a failure also returns "".
  ''' </summary>
  Public Shared Function KadeDefPregl(ByVal wOperacija As String) As String
    Dim SqlCmd As SqlClient.SqlCommand
    Dim CmdTekst As String
    Dim pRez As Boolean
    Dim wKadeDefPregl As String = ""

    If TekParam.KonfPregled <> "D" Then
      Return ""
    End If

    SqlCmd = New SqlClient.SqlCommand
    CmdTekst = "SP_Daj_KadeDefPregl"

    Try
      With SqlCmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = CmdTekst
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Operacija", wOperacija))
        .Parameters.Add(New SqlParameter("@Sifra_Oper", ImeNaUserot))
        .Parameters.Add(New SqlParameter("@KadeDefPregl", SqlDbType.Char, 1))
        .Parameters("@KadeDefPregl").Direction = ParameterDirection.Output

        .ExecuteNonQuery()

        wKadeDefPregl = Konv.ObjVoStr(SqlCmd.Parameters("@KadeDefPregl").Value).Trim
        pRez = True
      End With
    Catch ex As Exception
      pRez = False
    End Try
    Return wKadeDefPregl
  End Function

  '-- Procedura za utvrduvanje na minimalna referentna cena
  '-- Vo promenetata wRefCena od povik mora da bide zadadena veli~inata na popustot
  '-- vo ovoj slu~aj marzata
  '-- Vo wRefCena se vra}a najniskata referentna cena
  Public Shared Sub ReferentnaCenaOdredi(ByVal wSpeCena As Decimal, ByVal wMalCena As Decimal, ByRef wRefCena As Decimal)

    ' Applies the same lowering rule as the method of this name in BazaTenokParticMarza. A
    ' positive special price below wRefCena replaces it, and without fund integration only when
    ' wMalCena equals 2.
    If TekParam.AptFondIntegr Then
      '-- APT integrirana so fond
      If wSpeCena > 0 Then
        If wSpeCena < wRefCena Then
          wRefCena = wSpeCena
        End If
      End If
    Else
      '-- Ne e APT integrirana so fond
      If wMalCena = 2 Then
        If wSpeCena > 0 Then
          If wSpeCena < wRefCena Then
            wRefCena = wSpeCena
          End If
        End If
      End If
    End If
  End Sub

End Class

Public Class BazaTenokGstFinKluc
  ''' <summary>
  ''' On save, a zero Sifra_Kluc is sent as NULL and a zero Sifra_Kl_Sleden is not sent at all, so
  ''' zero means "none" for both.
  ''' </summary>
  Public Structure GstFinKlucSta
    Public RbrStavka As Integer
    Public Sifra_Kluc As Integer
    Public Iznos As Decimal
    Public Tip_Podatok As String
    Public Sifra_Podatok As String 'Broj podatok ili avansid
    Public ProcentKluc As Decimal
    Public ZabelKluc As String
    Public Sifra_Kl_Sleden As Integer
    Public Iskluci As String
  End Structure

  ''' <summary>
  ''' Reads every item stored for wGstID into Stavki, growing the array by one element per row.
  ''' Returns False and shows the error if the read fails.
  ''' </summary>
  Public Shared Function PodigniFinKluc(ByVal wGstID As Integer, ByRef Stavki() As GstFinKlucSta) As Boolean
    Dim cmdSel As New SqlCommand
    Dim rstRead As SqlDataReader
    Dim wMax, i As Integer
    Dim wRez As Boolean = False


    Try
      With cmdSel
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_PodigniGstFinKluc"
        .Parameters.Add(New SqlParameter("@GstID", wGstID))
        rstRead = .ExecuteReader()
      End With
      wMax = -1
      ' ReDim to -1 starts Stavki as an empty array, so callers get a zero-length array rather
      ' than Nothing when there are no rows.
      ReDim Stavki(wMax)
      While rstRead.Read()
        wMax = wMax + 1
        ReDim Preserve Stavki(wMax)
        i = wMax
        Stavki(i).RbrStavka = Konv.ObjVoInt(rstRead("RbrStavka"))
        Stavki(i).Sifra_Kluc = Konv.ObjVoInt(rstRead("Sifra_Kluc"))
        Stavki(i).Iznos = Konv.ObjVoDec(rstRead("Iznos"))
        Stavki(i).Tip_Podatok = Konv.ObjVoStr(rstRead("Tip_Podatok"))
        Stavki(i).Sifra_Podatok = Konv.ObjVoStr(rstRead("Sifra_Podatok")).Trim
        Stavki(i).ProcentKluc = Konv.ObjVoDec(rstRead("ProcentKluc"))
        Stavki(i).ZabelKluc = Konv.ObjVoStr(rstRead("ZabelKluc")).Trim
        Stavki(i).Sifra_Kl_Sleden = Konv.ObjVoInt(rstRead("Sifra_Kl_Sleden"))
        Stavki(i).Iskluci = Konv.ObjVoStr(rstRead("Iskluci")).Trim
      End While
      rstRead.Close()
      wRez = True
    Catch ex As Exception
      ' The close is guarded because rstRead is unassigned if ExecuteReader threw.
      Try
        rstRead.Close()
      Catch ex1 As Exception
      End Try
      MsgBox(ex.Message)
    End Try
    Return wRez
  End Function

  ''' <summary>
  ''' Deletes all items of wGstID inside MojaTrans, which must belong to cn. Errors come back in
  ''' wPoraka with False, leaving the commit or rollback to the caller.
  ''' </summary>
  Public Shared Function BrisiFinKlucStavki(ByVal wGstID As Integer, ByVal MojaTrans As SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
    Dim selCmd As New SqlCommand
    Dim wRez As Boolean = False
    Try
      With selCmd
        .Connection = cn
        .Transaction = MojaTrans
        .CommandType = CommandType.StoredProcedure
        .CommandText = "sp_BrisiGstFinKluc"
        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@GstID", wGstID))
        .ExecuteNonQuery()
        wRez = True
      End With
    Catch ex As Exception
      wPoraka = ex.Message
    End Try
    Return wRez
  End Function

  ''' <summary>
  ''' Calls sp_ZacuvajGstFinKluc once per item, reusing one command and rebuilding its parameters
  ''' each time. The first failure stops the loop, so items already sent stay pending in MojaTrans
  ''' until the caller rolls back or commits.
  ''' </summary>
  Public Shared Function ZacuvajStaFinKlucStavki(ByVal wGstID As Integer, _
                                                ByVal Stavki() As GstFinKlucSta, _
                                                ByVal MojaTrans As SqlClient.SqlTransaction, _
                                                ByRef wPoraka As String) As Boolean

    Dim i As Integer
    Dim selCmd As New SqlCommand
    Dim wRez As Boolean = False

    ' Nothing counts as success. An empty array gives UBound -1, so the loop body is skipped and
    ' the method also returns True.
    If Stavki Is Nothing Then Return True

    Try

      For i = 0 To UBound(Stavki)
        With selCmd
          .Connection = cn
          .Transaction = MojaTrans
          .CommandType = CommandType.StoredProcedure
          .CommandText = "sp_ZacuvajGstFinKluc"
          .Parameters.Clear()
          .Parameters.Add(New SqlParameter("@GstID", wGstID))
          .Parameters.Add(New SqlParameter("@RbrStavka", Stavki(i).RbrStavka))
          ' A key of 0 is stored as NULL instead of the number 0.
          If Stavki(i).Sifra_Kluc <> 0 Then
            .Parameters.Add(New SqlParameter("@Sifra_Kluc", Stavki(i).Sifra_Kluc))
          Else
            .Parameters.Add(New SqlParameter("@Sifra_Kluc", System.DBNull.Value))
          End If
          .Parameters.Add(New SqlParameter("@Iznos", Stavki(i).Iznos))
          .Parameters.Add(New SqlParameter("@Tip_Podatok", Stavki(i).Tip_Podatok))
          .Parameters.Add(New SqlParameter("@Sifra_Podatok", Stavki(i).Sifra_Podatok))
          .Parameters.Add(New SqlParameter("@ProcentKluc", Stavki(i).ProcentKluc))
          .Parameters.Add(New SqlParameter("@ZabelKluc", Stavki(i).ZabelKluc))
          ' A zero follow-on key leaves the parameter out entirely rather than sending NULL.
          If Stavki(i).Sifra_Kl_Sleden <> 0 Then
            .Parameters.Add(New SqlParameter("@Sifra_Kl_Sleden", Stavki(i).Sifra_Kl_Sleden))
          End If
          .Parameters.Add(New SqlParameter("@Iskluci", Stavki(i).Iskluci))
          .ExecuteNonQuery()
        End With
      Next i
      wRez = True
    Catch ex As Exception
      wPoraka = ex.Message
    End Try
    Return wRez
  End Function

End Class
