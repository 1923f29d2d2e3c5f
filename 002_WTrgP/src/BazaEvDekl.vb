' Holds one EvDekl declaration record, keyed by Godina and Rbr, together with its array of
' EvDeklStav item rows, and supplies the stored-procedure overrides that BazaOpstObj uses to load,
' insert, update and delete it. ParamPodigni and Smesti cover the header, and PodigniDodatno fills
' the items for the same key. Inserts and updates write the items through DodBrs and
' CistoDodatnoNov, which reuse the caller's own command object. Setting Godina or Rbr loads the
' record at once when the key counts as complete, and each attribute setter calls
' ObrabCepnat(True) only on a real change.
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient

Public Class BazaEvDekl
    Inherits BazaOpstObj

    Public Structure EvDeklList
        Public Sifra_Kup As String
        Public TipKup As String
        Public DogBr As String
        Public PocDatum As Date
    End Structure

    ''' <summary>
    ''' One item row. PodigniDodatno fills all six fields, while CistoDodatnoNov sends every field
    ''' except Ime and skips rows whose CarBroj is empty.
    ''' </summary>
    Public Structure EvDeklStav
        Public CarBroj As String
        Public Ime As String
        Public NetoTez As Decimal
        Public BrutoTez As Decimal
        Public FaktVred As Decimal
        Public StatVred As Decimal
    End Structure

    ''' <summary>
    ''' Raised after DrugoReset, after DodatnoRaise and after both Podigni wrappers, whether or not
    ''' the load succeeded, so listeners can reread the fields.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    '============================
    ' Klucni polinja
    '============================
    Private bGodina As Integer          'long
    ''' <summary>
    ''' Godina and Rbr form the key that ParamKluc sends to the header, item-load, item-save and
    ''' item-delete procedures; KompletenKluc treats it as incomplete only when both are zero.
    ''' </summary>
    Private bRbr As Integer             'long

    '============================
    ' Ne-kluc vrednosti (atributi na slog vo tabela)
    '============================
    Private bDatum_Dok As Date '- datum koga e vneseno (sistemot go nameta), izede cela baza
    Private bCas As String
    Private bBr_Paketi As Integer           'long
    Private bBrojDok As String
    '-----------------------------------
    Private bReg_Vozilo As String
    Private bR_Broj As String
    Private bA_Broj As String
    Private bSifra_Kup As String '- iz sifrarnik na Klienti/Dobavuvaci
    Private bGran_Premin As String
    Private bW_Broj As String
    Private bR_Broj_Dop As String
    '-----------------------------------
    Private bSifra_Oe As String
    Private bSifra_Dok As String
    Private bBroj_Dok As String

    '============================
    ' Kolekcii
    '============================
    Private bStavki() As EvDeklStav

#Region " Inicijalizacija "
    Public Overrides Function InternoIme() As String
        Return "CenovnikDok"
    End Function

    'Sekoja klasa treba da go smeni ova (treba justo da resetira sto ima)
    Protected Overrides Sub KlucReset()
        ' Godina starts as the current year rather than 0, so right after a reset KompletenKluc
        ' already returns True even though Rbr is 0.
        bGodina = Date.Today.Year
        bRbr = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        ' Only the year is taken from the passed code; Rbr keeps its current value.
        bGodina = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' ReDim to -1 leaves a zero-length array rather than Nothing, so UBound returns -1 and the
        ' save loop in CistoDodatnoNov runs zero times.
        ReDim bStavki(-1)
        bCas = ""
        bDatum_Dok = Today
        bBr_Paketi = 0
        bBrojDok = ""
        bReg_Vozilo = ""
        bR_Broj = ""
        bA_Broj = ""
        bSifra_Kup = ""
        bGran_Premin = ""
        bW_Broj = ""
        bR_Broj_Dop = ""
        bSifra_Oe = ""
        bSifra_Dok = ""
        bBroj_Dok = ""
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region " DataBase Raise "
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ' Makes the same ObrabCepnat(True) call that the attribute setters make after a change,
        ' but without any field changing.
        ObrabCepnat(True)
    End Sub
#End Region

#Region " Dodatno "
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajEvDekl"
            ' Clearing first means the key and then the fourteen attribute parameters from
            ' ParamOpst go into an empty collection.
            .Parameters.Clear()
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniEvDekl"
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiEvDekl"
        End With
    End Sub


    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
            .Parameters.Add(New SqlParameter("@Cas", bCas.Trim))
            .Parameters.Add(New SqlParameter("@Br_Paketi", bBr_Paketi))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", bBroj_Dok))
            .Parameters.Add(New SqlParameter("@BrojDok", bBrojDok))
            .Parameters.Add(New SqlParameter("@Reg_Vozilo", bReg_Vozilo))
            .Parameters.Add(New SqlParameter("@R_Broj", bR_Broj))
            .Parameters.Add(New SqlParameter("@A_Broj", bA_Broj))
            .Parameters.Add(New SqlParameter("@Sifra_kup", bSifra_Kup))
            .Parameters.Add(New SqlParameter("@Gran_Premin", bGran_Premin))
            .Parameters.Add(New SqlParameter("@W_Broj", bW_Broj))
            .Parameters.Add(New SqlParameter("@R_Broj_Dop", bR_Broj_Dop))
        End With
    End Sub

    ''' <summary>
    ''' Validation fails only when eSostojba is Nedefiniran, and then sets Poraka to that word; in
    ''' every other state the result is True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        '==========================
        Dim Nevnese As String
        Dim pole As String
        '==========================
        Dim PomPor As String

        ' Message parts are looked up in resTek and would be joined as Nevnese & pole & PomPor
        ' when a field check fills PomPor.
        Nevnese = resTek.GetStrRob("nevneseno")
        pole = resTek.GetStrRob("pole")

        PomPor = ""

        'control info
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If PomPor <> "" Then
            NasaGreska.Poraka = Nevnese & pole & PomPor
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills the header attributes from the current reader row through Konv conversions, trimming
    ''' each string. This method does not read the key fields or Sifra_Oe, Sifra_Dok and Broj_Dok,
    ''' whatever DaliSifra is, so they are left unchanged here.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            '===============================
            ' OpstoJ del
            '===============================
            bDatum_Dok = Konv.ObjVoDate(sqlRead.Item("Datum_Dok"))
            bCas = Konv.ObjVoStr(sqlRead.Item("Cas")).Trim
            bBr_Paketi = Konv.ObjVoInt(sqlRead.Item("Br_Paketi"))
            bBrojDok = Konv.ObjVoStr(sqlRead.Item("BrojDok")).Trim
            bReg_Vozilo = Konv.ObjVoStr(sqlRead.Item("Reg_Vozilo")).Trim
            bR_Broj = Konv.ObjVoStr(sqlRead.Item("R_Broj")).Trim
            bA_Broj = Konv.ObjVoStr(sqlRead.Item("A_Broj")).Trim
            bSifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup")).Trim
            bGran_Premin = Konv.ObjVoStr(sqlRead.Item("Gran_Premin")).Trim
            bW_Broj = Konv.ObjVoStr(sqlRead.Item("W_broj")).Trim
            bR_Broj_Dop = Konv.ObjVoStr(sqlRead.Item("R_Broj_Dop")).Trim
        Catch Ex As Exception
            ' The error is shown and rethrown. Fields read before the failure keep their new
            ' values.
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only the key identifies the header row; the SebePodigni argument has no effect on the
    ''' command.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniEvDekl"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Replaces bStavki with the rows that sp_PodigniEvDeklStav returns for the current key. The
    ''' array starts with 21 slots (0 to 20) and grows by 100 whenever the row index passes the top,
    ''' then is cut to the row count. For 25 rows, index 21 raises the top to 120, and the final
    ''' ReDim leaves 25 entries (0 to 24). With no rows, iStalb stays -1 and the result is an empty
    ''' array. cnTek must already be open for ExecuteReader.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim CmdStav As New SqlCommand
        Dim rdrStav As SqlDataReader
        Dim ui As Integer
        Dim iStalb, iRbr As Integer

        iStalb = -1
        ui = 20
        ReDim bStavki(ui)

        With CmdStav
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniEvDeklStav"

            .Parameters.Clear()
            ParamKluc(CmdStav)

        End With

        rdrStav = CmdStav.ExecuteReader

        With rdrStav
            Do While .Read
                iStalb += 1
                If iStalb > ui Then
                    ui += 100
                    ReDim Preserve bStavki(ui)
                End If
                iRbr = iStalb

                bStavki(iRbr).CarBroj = Konv.ObjVoStr(.Item("CarBroj")).Trim
                bStavki(iRbr).Ime = Konv.ObjVoStr(.Item("Ime")).Trim
                bStavki(iRbr).NetoTez = Konv.ObjVoDec(.Item("NetoTez"))
                bStavki(iRbr).BrutoTez = Konv.ObjVoDec(.Item("BrutoTez"))
                bStavki(iRbr).FaktVred = Konv.ObjVoDec(.Item("FaktVred"))
                bStavki(iRbr).StatVred = Konv.ObjVoDec(.Item("StatVred"))
            Loop
            ' The reader is closed before returning, so the connection is free for the next
            ' command.
            .Close()
        End With

        ReDim Preserve bStavki(iStalb)
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' An update first runs DodBrs, which calls sp_BrisiEvDeklSta for the key. Only if that
    ''' succeeds are the current items inserted, and a failure in either step yields False.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) = True Then
            If DodatnoNovIzm(MojCmd) = False Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shared by insert and update so that both write the items in the same way.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Item rows are removed through DodBrs; its failure, already shown in a message box, yields
    ''' False.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs SP_ZacuvajEvDeklSta once for each item with a non-empty CarBroj. In VB a Nothing string
    ''' compares equal to "", so such rows are skipped too. Exceptions from ExecuteNonQuery are not
    ''' caught here and pass to the caller; otherwise the result is True. If bStavki is Nothing,
    ''' UBound raises an exception.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim ii As Integer
        Dim MojCmdDod As SqlCommand
        ' MojCmdDod refers to the same SqlCommand instance as MojCmd, so the caller's CommandText
        ' and parameters are overwritten.
        MojCmdDod = MojCmd
        '-------------------------------Stavka----------------------------------------
        With MojCmdDod

            For ii = 0 To UBound(bStavki)
                If bStavki(ii).CarBroj <> "" Then
                    .CommandText = "SP_ZacuvajEvDeklSta"

                    ' Cleared for each item because the one command is reused across the whole
                    ' loop.
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@CarBroj", bStavki(ii).CarBroj))
                    .Parameters.Add(New SqlParameter("@NetoTez", bStavki(ii).NetoTez))
                    .Parameters.Add(New SqlParameter("@BrutoTez", bStavki(ii).BrutoTez))
                    .Parameters.Add(New SqlParameter("@FaktVred", bStavki(ii).FaktVred))
                    .Parameters.Add(New SqlParameter("@StatVred", bStavki(ii).StatVred))

                    .ExecuteNonQuery()
                End If
            Next ii

        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_BrisiEvDeklSta with only the key on the caller's command. Any exception is shown in
    ''' a message box and turned into False, so callers get a failure result instead of an
    ''' exception.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim vrateno As Boolean = False
        Dim MojCmdDodBrs As SqlCommand
        '-------------------------------brisi Stavka Stari--------------------------------
        Try
            MojCmdDodBrs = MojCmd
            With MojCmdDodBrs
                .CommandText = "sp_BrisiEvDeklSta"

                .Parameters.Clear()
                ParamKluc(MojCmd)

                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MsgBox("DodBrs: " & ex.Message)
            Return False
        End Try
        Return True
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Godina", bGodina))
            .Parameters.Add(New SqlParameter("@Rbr", bRbr))
        End With
    End Sub

    ''' <summary>
    ''' True unless both parts are zero; GledajBroj is not used. A nonzero year with Rbr 0, or a
    ''' nonzero Rbr with Godina 0, already counts as complete.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bGodina = 0 AndAlso bRbr = 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The three ByRef strings are neither read nor written, and the load uses the key already set.
    ''' DodeliOdObj is raised whatever RVal is.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wSifra_Kup As String, ByRef wTipKup As String, ByRef wDogBr As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim RVal As Boolean

        RVal = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return RVal
    End Function

    ''' <summary>
    ''' Used by the key setters. The error details in the local NasaGreska are discarded, so only
    ''' the Boolean reaches the caller.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim RVal As Boolean
        Dim NasaGreska As Greski

        RVal = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return RVal
    End Function
#End Region

#Region " Shared "
    Public Shared Function SledenBroj(ByVal wGodina As String, ByVal cnTek As SqlClient.SqlConnection) As String
        Dim SBroj As String = ""
        Dim CmdSled As SqlCommand
        Dim rdrSled As SqlDataReader

        If wGodina.Trim = "" Then Return ""
        CmdSled = New SqlCommand
        With CmdSled
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Rbr) FROM EvDekl WHERE Godina = @Godina"
            .Parameters.AddWithValue("@Godina", wGodina)

            rdrSled = .ExecuteReader()
        End With

        If rdrSled.Read AndAlso rdrSled.Item(0) IsNot DBNull.Value Then
            SBroj = CStr(CInt(rdrSled.Item(0)) + 1)
        End If
        rdrSled.Close()

        If SBroj = "" Then SBroj = "1"

        Return SBroj
    End Function
#End Region

#Region " Public Properties "
#Region " Kluc Property's "
    ''' <summary>
    ''' Each key assignment runs a load once the key is complete. Setting Godina and then Rbr can
    ''' therefore load once with the old Rbr and again with the new one.
    ''' </summary>
    Public Property Godina() As Integer
        Get
            Return bGodina
        End Get
        Set(ByVal Value As Integer)
            bGodina = Value
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

    Public Property Rbr() As Integer
        Get
            Return bRbr
        End Get
        Set(ByVal Value As Integer)
            bRbr = Value
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

#End Region

#Region " Kolecii "
    ''' <summary>
    ''' The getter returns the internal array itself, so edits to its elements go straight into this
    ''' object.
    ''' </summary>
    Public Property Stavki() As EvDeklStav()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As EvDeklStav())
            Dim i, ui As Integer

            ' Nothing is stored as is, not as an empty array.
            If Value Is Nothing Then bStavki = Nothing : Exit Property

            ui = UBound(Value)
            ' The array is reallocated only when the length differs; otherwise elements are
            ' overwritten in place. Each element is a structure and is copied by value, so later
            ' edits to Value do not reach bStavki. This setter does not call ObrabCepnat.
            If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then ReDim bStavki(ui)
            For i = 0 To ui
                bStavki(i) = Value(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Like most string setters, this one trims the value and calls ObrabCepnat(True) only when the
    ''' trimmed text differs. Assigning the same text, or text that differs only in outer spaces,
    ''' has no effect, and Trim of Nothing gives "", which equals an empty field.
    ''' </summary>
    Public Property Cas() As String
        Get
            Return bCas
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bCas Then
                bCas = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get

        Set(ByVal Value As Date)
            Dim PrivTrim As Date

            PrivTrim = Value
            ' DateTime.Compare includes the time of day, so the same date with a different time
            ' counts as a change.
            If DateTime.Compare(PrivTrim, bDatum_Dok) <> 0 Then
                bDatum_Dok = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sifra_Oe, Sifra_Dok and Broj_Dok store the value untrimmed, unlike the other string setters.
    ''' </summary>
    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Value
            If PrivTrim <> bSifra_Oe Then
                bSifra_Oe = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Dok() As String
        Get
            Return bSifra_Dok
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Value
            If PrivTrim <> bSifra_Dok Then
                bSifra_Dok = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Broj_Dok() As String
        Get
            Return bBroj_Dok
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Value
            If PrivTrim <> bBroj_Dok Then
                bBroj_Dok = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Br_Paketi() As Integer
        Get
            Return bBr_Paketi
        End Get

        Set(ByVal Value As Integer)
            Dim PrivTrim As Integer

            PrivTrim = Value
            If PrivTrim <> bBr_Paketi Then
                bBr_Paketi = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrojDok() As String
        Get
            Return bBrojDok
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bBrojDok Then
                bBrojDok = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Reg_Vozilo() As String
        Get
            Return bReg_Vozilo
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bReg_Vozilo Then
                bReg_Vozilo = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property R_Broj() As String
        Get
            Return bR_Broj
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bR_Broj Then
                bR_Broj = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property A_Broj() As String
        Get
            Return bA_Broj
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bA_Broj Then
                bA_Broj = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bSifra_Kup Then
                bSifra_Kup = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Gran_premin() As String
        Get
            Return bGran_Premin
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bGran_Premin Then
                bGran_Premin = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property W_Broj() As String
        Get
            Return bW_Broj
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bW_Broj Then
                bW_Broj = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property R_Broj_Dop() As String
        Get
            Return bR_Broj_Dop
        End Get

        Set(ByVal Value As String)
            Dim PrivTrim As String

            PrivTrim = Trim(Value)
            If PrivTrim <> bR_Broj_Dop Then
                bR_Broj_Dop = PrivTrim
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region

#End Region

End Class
