Imports System.Data.SqlClient

''' <summary>
''' Privileges of one operator in one warehouse unit, keyed by Sifra_Oe_WHM plus Sifra_Oper. The
''' header save has no data of its own. The privilege rows in bStavki are written by DodatnoNov and
''' DodatnoIzm.
''' </summary>
Public Class BazaWHMPrivOper
    Inherits WTrgP.BazaOpstObj

    'D E L E G A T I
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    'P R I V A T N I   P R O M E N L I V I
    Private bSifOrg As String
    Private bSifOper As String

    Private bStavki() As WHMPrivSta

    Private pSifOrg As String
    Private pSifOper As String

    'F U N K C I I   k o i   g i   p r e p i s u v a a t   n a s l e d e n i t e

    Public Overrides Function InternoIme() As String
        Return "WHMPrivOper"
    End Function

    Protected Overrides Sub KlucReset()
        bSifOrg = ""
        bSifOper = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Only the operator code is stored. The unit code keeps its value.
        bSifOper = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' ReDim to -1 gives an empty array (Length 0, UBound -1), not Nothing, so loops up to
        ' UBound run zero times.
        ReDim bStavki(-1)
        'ova treba da e kako poslednoto, posteno za da gi zema odboj4no prvo promenlivite i
        'dodeli odobj tretira svi interfejs
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    'ovoj delegat treba da funckionira kako cepanje samo za opsta namena
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    '
    'PARAMETRI ZA IZVRSUVANJE NA STORED PROCEDURI
    '
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Both new and edit run this procedure with no parameters. The rows are written in
            ' DodatnoNov and DodatnoIzm.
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

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiWHMPrivOper"
            ParamKluc(MojCmd)
        End With
    End Sub

    '
    'OBRABOTKA NA POVRATNI VREDNOSTI
    '

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Const nn As String = "nevneseno"
        Const pole As String = "pole"
        Dim Nedostaten As String
        Dim strNevneseno As String = resTek.GetStrRob(nn)
        Dim strPole As String = resTek.GetStrRob(pole)

        Nedostaten = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the operator is required. The unit code is not checked here.
        If bSifOper = "" Then
            Nedostaten = modPrv.resTek.GetStrRob("p-operator")
        End If

        If Nedostaten <> "" Then
            NasaGreska.Poraka = strNevneseno & strPole & Nedostaten
            Return False
        End If

        Return True
    End Function

    '
    'OBRABOTI POLINJA
    '
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim brLok As Integer
        brLok = -1

        Try
            ' Only the key is read here, and only when DaliSifra is true. The privilege rows come
            ' from PodigniDodatno.
            If DaliSifra Then
                bSifOrg = Convert.ToString(sqlRead("Sifra_Oe_WHM"))
                bSifOper = Convert.ToString(sqlRead("Sifra_Oper"))
            End If

        Catch expt As Exception
            MsgBox(expt.Message & expt.Source & expt.GetBaseException.ToString)
        End Try
    End Sub

    '
    'PODIGNI DODATNO
    '
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand
        Dim MojDR As SqlClient.SqlDataReader
        Dim brLok As Integer
        Dim brLokMax As Integer

        ' The array starts with 21 slots (0..20) and grows by 100 when full. The 22nd row grows it
        ' to 0..120. At the end it is cut to the rows read, and zero rows leave an empty array.
        brLok = -1
        brLokMax = 20
        ReDim bStavki(brLokMax)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniWHMPrivOper"
            ParamKluc(MojCmd)
        End With
        MojDR = MojCmd.ExecuteReader
        While MojDR.Read
            brLok = brLok + 1

            If brLok > brLokMax Then
                brLokMax = brLokMax + 100
                ReDim Preserve bStavki(brLokMax)
            End If

            ' bStavki(brLok) is an array element, so the With block writes into the stored
            ' structure, not into a copy.
            With bStavki(brLok)
                .ImePriv = Konv.ObjVoStr(MojDR("ImePrivilWHM"))
                .Moze = Konv.ObjVoStr(MojDR("Moze_Vlez"))
                .Opc1 = Konv.ObjVoStr(MojDR("Opc_Spec1"))
                .Opc2 = Konv.ObjVoStr(MojDR("Opc_Spec2"))
            End With
        End While
        MojDR.Close()
        'namesti go brojot spored vitokot
        ReDim Preserve bStavki(brLok)
    End Sub

    '
    'NATMOSFERA ZA PODIGANJE NA PODATOCI
    '
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniWHMPrivOper"
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub

    '
    'I N S E R T   O D   P O D R E D N A T A   S T R U K T U R A
    '
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Rows with an empty ImePriv are skipped. Each row gets its own call, with the key
        ' parameters added again after ParamKluc clears them.
        Dim iDdv As Integer
        With MojCmd
            For iDdv = 0 To UBound(bStavki)
                If bStavki(iDdv).ImePriv <> "" Then
                    .CommandText = "SP_ZacuvajWHMPrivOper"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@ImePrivilWHM", bStavki(iDdv).ImePriv))
                    .Parameters.Add(New SqlParameter("@Moze_Vlez", bStavki(iDdv).Moze))
                    .Parameters.Add(New SqlParameter("@Opc_Spec1", bStavki(iDdv).Opc1))
                    .Parameters.Add(New SqlParameter("@Opc_Spec2", bStavki(iDdv).Opc2))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    '
    'I Z M E N I   O D   P O D R E D N A T A   S T R U K T U R A
    '
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Every row for the key is deleted and then all rows are inserted again. Swapping the
        ' order would delete the new rows.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    '
    'B R I S I   O D   P O D R E D N A T A   S T R U K T U R A
    '
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            ' This is the same procedure that ParamBrisi uses for a full delete.
            .CommandText = "sp_BrisiWHMPrivOper"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    '
    'PARAMETRI NA KLUC I STRUKTURNI PODHMCINJA
    '
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe_WHM", bSifOrg))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", bSifOper))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe_WHM", pSifOrg))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", pSifOper))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOper = "" _
           OrElse bSifOrg = "" Then
            Return False
        End If
        Return True
    End Function

    'delegatot DodeliOdObj (dva pati postoj) e ednoto sigurno mesto kako prominlivive
    'vo ovoj objekt da se izmenat sekvencijalno a ne algoritamski (od aspekt na toa
    'kako treba da se najdat
    Public Overloads Function Podigni(ByRef Sifra_Oper As String, ByRef Sif_Org As String, _
                            ByVal OpcPostoi As PodigniOpcii, _
                            ByRef NasaGreska As Greski) As Boolean

        ' Unlike the location object, no DodeliOdObj is raised after this load.
        pSifOper = Sifra_Oper
        pSifOrg = Sif_Org
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim POKE As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, POKE)
    End Function

    Public Property Sif_Org() As String
        Get
            Return bSifOrg
        End Get
        Set(ByVal Value As String)
            ' Codes are trimmed but not upper-cased. Once both are set, a load starts, so set the
            ' key before the rows.
            bSifOrg = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Oper() As String
        Get
            Return bSifOper
        End Get
        Set(ByVal Value As String)
            bSifOper = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter compares items with Equals, which for a structure compares all four fields.
    ''' </summary>
    Public Structure WHMPrivSta
        Dim ImePriv As String
        Dim Moze As String
        Dim Opc1 As String
        Dim Opc2 As String
    End Structure

    Public Property StavkiPrivil() As WHMPrivSta()
        Get
            ' This is the internal array, not a copy.
            Return bStavki
        End Get
        Set(ByVal Value As WHMPrivSta())
            If Value Is Nothing Then
                ' Nothing is stored as is, not as the empty array that DrugoReset gives.
                bStavki = Nothing
            Else
                Dim brStav, i As Integer

                brStav = UBound(Value)

                'kopija
                Dim kopStavki(brStav) As WHMPrivSta
                ' The array is copied so that later changes to the caller's array do not reach
                ' bStavki.
                Array.Copy(Value, kopStavki, brStav + 1)

                'početok -- raspredel
                If bStavki Is Nothing OrElse kopStavki.Length <> bStavki.Length Then
                    ' A resize without Preserve leaves items whose fields are Nothing, so every
                    ' passed item that is not all Nothing counts as changed.
                    ReDim bStavki(brStav)
                End If

                'proveri
                For i = 0 To brStav
                    If Not kopStavki(i).Equals(bStavki(i)) Then
                        bStavki(i) = kopStavki(i)
                        ' ObrabCepnat is called once per differing item. Passing 3 items where 2
                        ' differ calls it twice.
                        ObrabCepnat(True)
                    End If
                Next
                'kraj
            End If
        End Set
    End Property
End Class
