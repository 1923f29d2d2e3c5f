' Maps one tariff record, made of a code, a name and a base percent ProcOsn, onto stored
' procedures through the overridden BazaOpstObj hooks. Loading and deleting go through the shared
' sp_PodigniMatic and SP_BrisiMatic procedures with the table name passed as @Tabela. Insert and
' update share the three parameters built by ParamOpst. Smesti reads a row into the fields and,
' unlike its siblings, rethrows read errors. VoRed checks the fields before a save, and the shared
' ImeDaj loads a throwaway instance to return the name.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Public Class BazaTarifi
    Inherits BazaOpstObj

    'ovaa baza pretstavuva bazna baza , pa po dodavanje edno pole od tipot identity
    'i ne go vnesuvame neposredno
    Public Event DodeliOdObj()
    'OK
    Public Overrides Function InternoIme() As String
        Return "Tarifi"
    End Function

    'OK
    Protected Overrides Sub KlucReset()
        bSifra_tar = ""
    End Sub

    'OK
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_tar = Sifra
    End Sub

    'OK
    Public Overrides Sub DrugoReset()
        bImeTarifa = ""
        ' A reset percent of 0 passes VoRed, because only negative values are rejected.
        bProcOsn = 0
    End Sub

    'OK
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    'OK
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTarifa"
            ParamOpst(MojCmd)
        End With
    End Sub

    'OK
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTarifa"
            ParamOpst(MojCmd)
        End With
    End Sub

    'OK
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Tar", bSifra_tar))
            .Parameters.Add(New SqlParameter("@ImeTar", bImeTarifa))
            ' ProcOsn is sent as a Decimal, so the value keeps its fractional digits, for example
            ' 18.5.
            .Parameters.Add(New SqlParameter("@ProcOsn", bProcOsn))
        End With
    End Sub

    'OK
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' The key goes in as @Sifra and the table as "TARIFI" for the generic delete
            ' procedure.
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_tar))
            .Parameters.Add(New SqlParameter("@Tabela", "TARIFI"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Provera As Boolean = False
        Dim TekstGreska As String
        Dim NeVnesMes As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim MesPole As String = modPrv.resTek.GetStrRob("pole")
        TekstGreska = ""

        If Me.eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The checks run in the order name, code, percent, and only the first failure is reported.
        ' With name "X", code "" and ProcOsn -5, only the code message appears.
        If bImeTarifa = "" Then
            TekstGreska = modPrv.resTek.GetStrRob("m-ImeTar")
            ' Provera forces a failure even if a resource lookup returns empty text.
            Provera = True
        ElseIf bSifra_tar = "" Then
            TekstGreska = modPrv.resTek.GetStrRob("m-SifraTar")
            Provera = True
        ElseIf bProcOsn < 0 Then
            TekstGreska = modPrv.resTek.GetStrRob("m-ProcOsn")
            Provera = True
        End If

        If TekstGreska <> "" Or Provera Then
            NasaGreska.Poraka = NeVnesMes + MesPole + TekstGreska
            Return False
        End If
        Return True
    End Function

    'OK
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            'ako e od stored procedure klucot se vadi od tabelata
            'ako e zemeno od Matic table cel row , toa e odma zapisan vo ClavniPodatoci
            If DaliSifra Then bSifra_tar = Convert.ToString(sqlRead.Item("Sifra_Tar")).Trim
            bImeTarifa = Convert.ToString(sqlRead.Item("ImeTar")).Trim
            ' A DBNull percent makes Convert.ToDecimal throw, which the handler below catches.
            bProcOsn = Convert.ToDecimal(sqlRead.Item("ProcOsn"))
        Catch myException As Exception
            MsgBox(myException.Message + myException.Source + myException.GetBaseException.ToString)
            ' After the message box the exception is rethrown, so the caller sees the failed read
            ' instead of silently keeping partial fields.
            Throw
        End Try

    End Sub

    'OK
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_tar As String)
        With MojCmd
            ' SrediSifra brings the code to width 3, and the ByRef write-back gives the caller the
            ' same key the query used.
            pSifra_tar = Convert.ToString(SrediSifra(pSifra_tar, 3))
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New SqlParameter("@Tabela", "Tarifi"))
        End With 'MojCmd
    End Sub

    'OK
    Dim bSifra_tar As String
    Public ReadOnly Property Sifra_Tarifa() As String
        Get
            Return bSifra_tar
        End Get
    End Property

    Dim bImeTarifa As String
    Public Property ImeTarifa() As String
        Get
            Return bImeTarifa
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            If TmpStr <> bImeTarifa Then
                bImeTarifa = TmpStr
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Dim bProcOsn As Decimal
    Public Property ProcOsn() As Decimal
        Get
            Return bProcOsn
        End Get
        Set(ByVal Value As Decimal)
            ' The percent is not trimmed or rounded. Setting the value already stored leaves
            ' ObrabCepnat uncalled.
            If Value <> bProcOsn Then
                bProcOsn = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    'dodadeno pak
    'povikan od DBGrid
    Public Overloads Shared Function ImeDaj(ByVal wSifTar As String) As String
        ' Loads a fresh instance with PodigniOpcii.Postoecki and returns the trimmed name, or ""
        ' when the load fails.
        Dim wGr As New BazaTarifi
        Dim Greska1 As Greski
        If wGr.Podigni(wSifTar, PodigniOpcii.Postoecki, Greska1) Then
            ImeDaj = wGr.ImeTarifa.Trim
        Else
            ImeDaj = ""
        End If
    End Function

End Class
