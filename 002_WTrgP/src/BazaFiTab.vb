' Holds one FiTabela record and its three child arrays, and maps them to stored procedures through
' BazaOpstObj overrides. The header has an integer key, two names and two account-distribution
' strings; the children are line items, accounts and sums. Insert sends the header through
' ParamOpst, then DodatnoNov writes each qualifying child row. Change deletes every child row and
' writes them again, and delete clears the children before the header. PodigniDodatno loads the
' three child sets into growable arrays. Scalar setters call ObrabCepnat(True) only when a value
' differs.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class BazaFiTab
    Inherits BazaOpstObj

    Public Event SmenetBroj() 'vo slucaj da kompleten kluc tuka ne znaci PK tuku nesto drugo
    ''' <summary>
    ''' Raised from both DrugoReset and DodatnoRaise, so subscribers hear it after a reset and
    ''' whenever the base class calls its extra-raise hook.
    ''' </summary>
    Public Event DodeliOdObj()

    Dim bFiID As Integer
    Dim bIme As String
    Dim bIme2 As String
    Dim bKtoRaspr, bTocnoKtoRaspr As String

    ''' <summary>
    ''' Only ParamKluc_OdParam reads this field. The parameters named pFiID in ParamPodigni and
    ''' PodigniDodatno hide it inside those methods.
    ''' </summary>
    Dim pFiID As Integer
    ''' <summary>
    ''' Nothing means no rows of that kind. After a load each array is trimmed so its UBound is the
    ''' last row read.
    ''' </summary>
    Dim bFiStavki() As FiStavki
    Dim bFiKonta() As FiKonta
    Dim bFiZbir() As FiZbir

    Public Overrides Function InternoIme() As String
        InternoIme = "FiTabela"
    End Function

    Protected Overrides Sub KlucReset()
        bFiID = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key arrives as text and is stored as the integer FiID that every command sends.
        bFiID = TxtVoInt(Sifra)
    End Sub

    ''' <summary>
    ''' Clears every non-key field and all three child arrays but leaves bFiID, which KlucReset
    ''' handles separately, and then notifies DodeliOdObj listeners.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        bIme2 = ""
        bKtoRaspr = ""
        bTocnoKtoRaspr = ""
        bFiStavki = Nothing
        bFiKonta = Nothing
        bFiZbir = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The key comes in as a String, and the parameter named pFiID hides the field of that name, so
    ''' the text value is what is sent.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pFiID As String)
        With MojCmd
            .CommandText = "sp_PodigniFiTabela"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@FiID", pFiID))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajFiTabela"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniFiTabela"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiFiTabela"
            ' ParamKluc only adds a parameter, so the list must be cleared here first or the
            ' parameters of an earlier call would remain.
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@FiID", bFiID))
            .Parameters.Add(New SqlParameter("@Ime", bIme))
            .Parameters.Add(New SqlParameter("@Ime2", bIme2))
            .Parameters.Add(New SqlParameter("@Kto_Anal_Raspr", bKtoRaspr))
            .Parameters.Add(New SqlParameter("@Egzaktno_KtoRaspr", bTocnoKtoRaspr))
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@FiID", bFiID))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@FiID", pFiID))
        End With
    End Sub

    ''' <summary>
    ''' Runs on the caller's command, with whatever connection it carries, replacing CommandText and
    ''' parameters for every row. Rows with RbrFi of 0 or less are skipped; for sums the test is
    ''' OdRbrFi. The function always returns True, and errors from ExecuteNonQuery propagate to the
    ''' caller.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim i As Integer

        ' Returning here when there are no line items also skips writing FiKonta and FiZbir, even
        ' if those arrays are set.
        If bFiStavki Is Nothing Then Return True

        With MojCmd
            For i = 0 To UBound(bFiStavki)
                If bFiStavki(i).RbrFi > 0 Then
                    .CommandText = "sp_ZacuvajFiStavki"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@FiID", bFiID))
                    .Parameters.Add(New SqlParameter("@RbrFi", bFiStavki(i).RbrFi))
                    .Parameters.Add(New SqlParameter("@Opis", bFiStavki(i).Opis))
                    ' Empty codes are sent as DBNull rather than "". For example, Sifra_OE ""
                    ' becomes NULL and "12" is sent as "12". IIf evaluates both branches and
                    ' returns Object, which Option Strict Off allows here.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(bFiStavki(i).Sifra_OE = "", DBNull.Value, bFiStavki(i).Sifra_OE)))
                    .Parameters.Add(New SqlParameter("@Sifra_GrOrg", IIf(bFiStavki(i).Sifra_GrOrg = "", DBNull.Value, bFiStavki(i).Sifra_GrOrg)))
                    .Parameters.Add(New SqlParameter("@OdKade", bFiStavki(i).OdKade))
                    .Parameters.Add(New SqlParameter("@Znak", bFiStavki(i).Znak))
                    .Parameters.Add(New SqlParameter("@Sifra", bFiStavki(i).Sifra))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        If Not bFiKonta Is Nothing Then
            With MojCmd
                For i = 0 To UBound(bFiKonta)
                    If bFiKonta(i).RbrFi > 0 Then
                        .CommandText = "sp_ZacuvajFiKonta"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@FiId", bFiID))
                        .Parameters.Add(New SqlParameter("@RbrFi", bFiKonta(i).RbrFi))
                        .Parameters.Add(New SqlParameter("@Kto_Anal", bFiKonta(i).Kto_Anal))
                        .Parameters.Add(New SqlParameter("@Egzaktno_Kto", bFiKonta(i).Egzaktno_Kto))
                        .Parameters.Add(New SqlParameter("@TekPocVk", bFiKonta(i).TekPocVk))
                        .Parameters.Add(New SqlParameter("@D_P_SD_SP", bFiKonta(i).D_P_SD_SP))
                        .Parameters.Add(New SqlParameter("@Raspredelba", bFiKonta(i).Raspredelba))
                        .Parameters.Add(New SqlParameter("@Znak", bFiKonta(i).Znak))
                        ' A division code of 0 or below is stored as NULL, so -1 and 0 both mean
                        ' no division.
                        .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(bFiKonta(i).Sifra_Div <= 0, DBNull.Value, bFiKonta(i).Sifra_Div)))
                        .Parameters.Add(New SqlParameter("@Sifra_TrosM", IIf(bFiKonta(i).Sifra_TrosM = "", DBNull.Value, bFiKonta(i).Sifra_TrosM)))
                        .Parameters.Add(New SqlParameter("@Sifra_FiRsp", IIf(bFiKonta(i).Sifra_FiRsp = "", DBNull.Value, bFiKonta(i).Sifra_FiRsp)))
                        ' Procent is held as text, so an empty percentage becomes NULL instead of
                        ' failing conversion on the server.
                        .Parameters.Add(New SqlParameter("@Procent", IIf(bFiKonta(i).Procent = "", DBNull.Value, bFiKonta(i).Procent)))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        End If

        If Not bFiZbir Is Nothing Then
            With MojCmd
                For i = 0 To UBound(bFiZbir)
                    ' Sum rows are filtered on OdRbrFi, not RbrFi, so a row with RbrFi 3 and
                    ' OdRbrFi 0 is not saved.
                    If bFiZbir(i).OdRbrFi > 0 Then
                        .CommandText = "sp_ZacuvajFiZbir"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@FiId", bFiID))
                        .Parameters.Add(New SqlParameter("@RbrFi", bFiZbir(i).RbrFi))
                        .Parameters.Add(New SqlParameter("@OdRbrFi", bFiZbir(i).OdRbrFi))
                        .Parameters.Add(New SqlParameter("@Znak", bFiZbir(i).Znak))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        End If

        Return True
    End Function

    ''' <summary>
    ''' Replaces the children wholesale: every stored child row for bFiID is deleted, and the
    ''' current arrays are then inserted. The results of both calls are ignored and True is
    ''' returned; any exception from them still propagates.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean

        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        Return True
    End Function

    ''' <summary>
    ''' Deletes run sums, then accounts, then line items, the reverse of the insert order in
    ''' DodatnoNov. Every row for bFiID goes, whatever the arrays currently hold.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean

        With MojCmd
            'za shemata FiTabela
            .CommandText = "sp_BrisiFiZbir"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@FiId", bFiID))
            .ExecuteNonQuery()
        End With

        With MojCmd
            .CommandText = "sp_BrisiFiKonta"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@FiId", bFiID))
            .ExecuteNonQuery()
        End With

        With MojCmd
            .CommandText = "sp_BrisiFiStavki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@FiId", bFiID))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Loads the three child sets one after another on the same command and connection. Each reader
    ''' is closed before the next ExecuteReader, because ADO.NET allows one open reader per
    ''' connection unless multiple active result sets are enabled.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pFiID As String, ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand

        Dim MojRead As SqlDataReader = Nothing

        Try
            'ova znaci plati za bFiStavki i bFiKonta i bFiZbir
            Dim i As Integer = -1
            Dim iMoja As Integer

            Dim iMaxKap As Integer
            ' A start of 50 is an upper bound, so the first ReDim gives 51 slots (indices 0 to
            ' 50).
            Dim iPocKap As Integer = 50

            '-------------------------------
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFiStavki"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@FiId", pFiID))
                MojRead = .ExecuteReader
                iMaxKap = iPocKap
                ReDim bFiStavki(iMaxKap)
                With MojRead
                    Do While .Read
                        i = i + 1
                        ' Growth example: reading row index 51 exceeds 50, so the capacity becomes
                        ' 90 with existing rows kept. With 60 rows the array grows once and is
                        ' then trimmed to UBound 59.
                        If i > iMaxKap Then
                            iMaxKap = iMaxKap + 40
                            ReDim Preserve bFiStavki(iMaxKap)
                        End If
                        bFiStavki(i).RbrFi = Convert.ToInt32(MojRead.Item("RbrFi"))
                        bFiStavki(i).Opis = ObjVoStr(MojRead.Item("Opis"))
                        bFiStavki(i).Sifra_OE = ObjVoStr(MojRead.Item("Sifra_OE"))
                        bFiStavki(i).Ime_OE = ObjVoStr(MojRead.Item("ImeOrg"))
                        bFiStavki(i).Sifra_GrOrg = ObjVoStr(MojRead.Item("Sifra_GrOrg"))
                        bFiStavki(i).Ime_GrOrg = ObjVoStr(MojRead.Item("Ime_GrOrg"))
                        ' OdKade, Znak and Sifra are trimmed here, but FiKonta's Znak further down
                        ' is read without trimming.
                        bFiStavki(i).OdKade = ObjVoStr(MojRead.Item("OdKade")).Trim
                        bFiStavki(i).Znak = ObjVoStr(MojRead.Item("Znak")).Trim
                        bFiStavki(i).Sifra = ObjVoStr(MojRead.Item("Sifra")).Trim
                    Loop
                End With
                MojRead.Close()
                MojRead = Nothing
            End With
            iMoja = i
            ' Zero rows leaves i at -1, and the array becomes Nothing instead of an empty array.
            ' DodatnoNov and the save path treat Nothing as no rows.
            If iMoja < 0 Then
                bFiStavki = Nothing
            Else
                ReDim Preserve bFiStavki(iMoja)
            End If

            '---------------------------------
            'predji na FiKonta
            i = -1
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFiKonta"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@FiId", pFiID))
                MojRead = .ExecuteReader
                iMaxKap = iPocKap
                ReDim bFiKonta(iMaxKap)
                With MojRead
                    Do While .Read
                        i = i + 1
                        If i > iMaxKap Then
                            iMaxKap = iMaxKap + 40
                            ReDim Preserve bFiKonta(iMaxKap)
                        End If
                        bFiKonta(i).RbrFi = Convert.ToInt32(MojRead.Item("RbrFi"))

                        bFiKonta(i).Kto_Anal = ObjVoStr(MojRead.Item("Kto_Anal"))
                        bFiKonta(i).Egzaktno_Kto = ObjVoStr(MojRead.Item("Egzaktno_Kto"))
                        bFiKonta(i).TekPocVk = ObjVoStr(MojRead.Item("TekPocVk"))

                        bFiKonta(i).D_P_SD_SP = ObjVoStr(MojRead.Item("D_P_SD_SP"))

                        bFiKonta(i).Raspredelba = ObjVoStr(MojRead.Item("Raspredelba"))

                        bFiKonta(i).Znak = ObjVoStr(MojRead.Item("Znak"))

                        ' Sifra_Div is read as an integer, which DodatnoNov turns back into NULL
                        ' when it is 0 or below.
                        bFiKonta(i).Sifra_Div = ObjVoInt(MojRead.Item("Sifra_Div"))
                        bFiKonta(i).Sifra_TrosM = ObjVoStr(MojRead.Item("Sifra_TrosM"))
                        bFiKonta(i).ImeTrosM = ObjVoStr(MojRead.Item("ImeTrosM"))
                        bFiKonta(i).Sifra_FiRsp = ObjVoStr(MojRead.Item("Sifra_FiRsp"))

                        bFiKonta(i).Procent = ObjVoStr(MojRead.Item("Procent"))

                    Loop 'za read
                End With 'za odnos so MojRead
                MojRead.Close()
                MojRead = Nothing
            End With ' za odnos so MojCmd  (imaat i .connection i .cn vo SP)

            iMoja = i
            If iMoja < 0 Then
                bFiKonta = Nothing
            Else
                ReDim Preserve bFiKonta(iMoja)
            End If

            '--------------------------------
            i = -1
            'predji na FiZbir
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFiZbir"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@FiId", pFiID))
                MojRead = .ExecuteReader
                iMaxKap = iPocKap
                ReDim bFiZbir(iMaxKap)
                With MojRead
                    Do While .Read
                        i = i + 1
                        If i > iMaxKap Then
                            iMaxKap = iMaxKap + 40
                            ReDim Preserve bFiZbir(iMaxKap)
                        End If
                        bFiZbir(i).RbrFi = Convert.ToInt32(MojRead.Item("RbrFi"))
                        bFiZbir(i).OdRbrFi = Convert.ToInt32(MojRead.Item("OdRbrFi"))
                        bFiZbir(i).Znak = ObjVoStr(MojRead.Item("Znak"))
                    Loop 'za read
                End With 'za odnos so MojRead
                MojRead.Close()
                MojRead = Nothing
            End With ' za odnos so MojCmd  (imaat i .connection i .cn vo SP)

            iMoja = i
            If iMoja < 0 Then
                bFiZbir = Nothing
                Exit Sub
            Else
                ReDim Preserve bFiZbir(iMoja)
            End If

        Catch ex As Exception
            ' The error is shown and any open reader is closed before rethrowing, so the caller
            ' still sees the exception and the connection is not left with a reader open.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not MojRead Is Nothing Then
                If Not MojRead.IsClosed Then MojRead.Close()
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' NasaGreska is ByRef, so the caller receives the message. An undefined object fails with
    ''' "Nedefiniran", and any message already present in NasaGreska on entry also makes the check
    ''' fail.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        Dim NevnesenaSifra As String = resTek.GetStrRob("nevneseno")
        Dim PoleZaPopolnuvanje As String = resTek.GetStrRob("pole")

        Dim PorakaVoRed As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If PorakaVoRed <> "" Then
            NasaGreska.Poraka = NevnesenaSifra & PoleZaPopolnuvanje & PorakaVoRed
            Return False
        End If

        If NasaGreska.Poraka <> "" Then Return False

        Return True
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key is taken from the row, letting a caller refresh the other
    ''' fields without replacing bFiID. Errors are shown and swallowed, so fields assigned before
    ''' the failing column keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            If DaliSifra = True Then
                bFiID = Convert.ToInt32(sqlRead.Item("FiID"))
            End If
            bIme = Convert.ToString(sqlRead.Item("Ime"))
            bIme2 = ObjVoStr(sqlRead.Item("Ime2"))
            bKtoRaspr = ObjVoStr(sqlRead.Item("Kto_Anal_Raspr"))
            bTocnoKtoRaspr = ObjVoStr(sqlRead.Item("Egzaktno_KtoRaspr"))

        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' With Option Strict Off the integer is tested as a Boolean, so any nonzero key counts as
        ' present. For example, bFiID 7 gives True when GledajBroj is False and False when it is
        ' True; a key of 0 always gives False.
        If bFiID Then
            If GledajBroj Then
                Return False
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset or Smesti with DaliSifra set.
    ''' </summary>
    Public ReadOnly Property FiID() As Integer
        Get
            FiID = bFiID
        End Get
    End Property

    Public Property Ime() As String
        Get
            Ime = bIme
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so changing "" to Nothing is
            ' not a change and does not call ObrabCepnat.
            If Value <> bIme Then
                bIme = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Ime2() As String
        Get
            Ime2 = bIme2
        End Get
        Set(ByVal Value As String)
            If Value <> bIme2 Then
                bIme2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kto_Anal_Raspr() As String
        Get
            Kto_Anal_Raspr = bKtoRaspr
        End Get
        Set(ByVal Value As String)
            If Value <> bKtoRaspr Then
                bKtoRaspr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Tocno_KtoRaspr() As String
        Get
            Tocno_KtoRaspr = bTocnoKtoRaspr
        End Get
        Set(ByVal Value As String)
            If Value <> bTocnoKtoRaspr Then
                bTocnoKtoRaspr = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array itself, so a caller who edits its elements changes the
    ''' object without calling ObrabCepnat.
    ''' </summary>
    Public Property FiStavki() As FiStavki()
        Get
            FiStavki = bFiStavki
        End Get
        Set(ByVal Value As FiStavki())
            If Value Is Nothing Then
                bFiStavki = Nothing
            Else
                Dim iMaxKap, i As Integer
                ' An empty input array has UBound -1, which gives an empty stored array and a loop
                ' that does not run. The stored array is reallocated only when the lengths differ;
                ' otherwise its slots are overwritten in place.
                iMaxKap = UBound(Value)
                If bFiStavki Is Nothing Then
                    ReDim bFiStavki(iMaxKap)
                Else
                    If Value.Length <> bFiStavki.Length Then
                        ReDim bFiStavki(iMaxKap)
                    End If
                End If
                For i = 0 To iMaxKap
                    bFiStavki(i) = Value(i)
                Next
                'Ne se povikuva obrabotkata bidejki ne cuva vo polinja
                'tuku samo vo nizata i go sluzi za prikaz.
            End If
        End Set
    End Property


    Public Property FiKonta() As FiKonta()
        Get
            FiKonta = bFiKonta
        End Get
        Set(ByVal Value As FiKonta())
            ' Assigning Nothing clears the accounts without calling ObrabCepnat, while any
            ' non-Nothing array, even one equal to the current rows, calls it.
            If Value Is Nothing Then
                bFiKonta = Nothing
            Else
                Dim iMaxKap, i As Integer
                iMaxKap = UBound(Value)
                If bFiKonta Is Nothing Then
                    ReDim bFiKonta(iMaxKap)
                Else
                    If Value.Length <> bFiKonta.Length Then
                        ReDim bFiKonta(iMaxKap)
                    End If
                End If
                For i = 0 To iMaxKap
                    bFiKonta(i) = Value(i)
                Next
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property FiZbir() As FiZbir()
        Get
            FiZbir = bFiZbir
        End Get
        Set(ByVal Value As FiZbir())
            ' As with FiKonta, only a non-Nothing assignment calls ObrabCepnat. The copy loop
            ' writes over each existing slot, so the stored array ends up matching Value in length
            ' and order.
            If Value Is Nothing Then
                bFiZbir = Nothing
            Else
                Dim iMaxKap, i As Integer
                iMaxKap = UBound(Value)
                If bFiZbir Is Nothing Then
                    ReDim bFiZbir(iMaxKap)
                Else
                    If Value.Length <> bFiZbir.Length Then
                        ReDim bFiZbir(iMaxKap)
                    End If
                End If
                For i = 0 To iMaxKap
                    bFiZbir(i) = Value(i)
                Next
                ObrabCepnat(True)
            End If
        End Set
    End Property


End Class
