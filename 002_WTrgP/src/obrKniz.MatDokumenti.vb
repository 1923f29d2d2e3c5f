Imports System.Data.OleDb
Partial Public Class obrKniz
    Inherits ObrOpst
    Private Structure MatDokumenti
        Dim DokrID As Integer
        Dim sOEDok, sBrDok, sImaDodatna, sOEPrim, sIdenBr, sSifZa, sVlIzl, sOpis, sSifKup, sKonto, sSifra_Nivo As String
        Dim iRok As Integer
        Dim dDatDok As Date
        Dim dDanok1, dDanok2, dToc200, dKasa, dKasaPoDDV, Kurs As Decimal
        Dim KojaVal As String
        Dim DevIznos As Decimal
        Dim SifPat, Sif_GrDok As String
        Dim Datum_Dok As Date
        Dim Sifra_Div, Sifra_TrosM As String
        Dim BrRazlDiv As Integer
        Dim KontoOdKup As String
        Dim Sifra_OE_Mas As String
    End Structure

    ''' <summary>
    ''' Value type: reading it from an array or list gives a copy, so changing that copy leaves the
    ''' stored entry unchanged.
    ''' </summary>
    Structure VredOdDok
        Dim KtoOdArt As String
        Dim POsn, Dok_NetoBezDDV, Dok_DDV, Mag_DDV, Mag_Neto, Mag_NetoRazl, Mag_SoDDV As Decimal
        Dim Mag_Nab, Mag_NetoRazlNab As Decimal
        Dim Dok_Rabat, DokNeto_PredRabat, Mag_RazlDokMag, DokDDV_Malo As Decimal
        Dim Sifra_Div As String
        Dim Mag_Minus_Nab As Decimal
    End Structure
    ''' <summary>
    ''' Debit and credit totals per division and cost centre. A new instance starts with both totals
    ''' at zero and both codes as Nothing.
    ''' </summary>
    Structure ZaGstAnDiv
        Dim Sifra_Div, Sifra_TrosM As String
        Dim Dolzi, Pobaruva As Decimal
    End Structure
    Private Structure ZaOrgEd
        Dim Sifra_oe, NabFIFO, Nabavni As String
    End Structure

    ''' <summary>
    ''' For a firm whose TWCD setting is "TW": a ledger line with no division of its own is booked
    ''' on its org unit as division too. The code holds no other trace of this rule.
    ''' </summary>
    Private Shared Sub TWCD_Org_I_Drugo(ByRef GS As GStavki)
        If GS.Sifra_Div = "" Then GS.Sifra_Div = GS.Sifra_OE
    End Sub

End Class
