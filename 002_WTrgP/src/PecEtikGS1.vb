Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' One statement declares two String fields, and both start as Nothing.
    ''' </summary>
    Private pkInstalledPrinters As String
    Private pkResolution As PrinterResolution

    ''' <summary>
    ''' Shared, so one instance serves every open copy of this form and lasts for the whole
    ''' application domain. Any state it holds is common to all copies.
    ''' </summary>
    Private Shared ProcitajXML As New UnvFunkcii
    'Variables od CodaBar

    'Variables write data in PEC
    Private KojTekstEtiketa() As TekstGS1
    Private bVoForm As EkranOpst
    Private bImeFajl As String
    Private bKirilica, bImeKatPak As String

    'vo IFS: Okvir Etiketa

    'vo IFS: Okvir Logo


    'Ime na materijal

    ' Font za ImeMaterijal

    'Bar-Kod

    'Fontot da slucaj ne bide 9, se zadava vo stran na CBScan
    'Za sekoja VELICINA mora vo kodot da se bara poseben font: 12, 16 itn..

    'ItemCode

    ' Font za ItemCode

    'Content

    ' Font za Content

    ' Font za Count


    ' Font za Batch

    ' Font za BBefore

    'vo IFS: Okvir Firma
    ' vo IFS: Font Firma

    'vo IFS: Okvir Sifra Materijal
    ' Font za Sifra

    'vo IFS: Roneno Vo
    ' Font za RodenoVo

    'vo IFS: Odgleddano Vo
    ' Font za OdgledanoVo

    'vo IFS: ZaklanoVo
    ' Font za ZaklanoVo

    'vo IFS: Datum na Kolenje
    ' Font za DatumKolenje

    'vo IFS: Da se cuva do
    ' Font za DaSeCuvaDo

    'vo IFS: RasecenoVo
    ' Font za RasecenoVo

    'vo IFS: DatumRasekuvanje
    ' Font za DatRasekuv

    'vo IFS: Uvoznik
    ' Font za Uvoznik

    'vo IFS: ProizvPakuvanje
    ' Font za ProizPakuvanje

    'vo IFS: Oznaka Mesto ragjanje
    ' Font za MegOznaka

    'vo IFS: Datum Pecatenje
    ' Font za DatPecatenje

    'vo IFS: OrgEd
    ' Font za OrgEd

    'vo IFS: DatRagjanje
    ' Font za DatRagjanje

    'vo IFS: Rasa
    ' Font za Rasa

    'vo IFS: Broj na marka / Lot broj
    ' Font za BrMark

    'vo IFS: BrZdrSert
    ' Font za BrZdrSert

    ' Font za Lot

    'Oznaka na SSCC kodot Tekst 

    ' Font za SSCCOzn

    'sscc

End Class
