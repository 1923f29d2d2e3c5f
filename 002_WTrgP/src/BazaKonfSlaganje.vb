''' <summary>
''' Holds one configuration record keyed by a single text code, SifSlag. Each record carries a name
''' and two parallel column definitions; fields ending in 1 and 2 describe the first and second
''' column. Its Overrides give BazaOpstObj the row mapping in Smesti and a load command through the
''' shared sp_PodigniMatic procedure, which is told the table name. The key is readable only; it is
''' set through SmestiKluc or by Smesti during a load. Each data property setter calls
''' ObrabCepnat(True) when the new value differs, and DodeliOdObj tells listeners when the values
''' have been refreshed or cleared.
''' </summary>
Public Class BazaKonfSlaganje
    Inherits BazaOpstObj

    '-  -  -  -  -  -  -  -  -  -  H e I J V e N T i  -  -  -  -  -  -  -  -  -  -  '
    Public Event DodeliOdObj()


    '-  -  -  -  -  -  -  -  -  -  -  Z B i R  -  -  -  -  -  -  -  -  -  -  -  -  '
    Public Overrides Function InternoIme() As String
        Return "KonfSlaganje"
    End Function
    '- - - - - - -  Vrednosti od sql - - - - - - - - - -  -  -  - -  -  -  -  -  - '
    'Kluc
    Private bSifSlag As String

    'Drugi
    Private bImeSlag As String
    Private bTipKolona1 As String
    Private bTipKolona2 As String
    ''' <summary>
    ''' The two percentages are Decimal and reset to 0, unlike the string fields, which reset to "".
    ''' </summary>
    Private bProcent1 As Decimal
    Private bProcent2 As Decimal
    Private bNaslovKolona1 As String
    Private bKonto1 As String
    Private bPrometSaldo1 As String
    Private bPresmStapka1 As String
    Private bNaslovKolona2 As String
    Private bKonto2 As String
    Private bPrometSaldo2 As String
    Private bPresmStapka2 As String

    '-  Procedure so opsta namena  -  -  -  -  -  -  -  -  -  -  -  -  -  -  -  - '
    'Funkcija koja vrakja na kluc poleto prazen string
    Protected Overrides Sub KlucReset()
        bSifSlag = ""
    End Sub

    'Funkcija koja go smestuva kluc poleto
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The code is stored exactly as given, without the trimming that Smesti applies to the
        ' same field.
        bSifSlag = Sifra
    End Sub

    'Funkcija koja vrakja na site drugi poleta prazen string
    Public Overrides Sub DrugoReset()
        bImeSlag = ""
        bTipKolona1 = ""
        bTipKolona2 = ""
        bProcent1 = 0
        bProcent2 = 0
        bNaslovKolona1 = ""
        bKonto1 = ""
        bPrometSaldo1 = ""
        bPresmStapka1 = ""
        bNaslovKolona2 = ""
        bKonto2 = ""
        bPrometSaldo2 = ""
        bPresmStapka2 = ""
        ' This DrugoReset raises DodeliOdObj itself, so listeners see the cleared values right
        ' away; BazaKonfCeni's version does not.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '-  -  -  Procedura za setiranje na Param.  -  -  -  -  -  -  -  -  -  -  -  - '
    'Parametri pri dodavanje 
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

    End Sub

    'Parametri pri aziranje 
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

    End Sub

    'Parametri zaednicki za dodavanje i azuriranje 
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clears the command and sends only the key, as text, under @Sifra_Slag.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Slag", bSifSlag))
        End With
    End Sub

    'Parametri pri brisenje 
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

    End Sub

    '-  Za azuriranje i dodavanje  -  -  -  -  -  -  -  -  -  -  -  -  -  -  -  - '
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim poraka_nevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim poraka_pole As String = modPrv.resTek.GetStrRob("pole")
        Dim Odg As String = ""

        ' An object in the Nedefiniran state is rejected with that literal message in NasaGreska.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If Odg <> "" Then
            NasaGreska.Poraka = poraka_nevneseno & poraka_pole & Odg
            Return False
        End If

        Return True
    End Function

    '-  -  Procedura za setiranje na vrednosti od baza = = = = = = = = = = = = = -  '
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                ' The key column is read only when DaliSifra is True, and trailing or leading
                ' spaces are removed so comparisons against SifSlag match.
                bSifSlag = Convert.ToString(sqlRead("Sifra_Slag")).Trim
            End If
            ' Every text column is trimmed after Konv.ObjVoStr; the percentages go through
            ' Konv.ObjVoDec instead.
            bImeSlag = Konv.ObjVoStr(sqlRead("ImeSlag")).Trim
            bTipKolona1 = Konv.ObjVoStr(sqlRead("TipKolona1")).Trim
            bTipKolona2 = Konv.ObjVoStr(sqlRead("TipKolona2")).Trim
            bProcent1 = Konv.ObjVoDec(sqlRead("Procent1"))
            bProcent2 = Konv.ObjVoDec(sqlRead("Procent2"))
            bNaslovKolona1 = Konv.ObjVoStr(sqlRead("NaslovKolona1")).Trim
            bKonto1 = Konv.ObjVoStr(sqlRead("Konto1")).Trim
            bPrometSaldo1 = Konv.ObjVoStr(sqlRead("PrometSaldo1")).Trim
            bPresmStapka1 = Konv.ObjVoStr(sqlRead("PresmStapka1")).Trim
            bNaslovKolona2 = Konv.ObjVoStr(sqlRead("NaslovKolona2")).Trim
            bKonto2 = Konv.ObjVoStr(sqlRead("Konto2")).Trim
            bPrometSaldo2 = Konv.ObjVoStr(sqlRead("PrometSaldo2")).Trim
            bPresmStapka2 = Konv.ObjVoStr(sqlRead("PresmStapka2")).Trim
        Catch myException As Exception
            ' The error is shown in a message box and not rethrown, so fields assigned before the
            ' failing column keep their new values.
            MsgBox(myException.Message + myException.Source + myException.GetBaseException().ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_anal As String)
        With MojCmd
            ' Loading goes through the shared sp_PodigniMatic procedure with the key as @Sifra.
            ' @Tabela = "KonfSlaganje", the same text InternoIme returns.
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_anal))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KonfSlaganje"))
        End With
    End Sub

    '-  -  -  -  -  -  -  -  -  -  P r o p e r t y ' s -  -  -  -  -  -  -  -  -  '
    Public ReadOnly Property SifSlag() As String
        Get
            Return bSifSlag
        End Get
    End Property
    Public Property ImeSlag() As String
        Get
            Return bImeSlag
        End Get
        Set(ByVal Value As String)
            ' Assigning an equal value does nothing; only a real change calls ObrabCepnat(True).
            If Value <> bImeSlag Then
                bImeSlag = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TipKolona1() As String
        Get
            Return bTipKolona1
        End Get
        Set(ByVal Value As String)
            If Value <> bTipKolona1 Then
                bTipKolona1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TipKolona2() As String
        Get
            Return bTipKolona2
        End Get
        Set(ByVal Value As String)
            If Value <> bTipKolona2 Then
                bTipKolona2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Procent1() As Decimal
        Get
            Return bProcent1
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal comparison ignores trailing zeros, so setting 5.00 when 5.0 is stored counts
            ' as no change and ObrabCepnat is not called.
            If Value <> bProcent1 Then
                bProcent1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Procent2() As Decimal
        Get
            Return bProcent2
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bProcent2 Then
                bProcent2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NaslovKolona1() As String
        Get
            Return bNaslovKolona1
        End Get
        Set(ByVal Value As String)
            If Value <> bNaslovKolona1 Then
                bNaslovKolona1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Konto1() As String
        Get
            Return bKonto1
        End Get
        Set(ByVal Value As String)
            If Value <> bKonto1 Then
                bKonto1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PrometSaldo1() As String
        Get
            Return bPrometSaldo1
        End Get
        Set(ByVal Value As String)
            If Value <> bPrometSaldo1 Then
                bPrometSaldo1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PresmStapka1() As String
        Get
            Return bPresmStapka1
        End Get
        Set(ByVal Value As String)
            If Value <> bPresmStapka1 Then
                bPresmStapka1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property NaslovKolona2() As String
        Get
            Return bNaslovKolona2
        End Get
        Set(ByVal Value As String)
            If Value <> bNaslovKolona2 Then
                bNaslovKolona2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Konto2() As String
        Get
            Return bKonto2
        End Get
        Set(ByVal Value As String)
            If Value <> bKonto2 Then
                bKonto2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property PrometSaldo2() As String
        Get
            Return bPrometSaldo2
        End Get
        Set(ByVal Value As String)
            If Value <> bPrometSaldo2 Then
                bPrometSaldo2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PresmStapka2() As String
        Get
            Return bPresmStapka2
        End Get
        Set(ByVal Value As String)
            If Value <> bPresmStapka2 Then
                bPresmStapka2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
