' Two record classes built on BazaOpstObj load and save their data through stored procedures:
' BazaCekovi holds the list of cheques entered for one account on one entry date, and BazaCBroevi
' holds one code-table row with two names and two decimal rates. Each class supplies the base
' class with its key reset and storage (KlucReset, SmestiKluc), command parameters for load,
' insert, edit and delete, row reading (Smesti) and a completeness check (VoRed). Setters that
' change data call ObrabCepnat(True), and in BazaCekovi setting the date or changing the account
' reloads the cheques once the account is filled. The cheque rows live in an array that
' PodigniDodatno fills from a reader and the Dodatno methods write back, one stored-procedure call
' per row.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

''' <summary>
''' The key is the entry date plus the account in bNaSmetka; the cheques themselves are kept in
''' bStavki rather than in header fields.
''' </summary>
Public Class BazaCekovi
   Inherits BazaOpstObj

   'Properties
   Private bDatum_Vnes As Date
   ''' <summary>
   ''' Date used by ParamPodigni when a load is started from outside through Podigni, as opposed to
   ''' a reload the object starts itself.
   ''' </summary>
   Private pDatum_Vnes As Date
   Private bNaSmetka As String
   ''' <summary>
   ''' Zero-based cheque rows; an empty list is a zero-length array made by ReDim bStavki(-1), not
   ''' Nothing.
   ''' </summary>
   Private bStavki() As StCekovi

   Public Event DodeliOdObj()
   Public Event SmenetBroj()

   Public Structure StCekovi
      Dim Iznos As Decimal
      Dim Dat_Dosp As Date
      Dim Br_Cek As String
      Dim Br_Tekovna As String
      Dim Sifra_Ban As String
      Dim ImeBanka As String
      Dim Opis As String
   End Structure

#Region "Override na metodi"
   Public Overrides Function InternoIme() As String
      Return "Cekovi"
   End Function
   Protected Overrides Sub KlucReset()
      ' A reset key always starts at today's date with no account, so KompletenKluc reports False
      ' until an account is set.
      bDatum_Vnes = Today
      bNaSmetka = ""
   End Sub
   ''' <summary>
   ''' Sifra is not used; the account is read back from KojaSmetka, which returns bNaSmetka, so only
   ''' the date changes.
   ''' </summary>
   Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
      bDatum_Vnes = Today
      bNaSmetka = Me.KojaSmetka
   End Sub
   Public Overrides Sub DrugoReset()
      ReDim bStavki(-1)

      'poraka od dodeliodobj da ja raspredeli rabotata 
      RaiseEvent DodeliOdObj()
   End Sub
   Protected Overrides Sub DodatnoRaise()
      RaiseEvent DodeliOdObj()
   End Sub
   Public Sub ForsCepnat()
      ObrabCepnat(True)
   End Sub

   ''' <summary>
   ''' New, edit and delete all send SP_ZacuvajNisto with no parameters; the cheque rows are written
   ''' only by DodatnoNov, DodatnoIzm and DodatnoBrisi.
   ''' </summary>
   Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
      With MojCmd
         .CommandText = "SP_ZacuvajNisto"
         ParamOpst(MojCmd)
      End With
   End Sub
   Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
      With MojCmd
         .CommandText = "SP_ZacuvajNisto"
         ParamOpst(MojCmd)
      End With
   End Sub
   Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
      With MojCmd
         .CommandText = "SP_ZacuvajNisto"
         ParamOpst(MojCmd)
      End With
   End Sub
   Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
      'This sub is called from ParamNov, ParamIzm and ParamBrisi
      MojCmd.Parameters.Clear()
   End Sub

   Public Overrides Function VoRed( _
         ByRef NasaGreska As Greski, _
         ByVal cnTek As SqlConnection) As Boolean
      Dim wGreska As String
      Dim wP1, wP2 As String

      wP1 = resTek.GetStrRob("nevneseno")
      wP2 = resTek.GetStrRob("pole")

      wGreska = ""

      'Pregled na sostojbata dali uberi kompletno,
      If eSostojba = SostDataObj.Nedefiniran Then
         NasaGreska.Poraka = "Nedefiniran"
         Return False
      End If

      ' The date always holds a value, so the account is the only key part checked here; the
      ' message joins two resource strings with the field name.
      If bNaSmetka = "" Then wGreska = resTek.GetStrRob("nasmetka")

      If wGreska <> "" Then
         NasaGreska.Poraka = wP1 & wP2 & wGreska
         Return False
      End If

      'sostojbata dali uberi kompletno, vo ProcInit
      Return True
   End Function
   ''' <summary>
   ''' Only the account is read from the row; any exception is shown in a message box and not passed
   ''' on, leaving the other fields unchanged.
   ''' </summary>
   Protected Overrides Sub Smesti( _
         ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

      ' bNaSmetka[9]
      Try
         bNaSmetka = Konv.ObjVoStr(sqlRead("KojaSmetka")).Trim

      Catch ex As Exception
         MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
      End Try
   End Sub
   ''' <summary>
   ''' Runs its own reader on cnTek with the same two key parameters as ParamPodigni, reading the
   ''' date from bDatum_Vnes.
   ''' </summary>
   Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
      Dim wCmd As New SqlCommand
      Dim sqlRead As SqlDataReader
      Dim ns, ni As Integer
      Dim NovaDim As Integer

      ns = -1
      ' Capacity starts at 21 slots (index 0 to 20) and grows by 100 at a time; with 25 rows, ns
      ' reaches 21, NovaDim becomes 120, and the final trim leaves indexes 0 to 24.
      NovaDim = 20
      ReDim bStavki(NovaDim)

      With wCmd
         .Connection = cnTek
         .CommandType = CommandType.StoredProcedure

         .CommandText = "sp_PodigniCekovi"
         .Parameters.Clear()
         .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes", bDatum_Vnes))
         .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", bNaSmetka))
      End With

      sqlRead = wCmd.ExecuteReader

      Try
      While (sqlRead.Read)
         ns = ns + 1

         If ns > NovaDim Then
            NovaDim += 100
            ReDim Preserve bStavki(NovaDim)
         End If
         ni = ns

         'vo sledniov red da se prepolnuva nizata so ednata stavka 
         'od reader-ot.
         bStavki(ni).Br_Cek = Convert.ToString(sqlRead("Br_Cek"))
         bStavki(ni).Br_Tekovna = Convert.ToString(sqlRead("Br_Tekovna"))
         bStavki(ni).Dat_Dosp = Convert.ToDateTime(sqlRead("Dat_Dosp"))
         bStavki(ni).Iznos = Convert.ToDecimal(sqlRead("Iznos"))
         bStavki(ni).Sifra_Ban = Convert.ToString(sqlRead("Sifra_Ban"))
         bStavki(ni).ImeBanka = Convert.ToString(sqlRead("ImeBanka"))
         bStavki(ni).Opis = Convert.ToString(sqlRead("Opis"))
      End While
      Finally
         ' The reader is closed even if a column is missing or a conversion throws, so the
         ' connection is free for the next command.
         sqlRead.Close()
      End Try

      ' Cuts the array to the rows actually read; with no rows ns is still -1, giving a
      ' zero-length array.
      ReDim Preserve bStavki(ns)
   End Sub
   Protected Overrides Sub ParamPodigni( _
         ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
      With MojCmd
         .CommandText = "sp_PodigniCekovi"
         .Parameters.Clear()

         ' True means the object reloads itself after a property change and uses bDatum_Vnes;
         ' False uses pDatum_Vnes as set by the public Podigni overload.
         If SebePodigni Then
            .Parameters.Add(New SqlClient.SqlParameter( _
                "@Datum_Vnes", bDatum_Vnes))
         Else
            .Parameters.Add(New SqlClient.SqlParameter( _
                "@Datum_Vnes", pDatum_Vnes))
         End If

         .Parameters.Add(New SqlClient.SqlParameter( _
             "@KojaSmetka", KojaSmetka))
      End With
   End Sub
   Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
      Return DodatnoNovIzm(MojCmd)
   End Function
   ''' <summary>
   ''' An edit first deletes every cheque for the key and inserts only if sp_BrisiCekovi returned 0;
   ''' a failed delete returns False and leaves the stored rows untouched.
   ''' </summary>
   Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
      If Me.DodBrs(MojCmd) Then
         If Not DodatnoNovIzm(MojCmd) Then
            Return False
         End If
      Else
         Return False
      End If

      Return True
   End Function
   Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

      Return Me.CistoDodatnoNov(MojCmd)

   End Function
   Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

      Return Me.DodBrs(MojCmd)

   End Function

   'Pomosni za stavki
   Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
      Dim i As Integer
      With MojCmd

         For i = 0 To UBound(bStavki)
            If bStavki(i).Br_Cek <> "" Then
               .CommandText = "sp_ZacuvajCekovi"
               .Parameters.Clear()
               .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes", bDatum_Vnes))
               .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", bNaSmetka))
               .Parameters.Add(New SqlClient.SqlParameter("@Iznos", Konv.ObjVoDec(bStavki(i).Iznos)))
               .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dosp", Konv.ObjVoDate(bStavki(i).Dat_Dosp)))
               .Parameters.Add(New SqlClient.SqlParameter("@Br_Cek", bStavki(i).Br_Cek))
               .Parameters.Add(New SqlClient.SqlParameter("@Br_Tekovna", bStavki(i).Br_Tekovna))
               .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban", bStavki(i).Sifra_Ban))
               .Parameters.Add(New SqlClient.SqlParameter("@Opis", bStavki(i).Opis))

               .ExecuteNonQuery()
            End If
         Next
      End With
      Return True

   End Function
   ''' <summary>
   ''' Returns True only when the procedure's return value is 0; a non-zero value, or an exception
   ''' (shown in a message box), gives False.
   ''' </summary>
   Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
      Dim GreskaBroj As Integer
      Dim DobraGreska As Boolean = False

      Try
         With MojCmd
            .CommandText = "sp_BrisiCekovi"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter( _
                "@Datum_Vnes", bDatum_Vnes))
            .Parameters.Add(New SqlClient.SqlParameter( _
                "@KojaSmetka", bNaSmetka))
            .Parameters.Add(New SqlClient.SqlParameter( _
                "@Greska", SqlDbType.Int))
            ' The return value of sp_BrisiCekovi is read through this parameter after
            ' ExecuteNonQuery.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            GreskaBroj = Convert.ToInt32(.Parameters("@Greska").Value)

            If GreskaBroj = 0 Then
               DobraGreska = True
            Else
               DobraGreska = False
            End If
         End With

      Catch ex As Exception
         MsgBox("DodBrs: " & ex.Message)
      End Try

      Return DobraGreska
   End Function
#End Region

#Region "Dopolnitelni specificni metodi"
   ''' <summary>
   ''' Adds the key parameters without clearing first, so the caller must pass a command whose
   ''' collection is already empty.
   ''' </summary>
   Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
      'Povikuvana od izvrsiKluc()
      'pretpostavuvame deka e Clear-ed
      With MojCmd
         .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes", bDatum_Vnes))
         .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", bNaSmetka))
      End With
   End Sub

   ''' <summary>
   ''' GledajBroj is ignored; the key counts as complete as soon as the account is not empty.
   ''' </summary>
   Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
      If bNaSmetka = "" Then
         Return False
      Else
         Return True
      End If
   End Function

   Public Overloads Function Podigni(ByRef wDatum_Vnes As Date, _
                           ByVal OpcPostoi As PodigniOpcii, _
                           ByRef NasaGreska As Greski) As Boolean

      ' The date is passed through pDatum_Vnes, which ParamPodigni reads when SebePodigni is
      ' False, and is also kept in bDatum_Vnes for the cheque rows. The ByRef argument is never
      ' written back.
      pDatum_Vnes = wDatum_Vnes
      bDatum_Vnes = wDatum_Vnes
      Podigni = Podigni(False, OpcPostoi, NasaGreska)
   End Function

   ''' <summary>
   ''' A reload started by the object itself; the error details go to a local Greski and are
   ''' dropped, so only the Boolean result remains.
   ''' </summary>
   Private Function SebePodigni() As Boolean
      Dim OtherRes As New WTrgP.Greski
      SebePodigni = Podigni(True, WTrgP.PodigniOpcii.PostoiNepostoi, OtherRes)
   End Function
#End Region

#Region "Properties"
   Public Property Datum_Vnes() As Date
      Get
         Datum_Vnes = bDatum_Vnes
      End Get
      Set(ByVal Value As Date)
         ' No equality check here, so every assignment reloads when the account is filled, even
         ' with an unchanged date.
         bDatum_Vnes = Value

         If KompletenKluc(True) Then SebePodigni()
      End Set
   End Property

   Public Property StavkiCek() As StCekovi()
      Get
         ' Returns the internal array itself, so changing its elements changes this object without
         ' going through the setter.
         StavkiCek = bStavki
      End Get
      Set(ByVal Value As StCekovi())
         If Value Is Nothing Then
            ReDim bStavki(-1)
         Else
            Dim i, ui As Integer
            ui = UBound(Value)
            ' The array is reallocated only when the length differs; with the same length the
            ' existing array is overwritten element by element.
            If bStavki Is Nothing OrElse Not Value.Length = bStavki.Length Then
               ReDim bStavki(ui)
            End If

            For i = 0 To ui
               bStavki(i) = Value(i)
            Next
         End If
      End Set
   End Property
   Public Property KojaSmetka() As String
      Get
         KojaSmetka = bNaSmetka
      End Get
      Set(ByVal Value As String)
         ' The account is stored trimmed, and an assignment that differs only in spaces is not a
         ' change.
         Dim uValue = Trim(Value)

         If Not uValue = bNaSmetka Then
            bNaSmetka = uValue
            ' A real change marks the object and, when the key is complete, reloads the cheques
            ' for the current date and the new account.
            ObrabCepnat(True)

            If KompletenKluc(True) Then SebePodigni()
         End If
      End Set
   End Property
#End Region

End Class

''' <summary>
''' The key is the code in bCBroj; names and rates are loaded through the generic sp_PodigniMatic
''' and deleted through SP_BrisiMatic with a table name.
''' </summary>
Public Class BazaCBroevi
   Inherits BazaOpstObj

   Public Sub New()
      MyBase.New()
   End Sub
   Public Event DodeliOdObj()

   Private bCBroj As String
   Private bImeCBroj As String
   Private bImeCBroj2 As String

   Private bStapka As Decimal
   Private bSpecProc As Decimal

#Region "Override na metodi"
   Public Overrides Function InternoIme() As String
      InternoIme = "CBroevi"
   End Function
   Protected Overrides Sub KlucReset()
      bCBroj = ""
   End Sub
   ''' <summary>
   ''' Unlike BazaCekovi, the passed Sifra becomes the key directly.
   ''' </summary>
   Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
      bCBroj = Sifra
   End Sub
   Public Overrides Sub DrugoReset()
      bImeCBroj = ""
      bImeCBroj2 = ""
      bStapka = 0
      bSpecProc = 0

      'poraka od dodeliodobj da ja raspredeli rabotata 
      RaiseEvent DodeliOdObj()
   End Sub
   Protected Overrides Sub DodatnoRaise()
      RaiseEvent DodeliOdObj()
   End Sub
   Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
      With MojCmd
         .CommandText = "SP_ZacuvajCB"
         ParamOpst(MojCmd)
      End With
   End Sub
   Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
      With MojCmd
         .CommandText = "SP_IzmeniCB"
         ParamOpst(MojCmd)
      End With
   End Sub
   ''' <summary>
   ''' Shared by insert and edit so both procedures receive the same five parameters in the same
   ''' order; parameters are cleared first.
   ''' </summary>
   Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
      'obezbedi dodatno odnesuvanje na zaednicki parametri, koi pokasno
      ' mozat da se port-nat kako sp-to vo Stored Procedure-a
      With MojCmd
         .Parameters.Clear()
         .Parameters.Add(New SqlClient.SqlParameter("@CarBroj", bCBroj))
         .Parameters.Add(New SqlClient.SqlParameter("@Ime", bImeCBroj))
         .Parameters.Add(New SqlClient.SqlParameter("@Ime2", bImeCBroj2))
         .Parameters.Add(New SqlClient.SqlParameter("@Stapka", bStapka))
         .Parameters.Add(New SqlClient.SqlParameter("@SpecProc", bSpecProc))
      End With
   End Sub
   ''' <summary>
   ''' The generic delete takes the code and the table name.
   ''' </summary>
   Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
      With MojCmd
         .CommandText = "SP_BrisiMatic"
         .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bCBroj))
         .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "CBROEVI"))
      End With
   End Sub
   Public Overrides Function VoRed( _
          ByRef NasaGreska As Greski, _
          ByVal cnTek As SqlConnection) As Boolean
      Dim wGreska As String
      Dim wP1, wP2 As String

      wP1 = resTek.GetStrRob("nevneseno")
      wP2 = resTek.GetStrRob("pole")

      wGreska = ""

      'Pregled na sostojbata dali uberi kompletno,
      If eSostojba = SostDataObj.Nedefiniran Then
         NasaGreska.Poraka = "Nedefiniran"
         Return False
      End If

      If bCBroj = "" Then wGreska = resTek.GetStrRob("m-car_broj")

      If wGreska <> "" Then
         NasaGreska.Poraka = wP1 & wP2 & wGreska
         Return False
      End If

      'sostojbata dali uberi kompletno, vo ProcInit
      Return True

   End Function
   ''' <summary>
   ''' DaliSifra decides whether the code is overwritten from the row; names are trimmed, and an
   ''' exception is shown and swallowed, leaving later fields unchanged.
   ''' </summary>
   Protected Overrides Sub Smesti( _
         ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

      'CarBroj[10], Ime[30], Ime2[30], Stapka[money], SpecProc[money]
      Try
         'izvadi ti gi pojedinechnite kako kolona iz reader-ot 
         If DaliSifra Then bCBroj = Convert.ToString(sqlRead("CarBroj")).Trim
         bImeCBroj = Convert.ToString(sqlRead("Ime")).Trim
         bImeCBroj2 = Convert.ToString(sqlRead("Ime2")).Trim
         ' Both rates are read through Konv.ObjVoDec.
         bStapka = Konv.ObjVoDec(sqlRead("Stapka"))
         bSpecProc = Konv.ObjVoDec(sqlRead("SpecProc"))


      Catch ex As Exception
         MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
      End Try
   End Sub
   ''' <summary>
   ''' pCarBroj is ByRef, so the caller gets back the code as normalized here before the lookup.
   ''' </summary>
   Protected Overrides Sub ParamPodigni( _
         ByVal MojCmd As SqlClient.SqlCommand, ByRef pCarBroj As String)
      Dim wsc As Integer

      'sp_PodigniMatic(@Sifra char(10), @Tabela char(10))
      With MojCmd

         ' With the setting "D", a trimmed code of 8 characters or fewer goes through SrediSifra
         ' with 8, codes of 9 or 10 are kept, and longer ones are cut to 10, so "12345678901"
         ' becomes "1234567890".
         If TekParam.CarBroj_8_10 = "D" Then
            pCarBroj = pCarBroj.Trim
            wsc = pCarBroj.Length

            If wsc <= 8 Then
               pCarBroj = TekProm.SrediSifra(pCarBroj, 8)
            ElseIf wsc > 10 Then
               pCarBroj = pCarBroj.Substring(0, 10)
            End If
         Else
            pCarBroj = TekProm.SrediSifra(pCarBroj, 10)
         End If

         .CommandText = "sp_PodigniMatic"

         .Parameters.Clear()
         .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pCarBroj))
         .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "CBroevi"))
      End With
   End Sub
#End Region

#Region "Properties"
   ''' <summary>
   ''' Read-only; the code is set only through SmestiKluc or Smesti.
   ''' </summary>
   Public ReadOnly Property CarBroj() As String
      Get
         CarBroj = bCBroj
      End Get
   End Property

   Public Property Ime() As String
      Get
         Ime = bImeCBroj
      End Get
      Set(ByVal Value As String)
         ' Trimming before the comparison means only a real text change calls ObrabCepnat.
         Value = Trim(Value)
         If Value <> bImeCBroj Then
            bImeCBroj = Value
            ObrabCepnat(True)
         End If
      End Set
   End Property

   Public Property Ime2() As String
      Get
         Ime2 = bImeCBroj2
      End Get
      Set(ByVal Value As String)
         Value = Trim(Value)
         If Value <> bImeCBroj2 Then
            bImeCBroj2 = Value
            ObrabCepnat(True)
         End If
      End Set
   End Property

   Public Property Stapka() As Decimal
      Get
         Stapka = bStapka
      End Get
      Set(ByVal Value As Decimal)
         ' The comparison is on string forms, so 5.0 and 5.00 count as different and the setter
         ' marks a change even though the values are equal.
         Dim wValue = Convert.ToString(Value).Trim
         If wValue <> Convert.ToString(bStapka) Then
            bStapka = Convert.ToDecimal(wValue)
            ObrabCepnat(True)
         End If
      End Set
   End Property

   Public Property SpecProc() As Decimal
      Get
         SpecProc = bSpecProc
      End Get
      Set(ByVal Value As Decimal)
         Dim wValue = Convert.ToString(Value).Trim
         If wValue <> Convert.ToString(bSpecProc) Then
            bSpecProc = Convert.ToDecimal(wValue)
            ObrabCepnat(True)
         End If
      End Set
   End Property

#End Region

#Region "Dopolnitelni specificni metodi"
   ''' <summary>
   ''' Builds a throwaway instance and loads it with PodigniOpcii.Postoecki; returns the trimmed
   ''' name, or an empty string when the load fails.
   ''' </summary>
   Public Shared Function ImeDaj(ByVal wSifCarBroj As String) As String
      Dim NasaGreska As New Greski
      Dim TekCarBroj As New BazaCBroevi

      If TekCarBroj.Podigni(wSifCarBroj, PodigniOpcii.Postoecki, NasaGreska) Then
         ImeDaj = TekCarBroj.Ime.Trim
      Else
         ImeDaj = ""
      End If

   End Function
#End Region

End Class
