Imports System.Data.SqlClient
''' <summary>
''' Opsta lista za izbor: dve koloni od podatocite na gotovata komanda (vrednosta sto se bira i
''' nejziniot opis). Odbrano e izbranata vrednost, OdbranoIma kazuva dali e izbrano.
''' </summary>
Public Class frmOpstSel
    Inherits frmSelektOpst

    Private bKolonaVrednost As String
    Private sOdbrano As String = ""
    Private bOdbranoIma As Boolean = False

    Public Sub New(ByVal GotovCmd As SqlCommand, ByVal wVlezenaVrednost As String, ByVal KolonaVrednost As String, ByVal SirinaVrednost As Integer, _
                   ByVal KolonaOpis As String, ByVal DolzinaOpis As Integer, ByVal SirinaOpis As Integer)
        MyBase.New()
        bKolonaVrednost = KolonaVrednost
        Popolni(GotovCmd, New String() {KolonaVrednost, KolonaOpis}, New Integer() {SirinaVrednost, SirinaOpis}, wVlezenaVrednost)
    End Sub

    Protected Overrides Sub PrifatenRed()
        sOdbrano = Vrednost(bKolonaVrednost)
        bOdbranoIma = (sOdbrano <> "")
    End Sub

    Public ReadOnly Property Odbrano() As String
        Get
            Return sOdbrano
        End Get
    End Property

    Public ReadOnly Property OdbranoIma() As Boolean
        Get
            Return bOdbranoIma
        End Get
    End Property

End Class
