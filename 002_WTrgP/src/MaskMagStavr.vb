' Declares the state of a form built on MaskOpst: fixed dimensions, format strings, order and
' document identifiers, a CitajVaga reader, and WithEvents references to list editors, several
' NorrelorOdVaga forms and a BazaMagStavr object.
Imports WTrgP.ModFunckii
Imports WTrgP.BrisiFormi
Imports WTrgP.CrRepFunkcii
Imports WTrgP.ModP488
Imports WTrgP.ModZaokr
Imports WTrgP.WhmKalkzaEtiketi

Partial Public Class MaskMagStavr
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

    Private Const SirinaForma As Integer = 1110
    Private Const VisinaForma As Integer = 610

#Region "Globalni promenlivi"

    ''' <summary>
    ''' A Hashtable holds untyped Object keys and values, so every read must cast to the expected
    ''' type.
    ''' </summary>
    Private MapArtDok As Collections.Hashtable

    Private bSumaFormat As String
    Private bKolicFormat As String
    Private bPakuvFormat As String
    Public SlobTekstRasiren As Boolean

#End Region

#End Region

#Region "Globalni promenlivi (za sekoj MaskMag nasleden od nego)"

    Private PakuvMaska As String
    Private bDokrOdRabNal As Boolean
    Private bSifOeNar As String
    Private bSifNar As String
    Private bBrNar As String

    Private bSifOeDok As String
    Private bSifDok As String
    Private bBrDok As String

#End Region

#Region "Globalni promenlivi (za ovaa maska)"
    ''' <summary>
    ''' Declared without bounds, the array stays Nothing until it is assigned or given a size with
    ''' ReDim.
    ''' </summary>
    Private bacOdLista() As ScanListaStru

    Private MojaVaga As WTrgP.CitajVaga

#End Region

#Region "PlaceholderZaKontroli"

#End Region
#Region "PlaceholderZaNeGenerirani"

    Private bBeseLot As String
    Private bBeseRok As String

#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this field, and assigning a new instance moves those
    ''' handlers to it automatically.
    ''' </summary>
    Private WithEvents frmOdVaga As NorrelorOdVaga
    Private WithEvents lstDekl As NasLstEd
    Private WithEvents frmOdVagaZV As NorrelorOdVagaZV
    Private WithEvents frmOdVagaLANRAVAN As NorrelorOdVagaLANRAVAN
    Private WithEvents frmOdVagaCALNOREL As NorrelorOdVagaCALNOREL
    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' Public, so code outside the form can replace the instance, and the Handles bindings follow
    ''' the new object.
    ''' </summary>
    Public WithEvents MojDokr As BazaMagStavr

End Class
