Imports System.Data.SqlClient
''' <summary>
''' Lista na prethodnite importi (naracki) so isto ime (sp_zemiSporedImeImp), za izbor na eden
''' po negoviot TokenStamp. OdbranToken e 0 koga nisto ne e izbrano.
''' </summary>
Public Class frmSelectNarac
    Inherits frmSelektOpst

    Private bOdbranToken As Long = 0

    Public Sub New(ByVal GotovCmd As SqlCommand)
        MyBase.New()
        Popolni(GotovCmd, New String() {"TokenStamp", "Datum_Dok", "ImeImp"}, New Integer() {160, 100, 200}, "")
    End Sub

    Protected Overrides Sub PrifatenRed()
        bOdbranToken = Konv.TxtVoLong(Vrednost("TokenStamp"))
    End Sub

    Public ReadOnly Property OdbranToken() As Long
        Get
            Return bOdbranToken
        End Get
    End Property

End Class
