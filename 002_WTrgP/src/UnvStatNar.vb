' Converts order status codes between the one-letter strings N, P, F, Z and X and the StatusiNar
' enum, validates codes, looks up their display text, and steps a code forward or back along N, P,
' F, Z. It also writes a status or a DokrID for an order through stored procedures on the shared
' connection cn. Blank or whitespace-only input counts as N in the lookups, but the step functions
' accept only an exact empty string.
Option Strict On
Option Explicit On 
Imports System.Data
Imports System.Data.SqlClient


Public Class UnvStatNar

  Enum StatusiNar
    Nejasen
    Podgotovka
    Ispecaten
    Fakturiran
    Zatvoren
    Otkazan
  End Enum
  ''' <summary>
  ''' Any code outside the five letters gives Nejasen, and whitespace-only input such as "  " gives
  ''' Podgotovka because of the Trim test.
  ''' </summary>
  Public Shared Function StatNarPrecizen(ByVal wStatNar As String) As StatusiNar
    If wStatNar = "N" Or wStatNar.Trim = "" Then
      Return StatusiNar.Podgotovka
    ElseIf wStatNar = "P" Then
      Return StatusiNar.Ispecaten
    ElseIf wStatNar = "F" Then
      Return StatusiNar.Fakturiran
    ElseIf wStatNar = "Z" Then
      Return StatusiNar.Zatvoren
    ElseIf wStatNar = "X" Then
      Return StatusiNar.Otkazan
    Else
      Return StatusiNar.Nejasen
    End If
  End Function

  ''' <summary>
  ''' Reverses StatNarPrecizen for the five known values, and Nejasen yields "?", the OznNejasno
  ''' marker, so a blank code round-trips to "N".
  ''' </summary>
  Public Shared Function StatNarStr(ByVal wStatNar As StatusiNar) As String
    If wStatNar = StatusiNar.Podgotovka Then
      Return "N"
    ElseIf wStatNar = StatusiNar.Ispecaten Then
      Return "P"
    ElseIf wStatNar = StatusiNar.Fakturiran Then
      Return "F"
    ElseIf wStatNar = StatusiNar.Zatvoren Then
      Return "Z"
    ElseIf wStatNar = StatusiNar.Otkazan Then
      Return "X"
    Else
      Return "?"
    End If
  End Function
  Public Shared ReadOnly Property OznNejasno() As String
    Get
      Return "?"
    End Get
  End Property

  ''' <summary>
  ''' Accepts exactly the codes for which StatNarPrecizen does not return Nejasen.
  ''' </summary>
  Public Shared Function DozvolenStatusE(ByVal wStatNar As String) As Boolean
    If wStatNar = "N" Or wStatNar.Trim = "" Then
      Return True
    ElseIf wStatNar = "P" Then
      Return True
    ElseIf wStatNar = "F" Then
      Return True
    ElseIf wStatNar = "Z" Then
      Return True
    ElseIf wStatNar = "X" Then
      Return True
    End If
    Return False
  End Function
  ''' <summary>
  ''' Each known code has a fixed resource key passed to resTek.GetStrRob, and unknown codes return
  ''' "?" without a lookup.
  ''' </summary>
  Public Shared Function ImeStatNar(ByVal wStatNar As String) As String
    If wStatNar = "N" Or wStatNar.Trim = "" Then
      Return resTek.GetStrRob("vo-podgot")
    ElseIf wStatNar = "P" Then
      Return resTek.GetStrRob("skr-ispec")
    ElseIf wStatNar = "F" Then
      Return resTek.GetStrRob("skr-fakt")
    ElseIf wStatNar = "Z" Then
      Return resTek.GetStrRob("skr-zatv")
    ElseIf wStatNar = "X" Then
      Return resTek.GetStrRob("skr-otkaz")
    Else
      Return OznNejasno
    End If
  End Function
  ''' <summary>
  ''' Advances one step: N or "" to P, P to F, F to Z, while Z and X return themselves. Here " " is
  ''' not treated as N and gives "?".
  ''' </summary>
  Public Shared Function NaredenStatNar(ByVal wStatNar As String) As String
    If wStatNar = "N" Or wStatNar = "" Then
      Return "P"
    ElseIf wStatNar = "P" Then
      Return "F"
    ElseIf wStatNar = "F" Then
      Return "Z"
    ElseIf wStatNar = "Z" Then
      Return "Z"
    ElseIf wStatNar = "X" Then
      Return "X"
    Else
      Return OznNejasno
    End If
  End Function

  ''' <summary>
  ''' Steps back Z to F, F to P, P to N and X to N, and N or "" is returned unchanged, so "" stays
  ''' "" rather than becoming "N".
  ''' </summary>
  Public Shared Function PrethodenStatNar(ByVal wStatNar As String) As String
    If wStatNar = "N" Or wStatNar = "" Then
      Return wStatNar
    ElseIf wStatNar = "P" Then
      Return "N"
    ElseIf wStatNar = "F" Then
      Return "P"
    ElseIf wStatNar = "Z" Then
      Return "F"
    ElseIf wStatNar = "X" Then
      Return "N"
    Else
      Return OznNejasno
    End If
  End Function

  Public Shared Function PostaviStatNar(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrNar As String, ByVal wStatNar As String) As Boolean
    Dim lDobro As Boolean = False
    Dim cmd As New SqlClient.SqlCommand
    Dim SprocName As String = "SP_PostaviStatNar"
    Try
      With cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = SprocName
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrNar))
        .Parameters.Add(New SqlClient.SqlParameter("@Stat_Nar", wStatNar))
        .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          lDobro = True
        Else
          lDobro = False
        End If

      End With
    Catch ex As Exception
      ' Exceptions are shown to the user and yield False, the same result as a nonzero return
      ' code.
      MsgBox(ex.Message)
      lDobro = False
    End Try

    Return lDobro

  End Function

  ''' <summary>
  ''' Follows the same pattern as PostaviStatNar, storing an integer DokrID against the order via
  ''' SP_PostaviDokrIDNar.
  ''' </summary>
  Public Shared Function PostaviDokrIDNar(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrNar As String, ByVal wDokrId As Integer) As Boolean
    Dim lDobro As Boolean = False
    Dim cmd As New SqlClient.SqlCommand
    Dim SprocName As String = "SP_PostaviDokrIDNar"
    Try
      With cmd
        .CommandType = CommandType.StoredProcedure
        .CommandText = SprocName
        .Connection = cn

        .Parameters.Clear()
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrNar))
        .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))

        .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

        .ExecuteNonQuery()

        If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
          lDobro = True
        Else
          lDobro = False
        End If

      End With
    Catch ex As Exception
      MsgBox(ex.Message)
      lDobro = False
    End Try

    Return lDobro

  End Function

End Class
