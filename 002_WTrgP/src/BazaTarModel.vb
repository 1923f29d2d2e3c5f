' Maps one tariff-model record, a code and a name, onto stored procedures through the overridden
' BazaOpstObj hooks. Loading and deleting use the shared procedures sp_PodigniMatic and
' SP_BrisiMatic, which receive the table name as @Tabela. Insert and update use their own
' procedures, with the same two parameters that ParamOpst builds. Smesti fills the fields from a
' read row, VoRed checks them before a save, and DodatnoRaise raises DodeliOdObj.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Public Class BazaTarModel
    Inherits BazaOpstObj

    'ovaa baza pretstavuva bazna baza , pa po dodavanje edno pole od tipot identity
    'i ne go vnesuvame neposredno
    Public Event DodeliOdObj()
    'OK
    Public Overrides Function InternoIme() As String
        Return "TarModel"
    End Function

    'OK
    Protected Overrides Sub KlucReset()
        bSifra_TarModel = ""
    End Sub

    'OK
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key is stored exactly as given, with no trim and no SrediSifra normalising.
        bSifra_TarModel = Sifra
    End Sub

    'OK
    Public Overrides Sub DrugoReset()
        ' Only the name is cleared, and no event is raised here.
        bIme_TarModel = ""
    End Sub

    'OK
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    'OK
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTarModel"
            ParamOpst(MojCmd)
        End With
    End Sub

    'OK
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTarModel"
            ParamOpst(MojCmd)
        End With
    End Sub

    'OK
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd

            ' Clearing first means a command reused from an earlier call carries only these two
            ' parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_TarModel", bSifra_TarModel))
            .Parameters.Add(New SqlParameter("@Ime_TarModel", bIme_TarModel))
        End With
    End Sub

    'OK
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' The generic procedure gets the table as data, and the key goes in as @Sifra rather
            ' than @Sifra_TarModel.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_TarModel))
            .Parameters.Add(New SqlParameter("@Tabela", "TarModel"))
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

        ' The name is checked before the code, so when both are empty only the name message is
        ' reported.
        If bIme_TarModel = "" Then
            TekstGreska = modPrv.resTek.GetStrRob("m-imetarmodel")
            ' Provera makes the check fail even when the resource lookup returns empty text, a
            ' case the TekstGreska test alone would let through.
            Provera = True
        ElseIf bSifra_TarModel = "" Then
            TekstGreska = modPrv.resTek.GetStrRob("m-sifratarmodel")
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
            If DaliSifra Then bSifra_TarModel = Convert.ToString(sqlRead.Item("Sifra_TarModel")).Trim
            ' Convert.ToString turns DBNull into an empty string, so a null name loads as "" and
            ' later fails VoRed.
            bIme_TarModel = Convert.ToString(sqlRead.Item("Ime_TarModel")).Trim
        Catch myException As Exception
            ' The exception is shown and swallowed, so a failed read can leave the fields partly
            ' filled.
            MsgBox(myException.Message + myException.Source + myException.GetBaseException.ToString)
        End Try

    End Sub

    'OK
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_TarModel As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' The code is passed unchanged, with no padding, so it must already match the stored
            ' form.
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_TarModel))
            .Parameters.Add(New SqlParameter("@Tabela", "TARMODEL"))
        End With 'MojCmd
    End Sub

    'OK
    Dim bSifra_TarModel As String
    Public ReadOnly Property Sifra_TarModel() As String
        Get
            Return bSifra_TarModel
        End Get
    End Property

    'OK
    Dim bIme_TarModel As String
    Public Property Ime_TarModel() As String
        Get
            Return bIme_TarModel
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            ' The comparison uses the trimmed text, and ObrabCepnat runs only on a real change.
            If TmpStr <> bIme_TarModel Then
                bIme_TarModel = TmpStr
                ObrabCepnat(True)
            End If
        End Set
    End Property


End Class
