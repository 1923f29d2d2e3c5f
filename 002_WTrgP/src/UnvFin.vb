' Runs stored procedures that return customer balances, open-invoice counts, per-division limits
' and stock quantities. Each shared method builds a new SqlCommand on cn, adds the inputs,
' declares output parameters, calls ExecuteNonQuery and copies the outputs into ByRef arguments
' through ObjVoDec or ObjVoInt. Exceptions are caught and shown in a message box and never
' rethrown. Callers can detect a failure only through NajdiZalFF, which returns False. No state is
' kept between calls, so the methods can be called in any order once cn is ready.
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Customer finance lookups. All members are Shared, so callers use them without creating an
''' instance.
''' </summary>
Public Class UnvFin

    ''' <summary>
    ''' Balance lookup with no tolerance: it passes 0 for the tolerance days to the shared worker
    ''' below.
    ''' </summary>
    Public Shared Sub SaldoKup(ByVal wSifKup As String, ByVal KaziMuSoPoraka As Boolean, ByRef wSaldo As Decimal, ByRef wSaldoDosp As Decimal)
        SaldoKupSoSiteOpc(wSifKup, KaziMuSoPoraka, wSaldo, wSaldoDosp, 0)
    End Sub

    ''' <summary>
    ''' Common worker for both SaldoKup overloads. It picks the account, calls sp_SaldoKom and
    ''' writes the total and due balances back through the ByRef arguments.
    ''' </summary>
    Private Shared Sub SaldoKupSoSiteOpc(ByVal wSifKup As String, ByVal KaziMuSoPoraka As Boolean, ByRef wSaldo As Decimal, ByRef wSaldoDosp As Decimal, _
    ByVal TolerDenaSaldoDosp As Integer)
        Dim comSaldoKup As New SqlCommand
        Dim wKto As String = ""
        ' Company code "CALNOREL" always uses account 120000. Any other company uses the configured
        ' account, and if that is empty it is sent as NULL below.
        If TekParam.KojaFirma = "CALNOREL" Then wKto = "120000" Else wKto = TekParam.KtoSaldoKup
        Try
            With comSaldoKup
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SaldoKom"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                If wKto = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", wKto))
                End If
                ' The tolerance in days goes through unchanged; this procedure does nothing else
                ' with it.
                .Parameters.Add(New SqlParameter("@TolerDenaSaldoDosp", TolerDenaSaldoDosp))
                .Parameters.Add(New SqlParameter("@Saldo", SqlDbType.Money))
                .Parameters("@Saldo").Direction = ParameterDirection.Output
                .Parameters("@Saldo").Scale = 2
                .Parameters("@Saldo").Value = 0
                .Parameters.Add(New SqlParameter("@SaldoDosp", SqlDbType.Money))
                .Parameters("@SaldoDosp").Direction = ParameterDirection.Output
                .Parameters("@SaldoDosp").Scale = 2
                .Parameters("@SaldoDosp").Value = 0
                ' If this throws, the Catch shows the message and wSaldo and wSaldoDosp keep
                ' whatever values the caller passed in.
                .ExecuteNonQuery()
                wSaldo = ObjVoDec(.Parameters("@Saldo").Value)
                wSaldoDosp = ObjVoDec(.Parameters("@SaldoDosp").Value)
                ' The "###,###,###,###.00" pattern groups thousands and always shows two decimals.
                ' For example, 1234.5 shows as "1,234.50", and because of the leading # signs 0.5
                ' shows as ".50" with no leading zero.
                If KaziMuSoPoraka = True Then MessageBox.Show("Saldo                " & Format(wSaldo, "###,###,###,###.00") & vbNewLine & _
                "Dospeano saldo " & Format(wSaldoDosp, "###,###,###,###.00"))
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Same as the short overload, except the caller gives the tolerance in days for the due
    ''' balance.
    ''' </summary>
    Public Shared Sub SaldoKup(ByVal wSifKup As String, ByVal KaziMuSoPoraka As Boolean, ByRef wSaldo As Decimal, ByRef wSaldoDosp As Decimal, _
    ByVal TolerDenaSaldoDosp As Integer)
        SaldoKupSoSiteOpc(wSifKup, KaziMuSoPoraka, wSaldo, wSaldoDosp, TolerDenaSaldoDosp)
    End Sub

    ''' <summary>
    ''' Balance of a customer over one or two explicitly given accounts, read from
    ''' sp_SaldoKom_DveKta. Only the total balance is returned; there is no due balance here.
    ''' </summary>
    Public Shared Sub SaldoKup2Konta(ByVal wSifKup As String, ByVal KaziMuSoPoraka As Boolean, _
    ByVal wKonto1 As String, ByVal wKonto2 As String, ByRef wSaldo As Decimal)
        Dim comSaldoKup As New SqlCommand
        Try
            With comSaldoKup
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SaldoKom_DveKta"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlParameter("@Kto", wKonto1))
                ' A second account that is blank or only spaces is sent as NULL. The first account
                ' is always sent as given, even when empty.
                If wKonto2.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Kto2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto2", wKonto2))
                End If
                .Parameters.Add(New SqlParameter("@Saldo", SqlDbType.Money))
                .Parameters("@Saldo").Direction = ParameterDirection.Output
                .Parameters("@Saldo").Scale = 2
                .Parameters("@Saldo").Value = 0
                .ExecuteNonQuery()
                wSaldo = ObjVoDec(.Parameters("@Saldo").Value)
                If KaziMuSoPoraka = True Then MessageBox.Show("Saldo                " & Format(wSaldo, "###,###,###,###.00"))
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the open invoices of a customer through sp_BrojOtvFakZaKup. On error wBrFak is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub BrOtvFakKup(ByVal wSifKup As String, ByRef wBrFak As Integer)
        Dim comColors As New SqlCommand
        Try
            With comColors
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrojOtvFakZaKup"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlParameter("@Broj_Fakt", SqlDbType.Int))
                .Parameters("@Broj_Fakt").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wBrFak = ObjVoInt(.Parameters("@Broj_Fakt").Value)
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Shared Sub ImaLimitPoDiv(ByVal Sifra_Kup As String, ByRef KlkDiv As Integer)
        Dim com As New SqlCommand
        Try
            With com
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ImaLimitPoDiv"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Sifra_Kup))
                .Parameters.Add(New SqlParameter("@KlkRazlDiv", SqlDbType.Int))
                .Parameters("@KlkRazlDiv").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                KlkDiv = ObjVoInt(.Parameters("@KlkRazlDiv").Value)
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a customer's limit and balance for one division. Both outputs are declared as Money
    ''' with scale 2 and are set only when the call succeeds.
    ''' </summary>
    Public Shared Sub DajLimitZaDivizija(ByVal Sifra_Kup As String, ByVal Sifra_Div As Integer, _
    ByRef Limit As Decimal, ByRef Saldo As Decimal)
        Dim com As New SqlCommand
        Try
            With com
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajLimitZaDiv"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Sifra_Kup))
                .Parameters.Add(New SqlParameter("@Sifra_Div", Sifra_Div))
                .Parameters.Add(New SqlParameter("@Limit", SqlDbType.Money))
                .Parameters("@Limit").Scale = 2
                .Parameters("@Limit").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Saldo", SqlDbType.Money))
                .Parameters("@Saldo").Scale = 2
                .Parameters("@Saldo").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Limit = ObjVoDec(.Parameters("@Limit").Value)
                Saldo = ObjVoDec(.Parameters("@Saldo").Value)
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class

''' <summary>
''' Stock lookup kept separate from the customer finance calls. It uses the same command-and-output
''' pattern.
''' </summary>
Public Class UnvFF

    ''' <summary>
    ''' Returns True with the quantity in wZal when ff_zal_altsif succeeds, and False after showing
    ''' the error otherwise.
    ''' </summary>
    Public Shared Function NajdiZalFF(ByVal wSifOe As String, ByVal wSifArt As String, ByRef wZal As Decimal) As Boolean
        Dim comZal As New SqlCommand
        ' Resetting first means a failed call leaves the caller with 0 rather than a stale
        ' quantity.
        wZal = 0
        Try
            With comZal
                .CommandType = CommandType.StoredProcedure
                .CommandText = "ff_zal_altsif"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Zaliha", SqlDbType.Money))
                .Parameters("@Zaliha").Direction = ParameterDirection.Output
                ' Unlike the balance methods, the quantity output has scale 4, so it keeps four
                ' decimal places.
                .Parameters("@Zaliha").Scale = 4
                .ExecuteNonQuery()
                wZal = ObjVoDec(comZal.Parameters("@Zaliha").Value)
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Returning inside the Catch skips the final Return True, so True means the procedure
            ' ran and the output was read.
            Return False
        End Try
        Return True
    End Function

End Class
