''' <summary>
''' Extends BazaMagStavr with a DokRabNal header record tied to the document by DokrID, holding a
''' type, a group, three optional codes, bRabNalID and the number bBrojRabN. Loading asks
''' SP_PodigniDokRabNalDokrId whether a header number exists, keeps the answer in bImaseRabN, then
''' loads the items through UnvPodigniMagStavr. Saving inserts a header only when bImaseRabN is
''' False. Updating runs CistoCistoBrisiDodatno and the save path before the update procedure.
''' Deleting removes the header before the base cleanup. Every property setter calls
''' ObrabCepnat(True) only when the value actually changes.
''' </summary>
Public Class BazaMagDokRabNal
    Inherits BazaMagStavr

#Region " Vnatresni Atributi "
    Private bTipRabStav As String
    Private bGrupaDokRab As Integer

    Private bSifraRab As String
    Private bSifraMas As String
    Private bSifraSmena As String

    ''' <summary>
    ''' bImaseRabN says whether a header number was found; it starts True after a reset and is
    ''' recomputed on every load.
    ''' </summary>
    Private bRabNalID As Integer
    Private bBrojRabN As String
    Private bImaseRabN As Boolean
#End Region

    Public Overrides Function InternoIme() As String
        Return "DokRabNal"
    End Function

    ''' <summary>
    ''' The base reset runs first, then the header fields are cleared. bImaseRabN is set True, so a
    ''' save before any load inserts no header.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        MyBase.DrugoReset()
        bTipRabStav = ""
        bGrupaDokRab = 0
        bSifraRab = ""
        bSifraMas = ""
        bSifraSmena = ""

        bRabNalID = 0
        bBrojRabN = ""
        bImaseRabN = True
    End Sub

#Region " PodigniVoPodKlasa - Podigni  Dodatno "
    Protected Overrides Sub PodigniVoPodKlasaDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim NovDokID As Integer
        Dim cmdZemiBroj As New SqlClient.SqlCommand
        Dim Uspesno As Boolean
        Try
            With cmdZemiBroj
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniDokRabNalDokrId"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", SqlDbType.Int))
                .Parameters("@Broj_RabN").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                ' The procedure's return value comes back in @Greska and the number in the
                ' @Broj_RabN output. A return of 0 counts as success; any other value leaves
                ' bImaseRabN False.
                NovDokID = Convert.ToInt32(.Parameters("@Greska").Value)

                bImaseRabN = True
                If NovDokID = 0 Then
                    Uspesno = True

                    ' A null number leaves bBrojRabN as it was. The check that follows decides the
                    ' flag from the held value alone, so a number kept from before still sets it
                    ' True.
                    If .Parameters("@Broj_RabN").Value Is DBNull.Value Then
                        bImaseRabN = False
                    Else
                        bBrojRabN = Convert.ToString(.Parameters("@Broj_RabN").Value)
                    End If
                    If bBrojRabN = "" Then bImaseRabN = False Else bImaseRabN = True
                Else
                    Uspesno = False
                    bImaseRabN = False
                End If
            End With
            ' Items load after the header lookup whatever its return code was.
            UnvPodigniMagStavr(cnTek, DokrID, MagStavr)
        Catch Ex As Exception
            Uspesno = False
            ' Errors are shown to the user and then rethrown, so the caller does not go on as if the
            ' load had finished.
            MessageBox.Show(Ex.GetBaseException().ToString & " " & Ex.Message)
            Throw
        End Try
    End Sub
#End Region

#Region " Zacuvaj - Izmeni - Brisi  Dodatno "
    Protected Overrides Function ZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Only a document without a header number gets a header row inserted;
        ' CistoZacuvajExtraDodatno runs in both cases and its result is returned.
        If bImaseRabN = False Then
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajDokRabNal"
                ParamKluc(MojCmd)
                ParamOpst(MojCmd)
                .ExecuteNonQuery()
            End With
        End If

        Return CistoZacuvajExtraDodatno(MojCmd)
    End Function
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        MojCmd.Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrID))
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@RabNalID", bRabNalID))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum_dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", bTipRabStav))
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_DokRab", bGrupaDokRab))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", Opis))

            ' An empty code is sent as DBNull. IIf evaluates both branches, which has no side
            ' effects here because both are plain values.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", IIf(bSifraRab = "", DBNull.Value, bSifraRab)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", IIf(bSifraMas = "", DBNull.Value, bSifraMas)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", IIf(bSifraSmena = "", DBNull.Value, bSifraSmena)))

        End With
    End Sub

    Protected Overrides Function IzmeniExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' CistoCistoBrisiDodatno runs first, then ZacuvajExtraDodatno, which inserts a header when
        ' bImaseRabN is False, before sp_IzmeniDokRabNal runs with the same parameters. The
        ' results of both inner calls are ignored and True is returned.
        CistoCistoBrisiDodatno(MojCmd)
        ZacuvajExtraDodatno(MojCmd)
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_IzmeniDokRabNal"
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' The header is deleted by DokrID before CistoCistoBrisiDodatno runs.
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_BrisiDokRabNal"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With

        CistoCistoBrisiDodatno(MojCmd)
        Return True
    End Function

#End Region

#Region " Properties "
    Public Property TipRabStav() As String
        Get
            Return bTipRabStav
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not call ObrabCepnat.
            If Value <> bTipRabStav Then
                bTipRabStav = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property GrupaDokRab() As Integer
        Get
            Return bGrupaDokRab
        End Get
        Set(ByVal Value As Integer)
            If Value <> bGrupaDokRab Then
                bGrupaDokRab = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SifraRab() As String
        Get
            Return bSifraRab
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraRab Then
                bSifraRab = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SifraMas() As String
        Get
            Return bSifraMas
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraMas Then
                bSifraMas = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SifraSmena() As String
        Get
            Return bSifraSmena
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraSmena Then
                bSifraSmena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property RabNalId() As Integer
        Get
            Return bRabNalID
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRabNalID Then
                bRabNalID = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property BrojRabN() As String
        Get
            Return bBrojRabN
        End Get
        Set(ByVal Value As String)
            ' Setting BrojRabN leaves bImaseRabN as it is; only a reset and loading change that
            ' flag.
            If Value <> bBrojRabN Then
                bBrojRabN = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region

End Class
