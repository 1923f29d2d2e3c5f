' Builds a one-off label from the values passed to the constructor and hands it to PecatiOpst
' before construction finishes. The constructor copies the target form, file name, printer name
' and a trimmed TekParam.ImePret into b-prefixed fields. It places the label text (five wLinKup
' lines, five wLinFir lines, weights and box count) in the single entry of KojTekstEtiketa, then
' calls PecatiOpst(1).
Imports System.Data.SqlClient
Imports System.IO.StreamReader
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports ADODB
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

#Region " Designer Form Code "


    Public Sub New(ByVal VoForma As EkranOpst, ByVal ImeFajl As String, ByVal ImePrinter As String, ByVal wLinKup1 As String, ByVal wLinKup2 As String, ByVal wLinKup3 As String, ByVal wLinKup4 As String, ByVal wLinKup5 As String, ByVal wLinFir1 As String, ByVal wLinFir2 As String, ByVal wLinFir3 As String, ByVal wLinFir4 As String, ByVal wLinFir5 As String, ByVal wBrutoTez As String, ByVal wNetoTez As String, ByVal wBrojKutija As String)
        ' VB runs field initializers right after MyBase.New, so the pd PrintDocument already
        ' exists when PecatiOpst is called below.
        MyBase.New()

        ' TekParam.ImePret is read and trimmed once here; later changes to it do not reach this
        ' instance.
        bImePret = TekParam.ImePret.Trim
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma

        ' ReDim without Preserve leaves exactly one element, index 0, so X stays 0 and every
        ' assignment below fills that entry.
        ReDim KojTekstEtiketa(0)
        Dim X As Integer = 0

        KojTekstEtiketa(X).bLinKup1 = wLinKup1
        KojTekstEtiketa(X).bLinKup2 = wLinKup2
        KojTekstEtiketa(X).bLinKup3 = wLinKup3
        KojTekstEtiketa(X).bLinKup4 = wLinKup4
        KojTekstEtiketa(X).bLinKup5 = wLinKup5

        KojTekstEtiketa(X).bLinFir1 = wLinFir1
        KojTekstEtiketa(X).bLinFir2 = wLinFir2
        KojTekstEtiketa(X).bLinFir3 = wLinFir3
        KojTekstEtiketa(X).bLinFir4 = wLinFir4
        KojTekstEtiketa(X).bLinFir5 = wLinFir5

        ' The signature takes wBrutoTez before wNetoTez, so callers must pass gross weight first
        ' even though net is stored first.
        KojTekstEtiketa(X).bNeto = wNetoTez
        KojTekstEtiketa(X).bBruto = wBrutoTez
        KojTekstEtiketa(X).bBrKutija = wBrojKutija
        ' The item and bar codes are set to empty strings rather than left as Nothing.
        KojTekstEtiketa(X).bSif_art = ""
        KojTekstEtiketa(X).bSif_bar = ""
        ' This call comes last so that every field it may read is already set.
        PecatiOpst(1)
    End Sub

#End Region

    ''' <summary>
    ''' WithEvents attaches methods declared with Handles pd.… to this instance. Assigning a new
    ''' PrintDocument to pd moves those handlers to the new object.
    ''' One PrintDocument belongs to each form instance.
    ''' Created together with the form instance, so each form has its own print document.
    ''' </summary>
    Dim WithEvents pd As New Drawing.Printing.PrintDocument





#Region "Sredi na forma"

#End Region

#Region "Linii 1.5 cm"

#End Region

#Region "Linii 1.9 cm"

#End Region

#Region "Linii 2.3 cm"

#End Region

#Region "Linii 2.7 cm"

#End Region

#Region "Linii 3.1 cm"

#End Region

#Region "Firma 1.5 cm"

#End Region


#Region "Firma 1.9 cm"


#End Region


#Region "Firma 2.3 cm"

#End Region

#Region "Firma 2.7 cm"

#End Region


#Region "Firma 3.1 cm"


#End Region


#Region "Neto Etiket"

#End Region

#Region "Bruto Etiket"

#End Region

#Region "BrKutija Etiket"

#End Region


#Region "Evrovalutni Etiket"

#End Region

#Region "Tezina Etiket"

#End Region

End Class
