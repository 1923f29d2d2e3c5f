' Reads and writes one KreditStatus code-list entry, made of a string code, a name and a
' DaliZatvoren flag, through SQL Server stored procedures. Insert and update use their own
' procedures with all three values. Load and delete go through the generic sp_PodigniMatic and
' SP_BrisiMatic, passing the code and the table name KreditStatus. The code is read-only from
' outside and is set through SmestiKluc or a loaded row, while the name and flag setters trim
' their input and call ObrabCepnat(True) on a change. ImeDaj and DaliZatvorenDaj load a temporary
' instance by code to answer a single question.
Option Strict On
Option Explicit On 

Public Class BazaKreditStatus
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Dim bStatus_Kredit As String
    Dim bImeStatusKredit As String
    Dim bDaliZatvoren As String

    Public Overrides Function InternoIme() As String
        Return "Statusi na kredit"
    End Function

    Protected Overrides Sub KlucReset()
        bStatus_Kredit = ""
    End Sub

    ''' <summary>
    ''' The whole key is this one string code.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bStatus_Kredit = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeStatusKredit = ""
        bDaliZatvoren = ""

        ' Raised after clearing so listeners show the empty name and flag.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKreditStatus"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKreditStatus"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Cleared first, so insert and update both send exactly the code, the name and the
            ' flag.
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Status_Kredit", bStatus_Kredit))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeStatusKredit", bImeStatusKredit))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DaliZatvoren", bDaliZatvoren))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"

            ' The generic delete procedure gets the code together with the table name that selects
            ' the table.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bStatus_Kredit))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "KreditStatus"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim Poraka As String = resTek.GetStrRob("nevneseno")
        Dim izvestuvacPole As String = resTek.GetStrRob("pole")

        Dim MomentalnaPorakaGreska As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The name is checked before the code, so when both are empty only the name message is
        ' reported.
        If Me.bImeStatusKredit = "" Then
            MomentalnaPorakaGreska = resTek.GetStrRob("m-ImeGr")
        ElseIf bStatus_Kredit = "" Then
            MomentalnaPorakaGreska = resTek.GetStrRob("m-SifGr")
        End If

        If MomentalnaPorakaGreska <> "" Then
            NasaGreska.Poraka = Poraka & izvestuvacPole & MomentalnaPorakaGreska
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra = True Then
                ' The code is stored untrimmed, while the name and flag below are trimmed.
                bStatus_Kredit = Convert.ToString(sqlRead("Status_Kredit"))
            End If

            bImeStatusKredit = Convert.ToString(sqlRead("ImeStatusKredit")).Trim
            bDaliZatvoren = Convert.ToString(sqlRead("Dalizatvoren")).Trim

        Catch greska As Exception
            ' The error is shown and swallowed, so the caller still sees the load as done.
            MsgBox(greska.Message & greska.Source & greska.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_tar As String)
        With MojCmd
            ' pSifra_tar is passed ByRef through SifraAdj, so @Sifra gets whatever value SifraAdj
            ' leaves there, and the caller of ParamPodigni sees that value too.
            Sifrovnici.SifraAdj("KreditStatus", pSifra_tar)

            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra_tar))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "KreditStatus"))
        End With
    End Sub

    ReadOnly Property Status_Kredit() As String
        Get
            Return Me.bStatus_Kredit
        End Get
    End Property

    Property ImeStatusKredit() As String
        Get
            Return bImeStatusKredit
        End Get
        Set(ByVal Value As String)
            ' Trimming before the compare means input that differs only in padding does not call
            ' ObrabCepnat.
            Dim trimmed As String = Trim(Value)
            If trimmed <> bImeStatusKredit Then
                bImeStatusKredit = trimmed
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Property DaliZatvoren() As String
        Get
            Return bDaliZatvoren
        End Get
        Set(ByVal Value As String)
            Dim trimmed As String = Trim(Value)
            If trimmed <> bDaliZatvoren Then
                bDaliZatvoren = trimmed
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Shared Function ImeDaj(ByVal wSifKreditStatus As String) As String
        Dim BazaKreditStatus As New BazaKreditStatus

        Dim NasaGreska As Greski

        ' Loaded with Postoecki; when Podigni returns False the result is an empty string.
        If BazaKreditStatus.Podigni(wSifKreditStatus, PodigniOpcii.Postoecki, NasaGreska) = True Then
            Return BazaKreditStatus.ImeStatusKredit.Trim
        Else
            Return ""
        End If
    End Function

    Public Shared Function DaliZatvorenDaj(ByVal wSifKreditStatus As String) As String
        Dim BazaKreditStatus As New BazaKreditStatus

        Dim NasaGreska As Greski

        ' Only a loaded entry whose trimmed flag is exactly "D" gives "D". A missing entry, an
        ' empty flag or any other value such as "d" falls through to "N".
        If BazaKreditStatus.Podigni(wSifKreditStatus, PodigniOpcii.Postoecki, NasaGreska) = True Then
            If BazaKreditStatus.DaliZatvoren = "D" Then
                Return "D"
            End If
        End If

        Return "N"
    End Function


End Class
