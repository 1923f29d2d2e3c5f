Imports System.Data.SqlClient
''' <summary>
''' Brzo prebaruvanje na artikl (sifrovnik KatArt), i baranje na artikl (vozilo) po broj na sasija
''' ili motor.
''' </summary>
Public Class NasPanelPopUpArtikl
    Inherits NasPanelPopUpBrzPrebar

    Public Sub New(ByVal VoForma As Form, ByVal xKoor As Integer, ByVal yKoor As Integer, ByVal Pole As Control, ByVal OpisPole As Control, Optional ByVal KoiOeZal As String = "")
        MyBase.New(VoForma, Pole, OpisPole)
    End Sub

    Protected Overrides Function KojSifrovnik() As String
        Return "KatArt"
    End Function

    ''' <summary>
    ''' Sifrata na artiklot (vozilo) so dadeniot broj na sasija; so IPoMotor se bara i po broj na
    ''' motor. "" koga nema takov.
    ''' </summary>
    Public Shared Function BarajPoSasijaMotor(ByVal BrojSasijaMotor As String, ByVal IPoMotor As Boolean) As String
        Dim wSifra As String = ""
        Dim Cmd As New SqlCommand
        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiVoziloSasijaMotor"
                .Parameters.Add(New SqlParameter("@BrSasija", BrojSasijaMotor.Trim))
                .Parameters.Add(New SqlParameter("@IPoMotor", IIf(IPoMotor, "D", "N")))
                wSifra = Konv.ObjVoStr(.ExecuteScalar()).Trim
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return wSifra
    End Function

End Class
