' Three record classes built on BazaOpstObj: BazaPodOblast, BazaPodgrWeb and BazaPodgrupi. Each
' keeps one record in private fields, fills a SqlCommand's CommandText and parameters for loading,
' inserting, updating and deleting, and copies a read row back into those fields in Smesti. The
' b-prefixed fields are both what the parameter builders send and what Smesti fills. The
' t-prefixed and linked-name fields are only read back, and in two classes only when ImeTugaSifra
' is set. Setters store a value and call ObrabCepnat(True) only when it actually differs, and
' DrugoReset and DodatnoRaise both raise DodeliOdObj so listeners can refresh.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports WTrgP.modPrv
Imports WTrgP.module1

''' <summary>
''' Record class that uses its own stored procedures for every operation rather than the shared
''' SP_PodigniMatic and SP_BrisiMatic used by the other two classes.
''' </summary>
Public Class BazaPodOblast : Inherits BazaOpstObj
    Public Event DodeliOdObj()
    ''' <summary>
    ''' Record key. Outside the class it is read-only, and it is changed only by KlucReset,
    ''' SmestiKluc and Smesti when DaliSifra is true.
    ''' </summary>
    Private bSifra_PodOblast As String
    Private bIme_PodOblast As String
    Private bSifra_Oblast As String
    ''' <summary>
    ''' Name of the linked Oblast. It is filled only from a read row, has no setter, and is never
    ''' sent as a parameter.
    ''' </summary>
    Private tIme_Oblast As String

    Public Overrides Function InternoIme() As String
        Return "PodOblast"
    End Function

    Protected Overrides Sub KlucReset()
        '(kluc (autogenerativen) se resetira od sirenje funkcii dokolku mora tie sama da go setira)
        bSifra_PodOblast = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        '(se povikuva pri brisenje i zacuvuvanje ako ne e autogenerativen klucot)
        bSifra_PodOblast = Sifra
    End Sub

    ''' <summary>
    ''' Clears every non-key field and then raises DodeliOdObj. The key is left untouched, so
    ''' KlucReset is needed as well for a fully empty record.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_PodOblast = ""
        bSifra_Oblast = ""
        tIme_Oblast = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '- vo PotpisNov se podesuvanje SQLCommandot setovanje na komanda i parametri pri nov.zapis
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Insert and update share ParamOpst, so both procedures receive the same three
            ' parameters and differ only in CommandText.
            .CommandText = "sp_ZacuvajPodOblast"
            ParamOpst(MojCmd)
        End With
    End Sub

    '- vo PotpisIzm se podesuvanje SQLCommandot setovanje na komanda i parametri pri edit zapis
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniPodOblast"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Parameters are cleared first because the same command object may already carry
            ' another operation's parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_PodOblast", bSifra_PodOblast))
            .Parameters.Add(New SqlParameter("@Ime_PodOblast", bIme_PodOblast))
            ' An empty Sifra_Oblast is sent as DBNull rather than as an empty string. For example,
            ' "" becomes NULL while "7" stays "7".
            .Parameters.Add(New SqlParameter("@Sifra_Oblast", IIf(bSifra_Oblast = "", System.DBNull.Value, bSifra_Oblast)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        '- se podesuvanje SQLCommandot setovanje na komanda i parametri pri brisenje
        With MojCmd
            ' Deletion needs only the key, and the parameter list is cleared before the key is
            ' added.
            .CommandText = "sp_BrisiPodOblast"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_PodOblast", bSifra_PodOblast))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Greska As String
        Dim ImePole As String = resTek.GetStrRob("nevneseno")
        Dim poleTxt As String = resTek.GetStrRob("pole")
        Greska = ""
        ' An undefined record fails before any field check, with the fixed text "Nedefiniran"
        ' rather than a resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the name is required here. Sifra_Oblast may be empty, and ParamOpst then sends it
        ' as NULL.
        If bIme_PodOblast = "" Then
            Greska = resTek.GetStrRob("Ime")
        End If
        If Greska = "" Then
            Return True
        Else
            ' The message is built from three resource strings: the "nevneseno" text, the "pole"
            ' text and the name of the missing field.
            NasaGreska.Poraka = ImePole + poleTxt + Greska
            Return False
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key column is copied only when DaliSifra is true, so a caller can refill the
            ' other fields without replacing the key in memory.
            If DaliSifra Then bSifra_PodOblast = Konv.ObjVoStr(sqlRead.Item("Sifra_PodOblast")).Trim
            bIme_PodOblast = Konv.ObjVoStr(sqlRead.Item("Ime_PodOblast")).Trim
            bSifra_Oblast = Konv.ObjVoStr(sqlRead.Item("Sifra_Oblast")).Trim
            ' Ime_Oblast is read without any ImeTugaSifra check, so the row set from
            ' sp_PodigniPodOblast must include that column. Otherwise the exception below is
            ' raised at this point.
            tIme_Oblast = Konv.ObjVoStr(sqlRead.Item("Ime_Oblast")).Trim
        Catch Tek As Exception
            ' Errors are shown in a message box and swallowed. Fields assigned before the failing
            ' column keep their new values, and the rest keep their old ones.
            MsgBox(Tek.Message & Tek.Source & Tek.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_PodOblast As String)
        ' The key is ByRef, so the normalized text is also handed back to the caller. It is
        ' replaced by the string form of Konv.ObjVoInt applied to the incoming text.
        pSifra_PodOblast = Konv.ObjVoInt(pSifra_PodOblast).ToString
        ' A key whose integer value is zero or negative, such as "0" or "-3", is replaced with
        ' "99999" before it reaches the procedure.
        If Konv.TxtVoInt(pSifra_PodOblast) <= 0 Then pSifra_PodOblast = "99999"
        With MojCmd
            .CommandText = "sp_PodigniPodOblast"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_PodOblast", pSifra_PodOblast))
        End With
    End Sub

    ReadOnly Property Sifra_PodOblast() As String
        Get
            Sifra_PodOblast = bSifra_PodOblast
        End Get
    End Property

    Property Ime_PodOblast() As String
        Get
            Ime_PodOblast = bIme_PodOblast
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before comparing, so assigning " Abc " when the field holds
            ' "Abc" changes nothing and does not call ObrabCepnat.
            Dim NovaVrednost As String = Trim(Value)
            If NovaVrednost <> bIme_PodOblast Then
                bIme_PodOblast = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property Sifra_Oblast() As String
        Get
            Sifra_Oblast = bSifra_Oblast
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String = Trim(Value)
            If NovaVrednost <> bSifra_Oblast Then
                bSifra_Oblast = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ReadOnly Property Ime_Oblast() As String
        Get
            Ime_Oblast = tIme_Oblast
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh instance and loads it with PodigniOpcii.Postoecki, returning the trimmed
    ''' name. When Podigni returns false the result is "". The instance's fields are not visible to
    ''' the caller.
    ''' </summary>
    Overloads Shared Function ImeDaj(ByVal wSifPodOblast As String) As String
        Dim NasaGreska As Greski
        Dim PomBaza As New BazaPodOblast
        If PomBaza.Podigni(wSifPodOblast, PodigniOpcii.Postoecki, NasaGreska) Then
            ImeDaj = PomBaza.Ime_PodOblast.Trim
        Else
            ImeDaj = ""
        End If
    End Function

End Class

''' <summary>
''' Record class whose load and delete go through the shared SP_PodigniMatic and SP_BrisiMatic with
''' the table name "PodgrWeb". Insert and update use their own procedures.
''' </summary>
Public Class BazaPodgrWeb : Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Private bSifra_PodgrWeb As String
    Private bIme_PodgrWeb As String
    Private bSifra_GrWeb As String
    ''' <summary>
    ''' Linked group name. It is filled only by Smesti when ImeTugaSifra is set, is cleared by
    ''' PrazniTugiSifri, and is never sent on save.
    ''' </summary>
    Private Ime_GrupaWeb As String

    Public Overrides Function InternoIme() As String
        Return "PodgrWeb"
    End Function

    Protected Overrides Sub KlucReset()
        '(kluc (autogenerativen) se resetira od sirenje funkcii dokolku mora tie sama da go setira)
        bSifra_PodgrWeb = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        '(se povikuva pri brisenje i zacuvuvanje ako ne e autogenerativen klucot)
        bSifra_PodgrWeb = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bIme_PodgrWeb = ""
        bSifra_GrWeb = ""
        ' The linked name is cleared through PrazniTugiSifri, the same helper Smesti uses when
        ' ImeTugaSifra is off.
        PrazniTugiSifri()
        RaiseEvent DodeliOdObj()
    End Sub

    Private Sub PrazniTugiSifri()
        Ime_GrupaWeb = "" ' tuga sifra od matic.tabela corr. so Sifra_GrWeb
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '- vo ParamPodigni se podesuvanje SQLCommandot setovanje na komanda i parametri pri citanje
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_PodgrWeb As String)
        With MojCmd
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            ' The shared load procedure picks its table from @Tabela, so this string must stay in
            ' step with the table the procedure knows.
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_PodgrWeb))
            .Parameters.Add(New SqlParameter("@Tabela", "PodgrWeb"))
            ' @ImeTugaSifra is added only under the same flag that makes Smesti read Ime_GrWeb.
            ' The two must change together, or Smesti reads a column that was not requested.
            If ImeTugaSifra Then .Parameters.Add(New SqlParameter("@ImeTugaSifra", "D"))
        End With
    End Sub

    '- vo PotpisNov se podesuvanje SQLCommandot setovanje na komanda i parametri pri nov.zapis
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPodgrWeb"
            ParamOpst(MojCmd)
        End With
    End Sub

    '- vo PotpisIzm se podesuvanje SQLCommandot setovanje na komanda i parametri pri edit zapis
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPodgrWeb"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Unlike BazaPodOblast, the group code is sent as-is, so an empty code goes out as an empty
    ''' string rather than NULL.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_PodgrWeb", bSifra_PodgrWeb))
            .Parameters.Add(New SqlParameter("@Ime_PodgrWeb", bIme_PodgrWeb))
            .Parameters.Add(New SqlParameter("@Sifra_GrWeb", bSifra_GrWeb))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        '- se podesuvanje SQLCommandot setovanje na komanda i parametri pri brisenje
        With MojCmd
            ' Deletion goes through the shared procedure, identified by key plus table name. No
            ' Parameters.Clear is done here, unlike ParamBrisi in BazaPodOblast.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_PodgrWeb))
            .Parameters.Add(New SqlParameter("@Tabela", "PodgrWeb"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Greska As String
        Dim ImePole As String = resTek.GetStrRob("nevneseno")
        Dim poleTxt As String = resTek.GetStrRob("pole")
        Greska = ""
        ' An undefined record fails before any field check.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' ElseIf means only the first missing field is reported. A record missing both the name
        ' and the group code reports only the name.
        If bIme_PodgrWeb = "" Then
            Greska = resTek.GetStrRob("m-ime_podgrweb")
        ElseIf bSifra_GrWeb.Trim = "" Then
            Greska = resTek.GetStrRob("m-sif_grweb")
        End If
        If Greska = "" Then
            Return True
        Else
            NasaGreska.Poraka = ImePole + poleTxt + Greska
            Return False
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key and the name are trimmed as they are read, but Sifra_GrWeb below is stored
            ' exactly as Konv.ObjVoStr returns it.
            If DaliSifra Then bSifra_PodgrWeb = Convert.ToString(sqlRead.Item(("Sifra_PodgrWeb"))).Trim
            bIme_PodgrWeb = Convert.ToString(sqlRead.Item(("Ime_PodgrWeb"))).Trim
            bSifra_GrWeb = Konv.ObjVoStr(sqlRead.Item("Sifra_GrWeb"))
            ' The linked name is read only when it was requested in ParamPodigni. Otherwise any
            ' earlier value is cleared, so a stale name from a previous load does not remain.
            If ImeTugaSifra Then
                Ime_GrupaWeb = Konv.ObjVoStr(sqlRead.Item("Ime_GrWeb"))
            Else
                PrazniTugiSifri()
            End If
        Catch Tek As Exception
            MsgBox(Tek.Message & Tek.Source & Tek.GetBaseException.ToString)
        End Try
    End Sub

    ReadOnly Property Sifra_PodgrWeb() As String
        Get
            Sifra_PodgrWeb = bSifra_PodgrWeb
        End Get
    End Property

    Property Ime_PodgrWeb() As String
        Get
            Ime_PodgrWeb = bIme_PodgrWeb
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String = Trim(Value)
            If NovaVrednost <> bIme_PodgrWeb Then
                bIme_PodgrWeb = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property Sifra_GrWeb() As String
        Get
            Sifra_GrWeb = bSifra_GrWeb
        End Get
        Set(ByVal Value As String)
            ' No trimming here, so " 5" and "5" count as different values and ObrabCepnat is
            ' called.
            If Value <> bSifra_GrWeb Then
                bSifra_GrWeb = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ReadOnly Property ImeGrupaWeb() As String
        Get
            ImeGrupaWeb = Ime_GrupaWeb
        End Get
    End Property
End Class

''' <summary>
''' Record class with ordering periods, margins, a planned price, stock percentages and links to a
''' group and a web subgroup. Load and delete go through the shared procedures with the table names
''' "Podgrupi" and "PODGRUPI".
''' </summary>
Public Class BazaPodgrupi : Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Private bSifra_Podg As String
    Private bImePodg As String
    Private bImePodg2 As String
    Private bSifGru As String
    Private bPeriodNar As Integer       '11012007
    Private bPeriodSigurn As Integer    '11012007
    Private bMarzaGol As Decimal
    Private bMarzaMal As Decimal
    Private bPlanska_Cena As Decimal    '11012007
    Private bSifra_PodgrWeb As String    '14072007
    ''' <summary>
    ''' Stock percentages. A value of 0 is sent as NULL, so zero cannot be stored separately from no
    ''' value.
    ''' </summary>
    Private bProcMinZal As Decimal    '24122007
    Private bProcMaxZal As Decimal    '24122007
    ''' <summary>
    ''' Linked names filled only when ImeTugaSifra is set. They are never sent on save.
    ''' </summary>
    Private tImeGrupa As String
    Private tImePodgrWeb As String '14072007
    ''' <summary>
    ''' Group margin. It is read and saved like a b-field, but it is cleared in PrazniTugiSifri
    ''' together with the linked names.
    ''' </summary>
    Private bGrpMarza As Integer    '09112007

    Public Overrides Function InternoIme() As String
        Return "Podgrupi"
    End Function

    Protected Overrides Sub KlucReset()
        '(kluc (autogenerativen) se resetira od sirenje funkcii dokolku mora tie sama da go setira)
        bSifra_Podg = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        '(se povikuva pri brisenje i zacuvuvanje ako ne e autogenerativen klucot)
        bSifra_Podg = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImePodg = ""
        bImePodg2 = ""
        bSifGru = ""
        bPeriodNar = 0
        bPeriodSigurn = 0
        bMarzaGol = 0
        bMarzaMal = 0
        bPlanska_Cena = 0
        bSifra_PodgrWeb = ""
        bProcMinZal = 0
        bProcMaxZal = 0
        ' Clearing goes through PrazniTugiSifri, which also sets bGrpMarza to 0, so a reset clears
        ' the group margin as well.
        PrazniTugiSifri()
        RaiseEvent DodeliOdObj()
    End Sub

    Private Sub PrazniTugiSifri()
        tImeGrupa = "" ' tuga sifra od matic.tabela corr. so Sifra_Gr
        tImePodgrWeb = "" ' tuga sifra od matic.tabela corr. so Sifra_PodgrWeb
        bGrpMarza = 0
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '- vo ParamPodigni se podesuvanje SQLCommandot setovanje na komanda i parametri pri citanje
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_pod As String)
        With MojCmd
            ' When the parameter AlfaPodgrupa is "D", keys are treated as free text and only
            ' trimmed. Otherwise they go through TekProm.SrediSifra with length 6 and the integer
            ' check below.
            If TekParam.AlfaPodgrupa = "D" Then
                pSifra_pod = pSifra_pod.Trim
            Else
                pSifra_pod = Convert.ToString(TekProm.SrediSifra(pSifra_pod, 6))
                ' A numeric-mode key whose integer value is zero or negative is replaced with
                ' "999999". Because the parameter is ByRef, the caller sees the replaced key.
                If Konv.TxtVoInt(pSifra_pod) <= 0 Then pSifra_pod = "999999"
            End If
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_pod))
            .Parameters.Add(New SqlParameter("@Tabela", "Podgrupi"))
            ' @ImeTugaSifra is added only under the same flag that makes Smesti read Ime_Gr and
            ' Ime_PodgrWeb. The two must change together.
            If ImeTugaSifra Then .Parameters.Add(New SqlParameter("@ImeTugaSifra", "D"))
        End With
    End Sub

    '- vo PotpisNov se podesuvanje SQLCommandot setovanje na komanda i parametri pri nov.zapis
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPodgrupa"
            ParamOpst(MojCmd)
        End With
    End Sub

    '- vo PotpisIzm se podesuvanje SQLCommandot setovanje na komanda i parametri pri edit zapis
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPodgrupa"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Podg", bSifra_Podg))
            .Parameters.Add(New SqlParameter("@Ime_Podg", bImePodg))
            ' @Ime_Podg2 is taken through the ImePodGr2 property, which returns bImePodg2, so the
            ' value sent is the same field.
            .Parameters.Add(New SqlParameter("@Ime_Podg2", ImePodGr2))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", bSifGru))
            .Parameters.Add(New SqlParameter("@Period_Nar", bPeriodNar))
            .Parameters.Add(New SqlParameter("@Period_Sigurno", bPeriodSigurn))
            .Parameters.Add(New SqlParameter("@Marza_Mal", bMarzaMal))
            .Parameters.Add(New SqlParameter("@Marza_Gol", bMarzaGol))
            .Parameters.Add(New SqlParameter("@Planska_Cena", bPlanska_Cena))
            ' A blank or whitespace-only web subgroup code is sent as NULL. Any other value is
            ' sent untrimmed.
            .Parameters.Add(New SqlParameter("@Sifra_PodgrWeb", IIf(bSifra_PodgrWeb.Trim = "", DBNull.Value, bSifra_PodgrWeb))) '14072007
            .Parameters.Add(New SqlParameter("@Grupa_Marza", bGrpMarza))  '09112007
            ' A zero percentage becomes DBNull. For example, 0 is sent as NULL and 12.5 is sent as
            ' 12.5.
            .Parameters.Add(New SqlParameter("@Proc_MinZal", IIf(bProcMinZal = 0, DBNull.Value, bProcMinZal))) '24122007
            .Parameters.Add(New SqlParameter("@Proc_MaxZal", IIf(bProcMaxZal = 0, DBNull.Value, bProcMaxZal))) '24122007
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        '- se podesuvanje SQLCommandot setovanje na komanda i parametri pri brisenje
        With MojCmd
            ' The shared delete procedure receives the table name in upper case here, while load
            ' passes "Podgrupi". No Parameters.Clear is done before the two parameters are added.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Podg))
            .Parameters.Add(New SqlParameter("@Tabela", "PODGRUPI"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Greska As String
        Dim ImePole As String = resTek.GetStrRob("nevneseno")
        Dim poleTxt As String = resTek.GetStrRob("pole")
        Greska = ""
        ' An undefined record fails before any field check.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' The name is checked first and the group code second. Only one missing field is reported,
        ' even if both are empty.
        If bImePodg = "" Then
            Greska = resTek.GetStrRob("m-ImePodGr")
        ElseIf bSifGru = "" Then
            Greska = resTek.GetStrRob("m-SifGr")
        End If
        If Greska = "" Then
            Return True
        Else
            NasaGreska.Poraka = ImePole + poleTxt + Greska
            Return False
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSifra_Podg = Konv.ObjVoStr(sqlRead.Item("Sifra_podg")).Trim
            bImePodg = Konv.ObjVoStr(sqlRead.Item("Ime_Podg")).Trim
            bSifGru = Konv.ObjVoStr(sqlRead.Item("Sifra_gr")).Trim '- tuga sifra od matic.tabela corr. so Sifra_Gr
            bImePodg2 = Konv.ObjVoStr(sqlRead.Item("Ime_Podg2")).Trim
            ' Numeric columns go through Konv.ObjVoInt and Konv.ObjVoDec before they are stored in
            ' the Integer and Decimal fields.
            bPeriodNar = Konv.ObjVoInt(sqlRead.Item("Period_Nar"))
            bPeriodSigurn = Konv.ObjVoInt(sqlRead.Item("Period_Sigurno"))
            bMarzaMal = Konv.ObjVoDec(sqlRead.Item("Marza_Mal"))
            bMarzaGol = Konv.ObjVoDec(sqlRead.Item("Marza_Gol"))
            bPlanska_Cena = Konv.ObjVoDec(sqlRead.Item("Planska_Cena")) '11012007
            ' The web subgroup code is kept untrimmed. ParamOpst later treats a whitespace-only
            ' code as empty.
            bSifra_PodgrWeb = Konv.ObjVoStr(sqlRead.Item("Sifra_PodgrWeb")) '14072007
            bGrpMarza = Konv.ObjVoInt(sqlRead.Item("Grupa_Marza"))  '09112007
            bProcMinZal = Konv.ObjVoDec(sqlRead.Item("Proc_MinZal")) '24122007
            bProcMaxZal = Konv.ObjVoDec(sqlRead.Item("Proc_MaxZal")) '24122007
            ' Linked names are read only when ImeTugaSifra was also used to request them in
            ' ParamPodigni.
            If ImeTugaSifra Then
                tImeGrupa = Konv.ObjVoStr(sqlRead.Item("Ime_Gr"))
                tImePodgrWeb = Konv.ObjVoStr(sqlRead.Item("Ime_PodgrWeb"))
            Else
                ' Only the linked names are cleared here, so Grupa_Marza read above is kept
                ' when ImeTugaSifra is off.
                tImeGrupa = ""
                tImePodgrWeb = ""
            End If
        Catch Tek As Exception
            ' Errors are shown in a message box and swallowed. Fields already assigned keep their
            ' new values, and the rest keep their old ones.
            MsgBox(Tek.Message & Tek.Source & Tek.GetBaseException.ToString)
        End Try
    End Sub

    ReadOnly Property Sifra_Podg() As String
        Get
            Sifra_Podg = bSifra_Podg
        End Get
    End Property

    ''' <summary>
    ''' Trimmed before comparing, so surrounding spaces alone never mark the record as changed.
    ''' </summary>
    Property ImePodGr() As String
        Get
            ImePodGr = bImePodg
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String
            NovaVrednost = Trim(Value)
            If NovaVrednost <> bImePodg Then
                bImePodg = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property ImePodGr2() As String
        Get
            ImePodGr2 = bImePodg2
        End Get
        Set(ByVal Value As String)
            ' This setter does not trim, unlike ImePodGr, so a value differing only by outer
            ' spaces is stored and ObrabCepnat is called.
            If Value <> bImePodg2 Then
                bImePodg2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property Sifra_Gru() As String
        Get
            Sifra_Gru = bSifGru
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String
            NovaVrednost = Trim(Value)
            If NovaVrednost <> bSifGru Then
                bSifGru = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each numeric setter calls ObrabCepnat(True) only when the new value differs from the stored
    ''' one.
    ''' </summary>
    Property PeriodNar() As Integer
        Get
            PeriodNar = bPeriodNar
        End Get
        Set(ByVal Value As Integer)
            If Value <> bPeriodNar Then
                bPeriodNar = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property PeriodSigurn() As Integer
        Get
            PeriodSigurn = bPeriodSigurn
        End Get
        Set(ByVal Value As Integer)
            If Value <> bPeriodSigurn Then
                bPeriodSigurn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property MarzaMal() As Decimal
        Get
            MarzaMal = bMarzaMal
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bMarzaMal Then
                bMarzaMal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property MarzaGol() As Decimal
        Get
            MarzaGol = bMarzaGol
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bMarzaGol Then
                bMarzaGol = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property Planska_Cena() As Decimal '11012007
        Get
            Planska_Cena = bPlanska_Cena
        End Get
        Set(ByVal Value As Decimal)
            If (Value <> bPlanska_Cena) Then
                bPlanska_Cena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property Sifra_PodgrWeb() As String '14072007
        Get
            Return bSifra_PodgrWeb
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_PodgrWeb Then
                bSifra_PodgrWeb = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The only setter for a linked name. ParamOpst does not send tImeGrupa, so a change here stays
    ''' in memory while still calling ObrabCepnat.
    ''' </summary>
    Property ImeGrupa() As String
        Get
            Return tImeGrupa
        End Get
        Set(ByVal Value As String)
            If Value <> tImeGrupa Then
                tImeGrupa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ReadOnly Property ImePodgrWeb() As String '14072007
        Get
            Return tImePodgrWeb
        End Get
    End Property

    ''' <summary>
    ''' The value set here is also cleared by DrugoReset through PrazniTugiSifri.
    ''' </summary>
    Property GrpMarza() As Integer '09112007
        Get
            Return bGrpMarza
        End Get
        Set(ByVal Value As Integer)
            If Value <> bGrpMarza Then
                bGrpMarza = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property ProcMinZal() As Decimal '24122007
        Get
            Return bProcMinZal
        End Get
        Set(ByVal Value As Decimal)
            If (Value <> bProcMinZal) Then
                bProcMinZal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property ProcMaxZal() As Decimal '24122007
        Get
            Return bProcMaxZal
        End Get
        Set(ByVal Value As Decimal)
            If (Value <> bProcMaxZal) Then
                bProcMaxZal = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns "" for a blank key without running a query. The key is passed as given, without the
    ''' trimming, padding or "999999" replacement done in ParamPodigni.
    ''' </summary>
    Overloads Shared Function ImeDaj(ByVal wSifPgr As String) As String
        Dim sqlRead As SqlDataReader
        Dim cmdTekren As New SqlCommand
        ImeDaj = ""
        If wSifPgr.Trim <> "" Then
            Try
                With cmdTekren
                    ' Uses the shared connection cn directly instead of an instance. The
                    ' connection must already be open when this is called.
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", wSifPgr))
                    .Parameters.Add(New SqlParameter("@Tabela", "Podgrupi"))
                    sqlRead = .ExecuteReader
                End With
                With sqlRead
                    ' If several rows come back, the last row's name wins. With no rows, the
                    ' result stays "".
                    Do While .Read
                        ImeDaj = Konv.ObjVoStr(sqlRead.Item("Ime_Podg"))
                    Loop
                    .Close()
                End With
            Catch Tek As Exception
                ' On any error the reader is closed if it was opened, and the exception is
                ' swallowed. The function then returns "" or whatever name it had already read.
                If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns the group code through wSifGr as well as the name. Both are "" when the load fails,
    ''' because wSifGr is cleared before Podigni runs.
    ''' </summary>
    Overloads Shared Function ImeDaj(ByVal wSifPgr As String, ByRef wSifGr As String) As String
        Dim NasaGreska As Greski
        Dim PomBaza As New BazaPodgrupi
        wSifGr = ""
        ' Loads through a fresh instance with PodigniOpcii.Postoecki, so the key handling in
        ' ParamPodigni applies here, unlike the one-argument overload.
        If PomBaza.Podigni(wSifPgr, PodigniOpcii.Postoecki, NasaGreska) Then
            wSifGr = PomBaza.Sifra_Gru
            ImeDaj = PomBaza.ImePodGr.Trim
        Else
            ImeDaj = ""
        End If
    End Function

End Class
