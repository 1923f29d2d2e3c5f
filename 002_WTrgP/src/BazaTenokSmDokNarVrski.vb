' Records a link between an original pair of IDs (NarID_Orig, DokrID_Orig) and a realised pair
' through a stored procedure on cn. The link kind is held as an enum in the structure and turned
' into the TipVrska text by NajdiTipVrska. That step must come first because ZacuvajDokNarVrski
' sends TipVrska as it stands, and ZacuvajDokNarVrskiNajdiTipVrska does both in that order.
Imports System.Data.SqlClient

Public Class BazaTenokSmDokNarVrski

    Public Enum TipDokNarVrski
        Nepoznata
        VIRT_POED_ZB
        NAR_VIRT_FRA
    End Enum

    Public Structure DokNarVrski
        Public TipDokNarVrska As TipDokNarVrski
        Public TipVrska As String
        Public NarID_Orig As Int32
        Public DokrID_Orig As Int32
        Public NarID_Real As Int32
        Public DokrID_Real As Int32
        Public Realiziran As String
    End Structure

    ''' <summary>
    ''' Maps the enum to the text stored in the database. Nepoznata still sets "NEPOZNATA" but
    ''' returns False, while a value outside the enum leaves TipVrska unchanged and returns True.
    ''' </summary>
    Public Shared Function NajdiTipVrska(ByRef cDokNarVrski As DokNarVrski) As Boolean
        Dim WStatus As Boolean = True
        Select Case cDokNarVrski.TipDokNarVrska
            Case TipDokNarVrski.NAR_VIRT_FRA
                cDokNarVrski.TipVrska = "NAR_VIRT_FRA"
            Case TipDokNarVrski.VIRT_POED_ZB
                cDokNarVrski.TipVrska = "VIRT_POED_ZB"
            Case TipDokNarVrski.Nepoznata
                cDokNarVrski.TipVrska = "NEPOZNATA"
                WStatus = False
        End Select
        Return WStatus
    End Function

    Public Shared Function ZacuvajDokNarVrskiNajdiTipVrska(ByRef cDokNarVrski As DokNarVrski, _
                  ByVal sqlTrans As SqlTransaction, _
                  ByRef wPoraka As String) As Boolean

        ' The False result for Nepoznata is not checked here, so such a link is still saved with
        ' TipVrska "NEPOZNATA".
        NajdiTipVrska(cDokNarVrski)

        Return (ZacuvajDokNarVrski(cDokNarVrski, sqlTrans, wPoraka))
    End Function

    ''' <summary>
    ''' Saves the link fields exactly as given and returns False with the message in wPoraka on any
    ''' exception. The structure is ByVal, so nothing is written back to the caller.
    ''' </summary>
    Public Shared Function ZacuvajDokNarVrski(ByVal cDokNarVrski As DokNarVrski, _
                                  ByVal sqlTrans As SqlTransaction, _
                                  ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlCommand
        Dim WStatus As Boolean = False

        Try
            With cmdAz
                ' A Nothing sqlTrans lets the save run on its own, outside any transaction.
                If Not sqlTrans Is Nothing Then
                    .Transaction = sqlTrans
                End If
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajDokNarVrski"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@TipVrska", cDokNarVrski.TipVrska))
                .Parameters.Add(New SqlParameter("@NarID_Orig", cDokNarVrski.NarID_Orig))
                .Parameters.Add(New SqlParameter("@DokrID_Orig", cDokNarVrski.DokrID_Orig))
                .Parameters.Add(New SqlParameter("@NarID_Real", cDokNarVrski.NarID_Real))
                .Parameters.Add(New SqlParameter("@DokrID_Real", cDokNarVrski.DokrID_Real))
                .Parameters.Add(New SqlParameter("@Realiziran", cDokNarVrski.Realiziran))
                .ExecuteNonQuery()

                WStatus = True
            End With

        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return WStatus
    End Function

End Class
