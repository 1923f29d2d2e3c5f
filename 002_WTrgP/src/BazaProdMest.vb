''' <summary>
''' Holds one sales-point record, loads it from a data reader and supplies the stored-procedure
''' parameters for reading, saving, changing and deleting it; the base BazaOpstObj decides when each
''' hook runs. The key lives in pSifra_Mest, which only KlucReset, SmestiKluc, Smesti and
''' PostaviSifraMestAkoVekeMoras write, while DrugoReset clears every other field. Each property
''' setter stores a value only when it differs and then calls ObrabCepnat(True).
''' DobraSifraProdMesto, ProveriBrMotor and ProveriBarKod are shared checks meant to run before a
''' save. DodeliOdObj is raised after a reset and from DodatnoRaise so listeners can refill their
''' controls.
''' </summary>
Public Class BazaProdMest
    Inherits BazaOpstObj


    Private bOpis As String
    Private bOpis2 As String
    Private bSifra_Kup As String
    Private bSifra_Obj As String
    Private bPosrednik As String
    Private bDaliAktiven As String 'ova ne doagja od forma
    Private bDaliSporen As String  'ova ne doagja od forma

    Private bBrMotor As String
    Private bBarKod As String

    Private bLitri As Int32

    Private bSif_TipProdM As String
    ''' <summary>
    ''' Display name of the sales-point type, filled from the reader's ImeTipProdM column only when
    ''' ImeTugaSifra is set; there is no setter.
    ''' </summary>
    Private tImeTipProdM As String

    Private bSifra_Golemina As String
    ''' <summary>
    ''' Display name of the size, filled from the reader's ImeGolemina column under the same
    ''' ImeTugaSifra rule as tImeTipProdM.
    ''' </summary>
    Private tImeGolemina As String

    Private pSifra_Mest As String


    Private bProizv As String
    Private bGodina As String
    Private bDimenzii As String
    Private bLed As String
    Private bZabel As String
    Private bPatnik As String
    Private bSifra_PatZal As String


    ''' <summary>
    ''' Shadows hides the base event of the same name, so only handlers wired through a
    ''' BazaProdMest-typed reference receive this one.
    ''' </summary>
    Public Shadows Event DodeliOdObj()


    Public Sub New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "ProdMest"
    End Function

    Protected Overrides Sub KlucReset()
        pSifra_Mest = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        pSifra_Mest = Sifra
    End Sub

    ''' <summary>
    ''' Clears all non-key fields to empty text, Litri to 0 and Led to "N". The display names are
    ''' cleared next, and the event comes last so handlers read the emptied values.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        bOpis = ""
        bOpis2 = ""
        bSifra_Kup = ""
        bSifra_Obj = ""
        bDaliAktiven = ""
        bPosrednik = ""
        bDaliSporen = ""
        bBrMotor = ""
        bBarKod = ""
        bLitri = 0
        bSif_TipProdM = ""
        bProizv = ""
        bGodina = ""
        bDimenzii = ""
        bLed = "N"
        bZabel = ""
        bPatnik = ""
        bSifra_PatZal = ""
        bSifra_Golemina = ""


        PrazniTugiSifri()

        RaiseEvent DodeliOdObj()

    End Sub


    Private Sub PrazniTugiSifri()
        tImeTipProdM = ""
        tImeGolemina = ""
    End Sub


    ''' <summary>
    ''' Called by the base class to let this type raise its own shadowed event, which the base
    ''' cannot raise itself.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Loading goes through the generic SP_PodigniMatic with the table name, so no table-specific
    ''' read procedure is needed.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef Sifra As String)
        With MojCmd
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Sifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "PRODMEST"))
        End With
    End Sub


    ''' <summary>
    ''' Insert and update differ only in the procedure name; ParamOpst supplies the same parameter
    ''' list to both, key included.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajProdMest"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniProdMest"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", pSifra_Mest))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis2", bOpis2))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", System.DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bSifra_Obj = "", System.DBNull.Value, Sifra_Obj)))
            .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", IIf(bPosrednik = "", System.DBNull.Value, bPosrednik)))
            .Parameters.Add(New SqlClient.SqlParameter("@BrMotor", IIf(bBrMotor = "", System.DBNull.Value, bBrMotor)))
            .Parameters.Add(New SqlClient.SqlParameter("@BarKod", IIf(bBarKod = "", System.DBNull.Value, bBarKod)))
            .Parameters.Add(New SqlClient.SqlParameter("@Litri", bLitri))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_TipProdM", IIf(bSif_TipProdM = "", System.DBNull.Value, bSif_TipProdM)))
            .Parameters.Add(New SqlClient.SqlParameter("@Proizv", IIf(bProizv = "", System.DBNull.Value, bProizv)))
            ' Godina is held as text but sent as a number through Konv.ObjVoInt; an empty year
            ' goes out as NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", IIf(bGodina = "", System.DBNull.Value, Konv.ObjVoInt(bGodina))))
            ' Dimenzii and Zabel are created with an explicit NVarChar type and get their value
            ' afterwards, so the type does not depend on inference from the value.
            .Parameters.Add(New SqlClient.SqlParameter("@Dimenzii", SqlDbType.NVarChar)).Value = IIf(bDimenzii = "", System.DBNull.Value, bDimenzii)
            .Parameters.Add(New SqlClient.SqlParameter("@Led", IIf(bLed = "", System.DBNull.Value, bLed)))
            .Parameters.Add(New SqlClient.SqlParameter("@Zabel", SqlDbType.NVarChar)).Value = IIf(bZabel = "", System.DBNull.Value, bZabel)
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Golemina", IIf(bSifra_Golemina = "", System.DBNull.Value, bSifra_Golemina)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(bPatnik = "", System.DBNull.Value, bPatnik)))
        End With
    End Sub

    ''' <summary>
    ''' Uses the shared delete procedure with the table name and this record's key.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Mest))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "PRODMEST"))
        End With
    End Sub


    ''' <summary>
    ''' Trims the input first, so " 12 " is checked as "12". The checks run in order and the first
    ''' one that fails sets wGreska: empty text, or a Konv.TxtVoInt value of zero or less, reports a
    ''' missing code; a first character that is not a digit reports a bad code; more than six
    ''' characters reports a code that is too long. For example, "1234567" passes the first two
    ''' checks and fails on length 7. A Nothing argument throws when Trim is called.
    ''' </summary>
    Public Shared Function DobraSifraProdMesto(ByVal wMesto As String, ByRef wGreska As String) As Boolean

        Dim wMestoSeci = wMesto.Trim

        If wMestoSeci = "" OrElse Konv.TxtVoInt(wMestoSeci) <= 0 Then
            wGreska = "Ne e vneseno novoto prodazno mesto"
            Return False
        ElseIf (Not Char.IsDigit(wMestoSeci.Chars(0))) Then
            wGreska = "Nedozvolena sifra na prod.mesto"
            Return False
        ElseIf (wMestoSeci.Length > 6) Then
            wGreska = "Predolga sifra na prod.mesto"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only an undefined state (SostDataObj.Nedefiniran) fails, and it puts "Nedefiniran" in
    ''' NasaGreska.Poraka; any other state returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim wNedef As String = resTek.GetStrRob("nevneseno")
        Dim wStr_pole As String = resTek.GetStrRob("pole")

        Dim wGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The message, when set, is built from the two resource strings followed by the detail
        ' text.
        If Not (wGreska = "") Then
            NasaGreska.Poraka = wNedef + wStr_pole + wGreska
            Return False
        End If

        Return True


    End Function


    ''' <summary>
    ''' DaliSifra decides whether the key column is read as well, so the same mapping can refill
    ''' fields without touching the current key. Opis, Opis2 and Sifra_Kup are trimmed; the other
    ''' columns are kept as read.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                pSifra_Mest = Convert.ToString(sqlRead("Sifra_Mest"))
            End If

            bOpis = Konv.ObjVoStr(sqlRead("Opis")).Trim
            bOpis2 = Konv.ObjVoStr(sqlRead("Opis2")).Trim

            bSifra_Kup = Konv.ObjVoStr(sqlRead("Sifra_Kup")).Trim
            bSifra_Obj = Konv.ObjVoStr(sqlRead("Sifra_Obj"))
            bDaliAktiven = Konv.ObjVoStr(sqlRead("DaliAktiven"))
            bDaliSporen = Konv.ObjVoStr(sqlRead("DaliSporen"))
            bPosrednik = Konv.ObjVoStr(sqlRead("Posrednik"))
            bLitri = Konv.ObjVoInt(sqlRead("Litri"))
            bBarKod = Konv.ObjVoStr(sqlRead("BarKod"))
            bBrMotor = Konv.ObjVoStr(sqlRead("BrMotor"))

            bSif_TipProdM = Konv.ObjVoStr(sqlRead("Sif_TipProdM"))
            ' When ImeTugaSifra is off, PrazniTugiSifri clears both display names, not just this
            ' one, so neither name is kept from an earlier load.
            If ImeTugaSifra Then
                tImeTipProdM = Konv.ObjVoStr(sqlRead("ImeTipProdM"))
            Else
                PrazniTugiSifri()
            End If

            bSifra_Golemina = Konv.ObjVoStr(sqlRead("Sifra_Golemina"))
            If ImeTugaSifra Then
                tImeGolemina = Konv.ObjVoStr(sqlRead("ImeGolemina"))
            Else
                PrazniTugiSifri()
            End If

            bProizv = Konv.ObjVoStr(sqlRead("Proizv"))
            bGodina = Konv.ObjVoStr(sqlRead("Godina"))
            bDimenzii = Konv.ObjVoStr(sqlRead("Dimenzii"))
            bLed = Konv.ObjVoStr(sqlRead("Led"))
            bZabel = Konv.ObjVoStr(sqlRead("Zabel"))
            bPatnik = Konv.ObjVoStr(sqlRead("Sifra_Pat"))
            bSifra_PatZal = Convert.ToString(sqlRead("Sifra_Pat_Zaliha"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub


    Public Shared Function ProveriBrMotor(ByVal BrojMotor As String, ByVal Sifra_MestSega As String, ByRef sNajdeno As String) As Boolean

        Dim cmdProvBr As New SqlClient.SqlCommand
        cmdProvBr.Connection = cn
        cmdProvBr.CommandType = CommandType.StoredProcedure
        If BrojMotor <> "" Then
            With cmdProvBr
                .CommandText = "sp_ProvIstBrMotorProdMest"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@BrMotor", BrojMotor))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MestProv", Sifra_MestSega))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", SqlDbType.Int))
                .Parameters("@Sifra_Mest").Direction = ParameterDirection.Output
                .Parameters("@Sifra_Mest").Value = System.DBNull.Value
                .ExecuteNonQuery()
                sNajdeno = Konv.ObjVoStr(.Parameters("@Sifra_Mest").Value).Trim
            End With
        End If

        If Not sNajdeno = "" Then
            ProveriBrMotor = False
        Else
            ProveriBrMotor = True
        End If

    End Function


    Public Shared Function ProveriBarKod(ByVal BarKod As String, ByVal Sifra_MestSega As String, ByRef sNajdeno As String) As Boolean

        Dim cmdProvBr As New SqlClient.SqlCommand
        cmdProvBr.Connection = cn
        cmdProvBr.CommandType = CommandType.StoredProcedure

        If BarKod <> "" Then
            With cmdProvBr
                .CommandText = "sp_ProvIstBarKodProdMest"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Barkod", BarKod))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MestProv", Sifra_MestSega))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", SqlDbType.Int))
                .Parameters("@Sifra_Mest").Direction = ParameterDirection.Output
                .Parameters("@Sifra_Mest").Value = System.DBNull.Value
                .ExecuteNonQuery()
                sNajdeno = Konv.ObjVoStr(.Parameters("@Sifra_Mest").Value).Trim
            End With
        End If

        If Not sNajdeno = "" Then
            ProveriBarKod = False
        Else
            ProveriBarKod = True
        End If

    End Function

    ''' <summary>
    ''' Read-only here; the key changes only through SmestiKluc, Smesti, KlucReset or
    ''' PostaviSifraMestAkoVekeMoras.
    ''' </summary>
    Public ReadOnly Property Sifra() As String
        Get
            Return pSifra_Mest
        End Get
    End Property


    ''' <summary>
    ''' Trims before comparing, so setting "abc " over a stored "abc" changes nothing and does not
    ''' call ObrabCepnat.
    ''' </summary>
    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal vNovaVrednost As String)
            Dim Vo As String = Trim(vNovaVrednost)
            If Vo <> bOpis Then
                bOpis = Vo
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike Opis, the value is stored untrimmed, so a trailing space counts as a change.
    ''' </summary>
    Public Property Opis2() As String
        Get
            Return bOpis2
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bOpis2 Then
                bOpis2 = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrMotor() As String
        Get
            Return bBrMotor
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bBrMotor Then
                bBrMotor = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BarKod() As String
        Get
            Return bBarKod
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bBarKod Then
                bBarKod = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same value as before does nothing; any other value, including 0, is stored and
    ''' ObrabCepnat(True) is called.
    ''' </summary>
    Public Property Litri() As Integer
        Get
            Return bLitri
        End Get
        Set(ByVal vNovaVrednost As Integer)
            If vNovaVrednost <> bLitri Then
                bLitri = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Trimmed like Opis; an empty result is later saved as NULL by ParamOpst.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal vNovaVrednost As String)
            Dim Vo = Trim(vNovaVrednost)
            If Vo <> bSifra_Kup Then
                bSifra_Kup = Vo
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bSifra_Obj Then
                bSifra_Obj = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only by Smesti from the reader; DrugoReset sets it to empty text.
    ''' </summary>
    Public ReadOnly Property DaliAktiven() As String
        Get
            Return bDaliAktiven
        End Get
    End Property

    ''' <summary>
    ''' Same as DaliAktiven: filled only from the reader, with no setter.
    ''' </summary>
    Public ReadOnly Property DaliSporen() As String
        Get
            Return bDaliSporen
        End Get
    End Property


    Public Property Posrednik() As String
        Get
            Return bPosrednik
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bPosrednik Then
                bPosrednik = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sif_TipProdM() As String
        Get
            Return bSif_TipProdM
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bSif_TipProdM Then
                bSif_TipProdM = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the name loaded with the record; changing Sif_TipProdM does not update it until the
    ''' record is read again.
    ''' </summary>
    Public ReadOnly Property ImeTipProdM() As String
        Get
            Return Me.tImeTipProdM
        End Get
    End Property

    Public Property Proizv() As String
        Get
            Return bProizv
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bProizv Then
                bProizv = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The text must be something Konv.ObjVoInt can turn into a number, because ParamOpst converts
    ''' it that way when saving.
    ''' </summary>
    Public Property Godina() As String
        Get
            Return bGodina
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bGodina Then
                bGodina = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Dimenzii() As String
        Get
            Return bDimenzii
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bDimenzii Then
                bDimenzii = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Led() As String
        Get
            Return bLed
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bLed Then
                bLed = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zabel() As String
        Get
            Return bZabel
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bZabel Then
                bZabel = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_pat() As String
        Get
            Return bPatnik
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bPatnik Then
                bPatnik = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trims with String.Trim, so setting Nothing throws, unlike the Trim function used by Opis.
    ''' </summary>
    Public Property Sifra_Pat_Zaliha() As String
        Get
            Return bSifra_PatZal
        End Get
        Set(ByVal Vnov As String)
            Dim Vo As String = Vnov.Trim
            If Vo <> bSifra_PatZal Then
                bSifra_PatZal = Vo
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_Golemina() As String
        Get
            Return bSifra_Golemina
        End Get
        Set(ByVal vNovaVrednost As String)
            If vNovaVrednost <> bSifra_Golemina Then
                bSifra_Golemina = vNovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like ImeTipProdM, this stays as loaded and does not follow Sifra_Golemina changes.
    ''' </summary>
    Public ReadOnly Property ImeGolemina() As String
        Get
            Return Me.tImeGolemina
        End Get
    End Property


    ''' <summary>
    ''' Writes the key directly without calling ObrabCepnat, so the change is not reported to the
    ''' base class the way property setters report theirs.
    ''' </summary>
    Public Sub PostaviSifraMestAkoVekeMoras(ByVal wSifra_mest As String)
        pSifra_Mest = wSifra_mest
    End Sub

End Class
