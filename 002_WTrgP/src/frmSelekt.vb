' Lets the user pick a control number with its expiry from a stock list and hands both back to the
' caller. The constructor packs the incoming number and expiry into one KontrSer text with
' BazaDokr.NapraviKontrSer, so the base list can preselect the matching row. When a row is
' accepted, PrifatenRed splits that row's KontrSer back into number and expiry and may warn about
' stock.
Imports System.Data.SqlClient
''' <summary>
''' Lista za izbor na kontrolen (seriski) broj so rok od zalihata (sp_ZalKontrSer): kolonite
''' KontrSer i Zaliha. Izbraniot KontrSer se razdeluva na broj (OdbranoKontr) i rok (OdbranoRok);
''' pri izlez so premala zaliha se predupreduva kako kaj lotovite.
''' </summary>
Public Class frmSelekt
    Inherits frmSelektOpst

    Private bSostDok As SostDataObj
    Private bTekKolic As Decimal
    Private bPreduprNeg As String
    Private bVlIzl As String
    Private bOpcZnak As Integer

    Private sOdbranoKontr As String = ""
    Private sOdbranoRok As Date
    Private sOdbranoRokIma As Boolean = False

    Public Sub New(ByVal GotovCmd As SqlCommand, ByVal KojTip As String, ByVal wPodTip As String, ByVal wVlezenKontrBr As String, _
                   ByVal wVlezenRok As Date, ByVal SostDok As SostDataObj, ByVal wTekKolic As Decimal, ByVal wPreduprNeg As String, _
                   ByVal wZemiSamoPrvKontr As String, ByVal wVlIzl As String, ByVal wOpcZnak As Integer)
        MyBase.New()
        bSostDok = SostDok
        bTekKolic = wTekKolic
        bPreduprNeg = wPreduprNeg
        bVlIzl = wVlIzl
        bOpcZnak = wOpcZnak
        ' Seeded with the incoming expiry, so OdbranoRok keeps the caller's date when the chosen
        ' row carries no expiry.
        sOdbranoRok = wVlezenRok
        Dim VlezenKontrSer As String = ""
        BazaDokr.NapraviKontrSer(VlezenKontrSer, wVlezenRok, wVlezenKontrBr, "D")
        Popolni(GotovCmd, New String() {"KontrSer", "Zaliha"}, New Integer() {180, 90}, VlezenKontrSer)
    End Sub

    Protected Overrides Sub PrifatenRed()
        Dim KontrSer As String = Vrednost("KontrSer")
        Dim Sostojba As Decimal = Konv.TxtVoDec(Vrednost("Zaliha"))
        Dim Rok As Date
        Dim KontrBr As String = ""
        BazaDokr.DajKontrSer(KontrSer, Rok, KontrBr)
        sOdbranoKontr = KontrBr
        ' A Rok equal to the value Konv.TxtVoDate gives for empty text counts as no expiry.
        sOdbranoRokIma = (Rok <> Konv.TxtVoDate(""))
        If sOdbranoRokIma Then sOdbranoRok = Rok
        ' Taken together, the two conditions warn only when issuing (I). Example: Zaliha 3,
        ' current quantity 5 and PreduprNeg D give the message. The selection is still kept.
        If bVlIzl <> "V" OrElse bOpcZnak < 0 Then
            If bVlIzl = "I" AndAlso Sostojba < bTekKolic AndAlso (bPreduprNeg = "D" OrElse bPreduprNeg = "Z") Then
                Call Msg.Kazi("nedovolna-zaliha", " po kontrolen broj")
            End If
        End If
    End Sub

    Public ReadOnly Property OdbranoKontr() As String
        Get
            Return sOdbranoKontr
        End Get
    End Property

    Public ReadOnly Property OdbranoRok() As Date
        Get
            Return sOdbranoRok
        End Get
    End Property

    Public ReadOnly Property OdbranoRokIma() As Boolean
        Get
            Return sOdbranoRokIma
        End Get
    End Property

End Class
