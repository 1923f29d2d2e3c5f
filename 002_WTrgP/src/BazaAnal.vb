' Holds one account record of the ANAL table in string fields and moves it between the database
' and the program through the override hooks of BazaOpstObj. Smesti fills the fields from a data
' reader and also snapshots the DaliOrg, DaliKupuv and DaliDev flags. ParamNov and ParamIzm share
' ParamOpst to send the fields to the save or change procedure, while ParamBrisi and ParamPodigni
' pass only the code and the table name ANAL to generic procedures. VoRed checks the required
' fields and, when ProvImaKnizenja finds Gstav rows for the code, refuses any change to the three
' snapshot flags.
Option Strict Off
Option Explicit On 


Public Class BazaAnal
	Inherits BazaOpstObj
    Private bKto_Anal As String 'PK, smestena vo <MojKey>
    Private bImeAnal As String
    Private bImeAnal2 As String
    Private bSImeAnal As String
    Private bSImeAnal2 As String
    Private bDaliOrg As String
    Private bDaliKupuv As String
    Private bDaliDev As String
    Private bOtvPrenos As String
    Private bMozeTrans As String
    Private bKto_Sint As String
    Private bPrenos_PoOE As String
    Private bDanMaskGlk As String
    Private bSufiks_Avt As String
    Private bDetalDiv As String
    Private bVoDDVPrijava As String
    Private bDevZatvDen As String
    Private bSoTrosok As String
    Private bDaliVidTros As String
    Private bDaliRazniTros As String
    Private bStr_Kto As String
    Private bRaspPoArt As String

    ''' <summary>
    ''' Values of DaliOrg, DaliKupuv and DaliDev as last read by Smesti; VoRed compares the current
    ''' flags against them, and DrugoReset clears them to empty.
    ''' </summary>
    Private STDaliOrg As String
    Private STDaliKupuv As String
    Private STDaliDev As String

    'ja recepcionira promenata na objektot
    Public Event DodeliOdObj()

	Public Overrides Function InternoIme() As String
		Return "Anal"
	End Function

    ''' <summary>
    ''' The account code is the only key field, so clearing or setting the key touches bKto_Anal
    ''' alone.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bKto_Anal = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKto_Anal = Sifra
    End Sub

    ''' <summary>
    ''' Clears every non-key field, the flag snapshots included, then raises DodeliOdObj so handlers
    ''' of the event see the emptied object.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeAnal = ""
        bImeAnal2 = ""
        bSImeAnal = ""
        bSImeAnal2 = ""
        bDaliOrg = ""
        bDaliKupuv = ""
        bDaliDev = ""
        bOtvPrenos = ""
        bMozeTrans = ""
        bKto_Sint = ""
        bPrenos_PoOE = ""
        bDanMaskGlk = ""
        bSufiks_Avt = ""
        bDetalDiv = ""
        bVoDDVPrijava = ""
        bDevZatvDen = ""
        bSoTrosok = ""
        bDaliVidTros = ""
        bDaliRazniTros = ""
        bStr_Kto = ""
        bRaspPoArt = ""
        STDaliOrg = ""
        STDaliKupuv = ""
        STDaliDev = ""
        '-- 
        RaiseEvent DodeliOdObj() 'signaliziraj promena
    End Sub
    ''' <summary>
    ''' Base-class hook that only forwards to DodeliOdObj, the same event DrugoReset raises.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj() 'signaliziraj promena
    End Sub

    ''' <summary>
    ''' Insert and update differ only in the procedure name; both then rebuild the same parameter
    ''' list through ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajAnal"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniAnal"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Clears earlier parameters first, so a command reused for another save gets no duplicate
    ''' names. Every field except bKto_Sint and bDevZatvDen is passed.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", bKto_Anal))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeAnal", bImeAnal))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeAnal2", bImeAnal2))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeAnal", bSImeAnal))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeAnal2", bSImeAnal2))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliOrg", bDaliOrg))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliKupuv", bDaliKupuv))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliDev", bDaliDev))
            .Parameters.Add(New SqlClient.SqlParameter("@OtvPrenos", bOtvPrenos))
            .Parameters.Add(New SqlClient.SqlParameter("@MozeTrans", bMozeTrans))
            .Parameters.Add(New SqlClient.SqlParameter("@Prenos_PoOE", bPrenos_PoOE))
            .Parameters.Add(New SqlClient.SqlParameter("@DanMaskGlk", bDanMaskGlk))
            .Parameters.Add(New SqlClient.SqlParameter("@Sufiks_Avt", bSufiks_Avt))
            .Parameters.Add(New SqlClient.SqlParameter("@DetalDiv", bDetalDiv))
            ' Kept as text in the object but converted by Konv.TxtVoInt16 before sending; every
            ' other field goes as a string.
            .Parameters.Add(New SqlClient.SqlParameter("@VoDDVPrijava", Konv.TxtVoInt16(bVoDDVPrijava)))
            .Parameters.Add(New SqlClient.SqlParameter("@SoTrosok", bSoTrosok))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliVidTros", bDaliVidTros))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliRazniTros", bDaliRazniTros))
            .Parameters.Add(New SqlClient.SqlParameter("@RaspPoArt", bRaspPoArt))
            '-- 21.10.04 Dokolku bStr_Kto.Equals("") zapisi DBNull
            .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(bStr_Kto = "", DBNull.Value, bStr_Kto)))
        End With
    End Sub

    ''' <summary>
    ''' Delete goes through the generic SP_BrisiMatic, which is told the code and the table name
    ''' ANAL.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bKto_Anal))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ANAL"))
        End With
    End Sub


    ''' <summary>
    ''' Returns True when the object may be saved; otherwise it puts a message into
    ''' NasaGreska.Poraka and returns False through GreskaExit.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Poraka As String = resTek.GetStrRob("nevneseno")
        Dim coma As String = resTek.GetStrRob("pole")
        Dim ImeNevnP As String = ""

        'proveri dali se nevneseni zad. polinja
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            GoTo GreskaExit
        End If
        ' Only the first missing field in this order is reported: name, DaliOrg, DaliKupuv,
        ' DaliDev, OtvPrenos, MozeTrans. Example: with the name filled and both DaliOrg and
        ' DaliDev empty, only the m-daliorg text is used.
        If bImeAnal = "" Then
            ImeNevnP = resTek.GetStrRob("m-imeanal")
        ElseIf bDaliOrg = "" Then
            ImeNevnP = resTek.GetStrRob("m-daliorg")
        ElseIf bDaliKupuv = "" Then
            ImeNevnP = resTek.GetStrRob("m-dalikupuv")
        ElseIf bDaliDev = "" Then
            ImeNevnP = resTek.GetStrRob("m-dalidev")
        ElseIf bOtvPrenos = "" Then
            ImeNevnP = resTek.GetStrRob("m-otvprenos")
        ElseIf bMozeTrans = "" Then
            ImeNevnP = resTek.GetStrRob("m-mozetrans")
        End If
        If ImeNevnP <> "" Then
            ' The message is the nevneseno text, then the pole separator text, then the field's
            ' own text.
            NasaGreska.Poraka = Poraka & coma & ImeNevnP
            GoTo GreskaExit
        End If
        '--------------------------------------------------------------------------
        '08.07.05 proveri dali ima knizenja so konto da ne se menuvaat poleta
        If ProvImaKnizenja(bKto_Anal) = True Then
            If Not (STDaliOrg = bDaliOrg) Or _
               Not (STDaliKupuv = bDaliKupuv) Or _
               Not (STDaliDev = bDaliDev) Then
                NasaGreska.Poraka = resTek.GetStrRob("nemozeizm")
                GoTo GreskaExit
            End If
        End If
        '--------------------------------------------------------------------------
        Return True
' Reached by GoTo from each failed check; assigning the function name makes the function return
' False.
GreskaExit:
        VoRed = False
    End Function

    ''' <summary>
    ''' True as soon as one Gstav row uses the account code. If the query fails, the message box is
    ''' shown and True is returned, so VoRed then refuses the flag change.
    ''' </summary>
    Private Shared Function ProvImaKnizenja(ByVal pSifra As String) As Boolean
        ' Konektiran marks that the reader is open, so the Catch block closes it only when
        ' ExecuteReader has succeeded.
        Dim rdrRead As SqlClient.SqlDataReader = Nothing
        Dim KomTxt As SqlClient.SqlCommand
        Dim Konektiran As Boolean
        Dim ImaVred As Boolean

        KomTxt = New SqlClient.SqlCommand
        Konektiran = False
        ImaVred = False
        Try
            With KomTxt
                .Connection = cn
                ' TOP 1 is enough because only the existence of a row matters.
                .CommandText = "SELECT top 1 Kto_Anal FROM Gstav WHERE Kto_Anal = @Kto_Anal"
                .CommandType = CommandType.Text
                ' If() turns a Nothing code into an empty string before it becomes the parameter
                ' value.
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", If(pSifra, "")))
                rdrRead = .ExecuteReader
                Konektiran = True
            End With
            If rdrRead.Read Then
                ImaVred = True
            End If
            rdrRead.Close()
            Konektiran = False
        Catch SqlExc As Exception
            If Konektiran = True Then
                rdrRead.Close()
            End If
            ImaVred = True
            MsgBox(SqlExc.Message & SqlExc.Source & SqlExc.GetBaseException.ToString)

        End Try
        Return ImaVred
    End Function
    '-----------------------------------------------
    Public Shared Function SaldoZaKonto(ByVal wKtoAnal As String, ByVal wDatum As Date) As String
        Dim rdrRead As SqlClient.SqlDataReader = Nothing
        Dim KomTxt As SqlClient.SqlCommand
        Dim Konektiran As Boolean
        Dim VratiVred As String = ""

        KomTxt = New SqlClient.SqlCommand
        Konektiran = False

        Try
            With KomTxt
                .Connection = cn
                .CommandText = "sp_PrikSaldoZaKonto"
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", wKtoAnal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", wDatum))

                rdrRead = .ExecuteReader
                Konektiran = True
            End With
            If rdrRead.Read Then
                VratiVred = Konv.ObjVoStr(rdrRead.Item("Saldo"))
            End If
            rdrRead.Close()
            Konektiran = False
        Catch SqlExc As Exception
            ' Closes the reader only if it was opened, so a failure in ExecuteReader itself does
            ' not touch a Nothing reader.
            If Konektiran = True Then
                rdrRead.Close()
            End If
            MsgBox(SqlExc.Message & SqlExc.Source & SqlExc.GetBaseException.ToString)
        End Try
        Return VratiVred
    End Function
    ''' <summary>
    ''' DaliSifra decides whether the key is also taken from the row, so the same routine can refill
    ''' the other fields while keeping the current code.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bKto_Anal = System.Convert.ToString(sqlRead.Item("Kto_Anal")).Trim
            ' Convert.ToString turns a DBNull name into an empty string, so the later Trim does
            ' not fail on a null column.
            bImeAnal = Convert.ToString(sqlRead.Item("ImeAnal")).Trim
            bImeAnal2 = Konv.ObjVoStr(sqlRead.Item("ImeAnal2")).Trim
            bSImeAnal = Konv.ObjVoStr(sqlRead.Item("SImeAnal")).Trim
            bSImeAnal2 = Konv.ObjVoStr(sqlRead.Item("SImeAnal2")).Trim
            bDaliOrg = Konv.ObjVoStr(sqlRead.Item("DaliOrg")).Trim
            bDaliKupuv = Konv.ObjVoStr(sqlRead.Item("DaliKupuv")).Trim
            bDaliDev = Konv.ObjVoStr(sqlRead.Item("DaliDev")).Trim
            bOtvPrenos = Konv.ObjVoStr(sqlRead.Item("OtvPrenos")).Trim
            bMozeTrans = Konv.ObjVoStr(sqlRead.Item("MozeTrans")).Trim
            bKto_Sint = Konv.ObjVoStr(sqlRead.Item("Kto_Sint")).Trim
            bPrenos_PoOE = Konv.ObjVoStr(sqlRead.Item("Prenos_PoOE")).Trim
            ' DanMaskGlk, DevZatvDen, SoTrosok, DaliVidTros, DaliRazniTros and RaspPoArt are
            ' stored without Trim and keep any padding from the column; all other fields are
            ' trimmed.
            bDanMaskGlk = Konv.ObjVoStr(sqlRead.Item("DanMaskGlk"))
            bSufiks_Avt = Konv.ObjVoStr(sqlRead.Item("Sufiks_Avt")).Trim
            bDetalDiv = Konv.ObjVoStr(sqlRead.Item("DetalDiv")).Trim
            bVoDDVPrijava = Konv.ObjVoStr(sqlRead.Item("VoDDVPrijava")).Trim
            bDevZatvDen = Konv.ObjVoStr(sqlRead.Item("DevZatvDen"))

            bSoTrosok = Konv.ObjVoStr(sqlRead.Item("SoTrosok"))
            bDaliVidTros = Konv.ObjVoStr(sqlRead.Item("DaliVidTros"))
            bDaliRazniTros = Konv.ObjVoStr(sqlRead.Item("DaliRazniTros"))

            bRaspPoArt = Konv.ObjVoStr(sqlRead.Item("RaspPoArt"))
            bStr_Kto = Konv.ObjVoStr(sqlRead.Item("Str_Kto")).Trim

            ' The snapshot is taken only after all columns are read, so VoRed compares against the
            ' values from the database and not against what was typed later.
            STDaliOrg = bDaliOrg
            STDaliKupuv = bDaliKupuv
            STDaliDev = bDaliDev

        Catch SqlExc As Exception
            ' A read error, such as a missing column, shows a message box; fields read before it
            ' stay set and the snapshot is not updated.
            MsgBox(SqlExc.Message & SqlExc.Source & SqlExc.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Loading uses the generic sp_PodigniMatic with the code and the table name ANAL; pSifra_anal
    ''' is ByRef but only read here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_anal As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_anal))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ANAL"))
        End With
    End Sub

    'READONLY
    Public ReadOnly Property Kto_Anal() As String
        Get
            ' The key changes only through SmestiKluc or Smesti; this property has no setter.
            Kto_Anal = bKto_Anal
        End Get
    End Property

    Public Property ImeAnal() As String
        Get
            ImeAnal = bImeAnal
        End Get
        Set(ByVal Value As String)
            ' The name setters trim before comparing, so "  ABC " and "ABC" count as equal and do
            ' not call ObrabCepnat.
            Dim VrednTmp As String = Trim(Value)
            If VrednTmp <> bImeAnal Then
                bImeAnal = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImeAnal2() As String
        Get
            ImeAnal2 = bImeAnal2
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Trim(Value)
            If VrednTmp <> bImeAnal2 Then
                bImeAnal2 = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SImeAnal() As String
        Get
            SImeAnal = bSImeAnal
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Trim(Value)
            If VrednTmp <> bSImeAnal Then
                bSImeAnal = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SImeAnal2() As String
        Get
            SImeAnal2 = bSImeAnal2
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Trim(Value)
            If VrednTmp <> bSImeAnal2 Then
                bSImeAnal2 = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliOrg() As String
        Get
            DaliOrg = bDaliOrg
        End Get
        Set(ByVal Value As String)
            ' The flag setters compare the untrimmed value and allow any change here; the check
            ' against accounts with postings runs only in VoRed.
            Dim VrednTmp As String = Value
            If VrednTmp <> bDaliOrg Then
                bDaliOrg = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DaliKupuv() As String
        Get
            DaliKupuv = bDaliKupuv
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bDaliKupuv Then
                bDaliKupuv = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliDev() As String
        Get
            DaliDev = bDaliDev
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bDaliDev Then
                bDaliDev = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DetalDiv() As String
        Get
            DetalDiv = bDetalDiv
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bDetalDiv Then
                bDetalDiv = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VoDDVPrijava() As String
        Get
            VoDDVPrijava = bVoDDVPrijava
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bVoDDVPrijava Then
                bVoDDVPrijava = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property RaspPoArt() As String
        Get
            RaspPoArt = bRaspPoArt
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bRaspPoArt Then
                bRaspPoArt = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SoTrosok() As String
        Get
            SoTrosok = bSoTrosok
        End Get

        Set(ByVal Value As String)
            ' Unlike the other setters, SoTrosok, DaliVidTros and DaliRazniTros call ObrabCepnat
            ' even when the same value is assigned again.
            bSoTrosok = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DaliVidTros() As String
        Get
            DaliVidTros = bDaliVidTros
        End Get

        Set(ByVal Value As String)
            bDaliVidTros = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DaliRazniTros() As String
        Get
            DaliRazniTros = bDaliRazniTros
        End Get

        Set(ByVal Value As String)
            bDaliRazniTros = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property OtvPrenos() As String
        Get
            OtvPrenos = bOtvPrenos
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bOtvPrenos Then
                bOtvPrenos = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property MozeTrans() As String
        Get
            MozeTrans = bMozeTrans
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bMozeTrans Then
                bMozeTrans = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Prenos_PoOE() As String
        Get
            Prenos_PoOE = bPrenos_PoOE
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bPrenos_PoOE Then
                bPrenos_PoOE = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DanMaskGlk() As String
        Get
            DanMaskGlk = bDanMaskGlk
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bDanMaskGlk Then
                bDanMaskGlk = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public ReadOnly Property Kto_Sint() As String
        Get
            ' bKto_Sint is set only by Smesti from the row and cleared by DrugoReset.
            Kto_Sint = bKto_Sint
        End Get
    End Property

    Public Property Sufiks_Avt() As String
        Get
            Sufiks_Avt = bSufiks_Avt
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bSufiks_Avt Then
                bSufiks_Avt = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DevZatvDen() As String
        Get
            DevZatvDen = bDevZatvDen
        End Get

        Set(ByVal Value As String)
            Dim VrednTmp As String = Value
            If VrednTmp <> bDevZatvDen Then
                bDevZatvDen = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Str_Kto() As String
        Get
            Str_Kto = bStr_Kto
        End Get
        Set(ByVal Value As String)
            Dim VrednTmp As String = Trim(Value) ' ja trima vnesenata vrednost
            ' An all-blank entry becomes an empty string, which ParamOpst then writes as DBNull.
            If VrednTmp <> bStr_Kto Then
                bStr_Kto = VrednTmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Loads a new BazaAnal by code with PodigniOpcii.Postoecki and returns its trimmed name, or an
    ''' empty string when Podigni does not return True. Each call creates its own object, so no
    ''' instance held by the caller is changed.
    ''' </summary>
    Public Overloads Shared Function ImeDaj(ByVal wKtoAnal As String) As String
        Dim Ja As BazaAnal
        Dim Gr As Greski
        Ja = New BazaAnal
        If Ja.Podigni(wKtoAnal, PodigniOpcii.Postoecki, Gr) = True Then
            Return Ja.ImeAnal.Trim
        Else
            Return ""
        End If
    End Function
End Class
