' Holds one row of the "NacPlak" table in private fields and moves it to and from SQL Server
' through stored procedures. Loading and deleting go through the generic SP_PodigniMatic and
' SP_BrisiMatic, which take the key and the table name. Inserting goes through rk_ZacuvajNacPlak
' and updating through rk_IzmeniNacPlak, both with one shared parameter list. The class overrides
' BazaOpstObj members: KlucReset and SmestiKluc set the key, the Param* methods fill a SqlCommand,
' Smesti copies a reader row into the fields, and VoRed validates before saving. Property setters
' store only real changes and report each one through ObrabCepnat(True).
Imports System.Data.SqlClient
Imports System.Data.DataTable

Public Class BazaNacPlak
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise. It carries no arguments, so handlers
    ''' must read the values back through the properties.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bSifra_Nac As String
    Private bImeNac As String
    Private bFisc_Nacin As String
    Private bInterna_Kart As String
    Private bGotovina As String
    Private bPec_Na_Prin As String
    Private bKopii_Na_Prin As Integer
    Private bObrazec_Prin As String
    Private bMozePoz As String
    Private bMozeNeg As String
    Private bPoveke_Na_Ska As String
    Private bSamo_Pomalo_Ska As String
    Private bSifra_Oe As String
    Private bProc_Kamata As Decimal
    Private bPDA_Ime As String
    ''' <summary>
    ''' Loaded from the column DaliKredit, not from a column of the same name. ParamOpst adds no
    ''' parameter for it.
    ''' </summary>
    Private bKreditDali As String

    ''' <summary>
    ''' Names that belong to the related codes. Smesti fills them only when ImeTugaSifra is set and
    ''' blanks them otherwise. They are exposed read-only and are never written back.
    ''' </summary>
    Private tImeIntKart As String
    Private tImeOrg As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "NacPlak"
    End Function

    ' set na soodvetna Pole pri Nov
    Protected Overrides Sub KlucReset()
        ' Clears only the key. All other fields are cleared separately by DrugoReset.
        bSifra_Nac = ""
    End Sub

    ' set na klucot i/ili drugi vrednosti po Podigni
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Nac = Sifra
    End Sub

    'request da se resetiraat ostanatite parametri
    Public Overrides Sub DrugoReset()
        bImeNac = ""
        bFisc_Nacin = ""
        bInterna_Kart = ""
        bGotovina = ""
        bPec_Na_Prin = ""
        bKopii_Na_Prin = 0
        bObrazec_Prin = ""
        bMozePoz = ""
        bMozeNeg = ""
        bPoveke_Na_Ska = ""
        bSamo_Pomalo_Ska = ""
        bSifra_Oe = ""
        bProc_Kamata = 0.0
        bPDA_Ime = ""
        bKreditDali = ""
        ' The related names are cleared together with the record's own fields, so a reset object
        ' shows no names left over from the previous row. The event is raised last, so handlers
        ' see the fully cleared state.
        PrazniTugiSifri()
        RaiseEvent DodeliOdObj()
    End Sub

    Private Sub PrazniTugiSifri()
        tImeIntKart = ""
        tImeOrg = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pInterna_Kart As String)
        With MojCmd
            ' SifraAdj runs before @Sifra is built, so whatever value pInterna_Kart holds after
            ' that call is the key sent to the procedure.
            SifraAdj("NacPlak", pInterna_Kart)
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pInterna_Kart))
            ' The generic loader picks its table from @Tabela. This literal must match the one
            ' ParamBrisi sends.
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "NacPlak"))

            ' @ImeTugaSifra is added only under this flag. Smesti reads Ime_Int_Kart and ImeOrg
            ' under the same flag, so the two places must stay in step, or Smesti will ask for
            ' columns the result does not contain.
            If ImeTugaSifra Then
                .Parameters.Add(New SqlClient.SqlParameter("@ImeTugaSifra", "D"))
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "rk_ZacuvajNacPlak"
            ' CommandText is set first because ParamOpst only rebuilds the parameters. Insert and
            ' update therefore send an identical list.
            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "rk_IzmeniNacPlak"
            ParamOpst(MojCmd)
        End With
    End Sub


    'koi parametri se zaednicki za Izm i Zacuvaj
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()         ' mora da se iscisti zosto so SqlCmdBuilder-ToSql vnesuva dupli
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", bSifra_Nac))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeNac", bImeNac))
            .Parameters.Add(New SqlClient.SqlParameter("@Fisc_Nacin", bFisc_Nacin))
            ' An empty code is sent as DBNull instead of "", and a non-empty one is sent through
            ' the Interna_Kart property, which returns the same field. For example, "" becomes
            ' NULL and "7" stays "7". IIf evaluates both branches, so both expressions must be
            ' valid whatever the value is.
            .Parameters.Add(New SqlClient.SqlParameter("@Interna_Kart", IIf(bInterna_Kart <> "", Me.Interna_Kart, System.DBNull.Value)))
            .Parameters.Add(New SqlClient.SqlParameter("@Gotovina", bGotovina))
            .Parameters.Add(New SqlClient.SqlParameter("@Pec_Na_Prin", bPec_Na_Prin))
            ' A plain Integer with no range check. After DrugoReset it is 0.
            .Parameters.Add(New SqlClient.SqlParameter("@Kopii_Na_Prin", bKopii_Na_Prin))
            .Parameters.Add(New SqlClient.SqlParameter("@Obrazec_Prin", bObrazec_Prin))
            .Parameters.Add(New SqlClient.SqlParameter("@MozePoz", bMozePoz))
            .Parameters.Add(New SqlClient.SqlParameter("@MozeNeg", bMozeNeg))
            .Parameters.Add(New SqlClient.SqlParameter("@Poveke_Na_Ska", bPoveke_Na_Ska))
            .Parameters.Add(New SqlClient.SqlParameter("@Samo_Pomalo_Ska", bSamo_Pomalo_Ska))
            ' Uses the same empty-to-DBNull rule as @Interna_Kart.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(bSifra_Oe <> "", Me.Sifra_Oe, System.DBNull.Value)))
            .Parameters.Add(New SqlClient.SqlParameter("@Proc_Kamata", bProc_Kamata))
            .Parameters.Add(New SqlClient.SqlParameter("@PDA_Ime", bPDA_Ime))
        End With
    End Sub

    ' izgradi ja komandata za brisenje
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' Deletion needs only the key and the table name, mirroring the load in ParamPodigni.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Nac))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "NacPlak"))
        End With
    End Sub

    ' proveri dali Vo Red
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' The error text is built from resource strings as nevneseno + pole + the field's own
        ' message.
        Dim pNevneseno As String = resTek.GetString("nevneseno")
        Dim pPole As String = resTek.GetString("pole")
        Dim ImaGreska As String

        ImaGreska = ""
        ' An object in the Nedefiniran state is rejected before any field check, with a literal
        ' message.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' ImeNac is the only required field. Every other field may stay empty.
        If bImeNac = "" Then
            ImaGreska = resTek.GetString("m-imenac")
        End If

        If ImaGreska <> "" Then
            NasaGreska.Poraka = pNevneseno & pPole & ImaGreska
            Return False
        End If

        Return True
    End Function

    ' parametri za Smesti; auto-generated da prifati group
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' Any failure while reading, such as a missing column or a bad conversion, ends in a
        ' message box. Fields read before the failing column keep their new values, and later
        ' fields keep their previous ones.
        Try
            ' When DaliSifra is False, the key already held is left as it is and only the data
            ' fields are replaced.
            If DaliSifra Then bSifra_Nac = Convert.ToString(sqlRead("Sifra_Nac")).Trim
            ' Convert.ToString turns DBNull into "", so the Trim calls do not fail on NULL
            ' columns.
            bImeNac = Convert.ToString(sqlRead("ImeNac")).Trim
            bFisc_Nacin = Convert.ToString(sqlRead("Fisc_Nacin")).Trim
            bInterna_Kart = Convert.ToString(sqlRead("Interna_Kart")).Trim
            bGotovina = Convert.ToString(sqlRead("Gotovina")).Trim
            bPec_Na_Prin = Convert.ToString(sqlRead("Pec_Na_Prin")).Trim
            ' Numeric columns go through Konv instead of Convert.ToString.
            bKopii_Na_Prin = Konv.ObjVoInt(sqlRead("Kopii_Na_Prin"))
            bObrazec_Prin = Convert.ToString(sqlRead("Obrazec_Prin")).Trim
            bMozePoz = Convert.ToString(sqlRead("MozePoz")).Trim
            bMozeNeg = Convert.ToString(sqlRead("MozeNeg")).Trim
            bPoveke_Na_Ska = Convert.ToString(sqlRead("Poveke_Na_Ska")).Trim
            bSamo_Pomalo_Ska = Convert.ToString(sqlRead("Samo_Pomalo_Ska")).Trim
            bSifra_Oe = Convert.ToString(sqlRead("Sifra_Oe")).Trim

            bProc_Kamata = Konv.ObjVoDec(sqlRead("Proc_Kamata"))
            bPDA_Ime = Konv.ObjVoStr(sqlRead("PDA_Ime")).Trim

            bKreditDali = Konv.ObjVoStr(sqlRead("DaliKredit")).Trim

            ' Must agree with the @ImeTugaSifra parameter added in ParamPodigni.
            If ImeTugaSifra Then
                tImeIntKart = Konv.ObjVoStr(sqlRead("Ime_Int_Kart"))
                tImeOrg = Konv.ObjVoStr(sqlRead("ImeOrg"))
            Else
                PrazniTugiSifri()
            End If

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Private Sub SmestiBarKodovi(ByVal sqlReadbark As SqlDataReader)
    End Sub

    ' iscitaj gi parametrite sto ja definiraat Vrednosta na objektot

    Public ReadOnly Property Sifra_Nac() As String
        Get
            Return bSifra_Nac
        End Get
    End Property

    Public Property ImeNac() As String
        Get
            Return bImeNac
        End Get
        Set(ByVal Value As String)
            ' The setters share one pattern: trim the value, compare it with the stored one, and
            ' only on a real change store it and call ObrabCepnat(True). Assigning an equal value
            ' leaves the change state untouched.
            Value = Trim(Value)
            If Value <> bImeNac Then
                bImeNac = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Fisc_Nacin() As String
        Get
            Return bFisc_Nacin
        End Get
        Set(ByVal Value As String)
            ' Unlike most setters, this one does not trim, so " X" and "X" count as different
            ' values.
            If Value <> bFisc_Nacin Then
                bFisc_Nacin = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Interna_Kart() As String
        Get
            Return bInterna_Kart
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bInterna_Kart Then
                bInterna_Kart = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Gotovina() As String
        Get
            Return bGotovina
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bGotovina) <> 0 Then
                bGotovina = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Pec_Na_Prin() As String
        Get
            Return bPec_Na_Prin
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bPec_Na_Prin) <> 0 Then
                bPec_Na_Prin = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Obrazec_Prin() As String
        Get
            Return bObrazec_Prin
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bObrazec_Prin) <> 0 Then
                bObrazec_Prin = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MozePoz() As String
        Get
            Return bMozePoz
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bMozePoz) <> 0 Then
                bMozePoz = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MozeNeg() As String
        Get
            Return bMozeNeg
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bMozeNeg) <> 0 Then
                bMozeNeg = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Poveke_Na_Ska() As String
        Get
            Return bPoveke_Na_Ska
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bPoveke_Na_Ska) <> 0 Then
                bPoveke_Na_Ska = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Samo_Pomalo_Ska() As String
        Get
            Return bSamo_Pomalo_Ska
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bSamo_Pomalo_Ska) <> 0 Then
                bSamo_Pomalo_Ska = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kopii_Na_Prin() As Integer
        Get
            Return bKopii_Na_Prin
        End Get
        Set(ByVal Value As Integer)
            ' Any Integer is accepted, including zero and negative values.
            If Value <> bKopii_Na_Prin Then
                bKopii_Na_Prin = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bSifra_Oe) <> 0 Then
                bSifra_Oe = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Proc_Kamata() As Decimal
        Get
            Return bProc_Kamata
        End Get
        Set(ByVal Value As Decimal)
            ' A decimal comparison, so 5.0 and 5.00 count as equal and do not mark a change.
            If bProc_Kamata <> Value Then
                bProc_Kamata = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only because the value only comes from Smesti. ImeOe below returns tImeOrg in the same
    ''' way.
    ''' </summary>
    ReadOnly Property ImeIntKart() As String
        Get
            Return tImeIntKart
        End Get
    End Property

    ReadOnly Property ImeOe() As String
        Get
            Return tImeOrg
        End Get
    End Property

    Public Property PDA_Ime() As String
        Get
            Return bPDA_Ime
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bPDA_Ime Then
                bPDA_Ime = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KreditDali() As String
        Get
            Return bKreditDali
        End Get
        Set(ByVal Value As String)
            ' Calls the String.Trim method instead of the Trim function, so Value must not be
            ' Nothing here.
            Dim VoShema As String = Value.Trim
            If VoShema <> bKreditDali Then
                bKreditDali = VoShema
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
