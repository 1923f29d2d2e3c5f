' Report view that acts on a chosen row according to which stored procedure filled the table. The
' override of SprovediOdNestoStoIzbra reads key columns from gTabelata at the given row and calls
' IzvAfter routines for two procedure names. For any other procedure, or when the row gives
' nothing to act on, it ends with a "Nema nareden izvestaj" message.
Imports System.Data.SqlClient
Imports WTrgP.Cmp
Imports WTrgP.Cmp.CmpMag
Imports CrystalDecisions.CrystalReports.Engine
Public Class IzvPreglAfter
    Inherits IzvPreglOpst

    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""
    Public gKupuvacDobavuvac As KupuvacDobavuvac
    Public gKto As String = ""
    Public gFiltTab As FilterTabela = Nothing
    Public PrProm As Decimal
    Public sSifNal As String
    Public sBrNal As String
    Public sDatNal As String
    Public sDatDokOd As String
    Public sDatDokDo As String
    Public SifZa As String = ""
    Public Broj_Lista_Dobiena As String = ""

    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        '1
        Dim ImeProc As String = sImeStProc.ToLower.Trim
        Dim ImePol As String = ImeNaPoleto.ToLower.Trim
        Dim Izbor As Boolean = False
        Try
            If ImeProc = "sp_zal_skennar" Then
                Dim OEk As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                Dim Nar As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Nar").ToString
                Dim BrojN As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Nar").ToString
                Dim Izbira As Integer
                Dim BrojLista As Integer
                ' An empty Broj_Nar jumps past the menu with Izbor still False, so the fallback
                ' message is shown.
                If BrojN = "" Then GoTo laKraj
                Dim acOpc() As String = {"x-pregled", "x-kreiraj-lista"}
                ' Option 1 is preset before the menu. After the call, 0 does nothing, 1 opens
                ' SkanNar_Art, and any other value tries KreirajLista, showing and opening the
                ' number held in BrojLista when it returns True.
                Izbira = 1
                Cmp.Izbor.OpciiGrpRes("izberi-opcija", acOpc, Izbira)
                Select Case Izbira
                    Case 0
                      'ne e izbrano nisto
                    Case 1 'pregled
                        IzvAfter.SkanNar_Art(OEk, Nar, BrojN)
                    Case Else 'kreiraj lista
                        If IzvAfter.KreirajLista(OEk, Nar, BrojN, BrojLista) = True Then
                            MsgBox("Kreirana lista broj: " & BrojLista.ToString)
                            IzvAfter.StilLista(BrojLista.ToString)
                        End If
                End Select
                ' Izbor is set for every menu outcome, including 0, so no fallback message
                ' follows.
                Izbor = True
                Exit Try
            End If

            If ImeProc = "sp_zal_indexlista" Then
                Dim BrLista As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Lista").ToString
                ' Only a list number above 0 is acted on and stored in Broj_Lista_Dobiena; any
                ' other value leaves Izbor False.
                If Konv.ObjVoInt(BrLista) > 0 Then
                    Izbor = True
                    Broj_Lista_Dobiena = BrLista
                    Application.DoEvents()
                    IzvAfter.StilLista(BrLista)
                End If
            End If
laKraj:

        Catch exception As Exception
            MsgBox(exception.Message)
        End Try
        If Izbor = False Then
            MsgBox("Nema nareden izvestaj")
        End If
    End Sub

End Class
