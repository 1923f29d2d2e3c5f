' A partial form class derived from WTrgP.MaskOpst; this part declares only state (a public
' document object, a hashtable, format strings, flags, a scale reader and a component container)
' and no methods.
Partial Public Class MaskDokRabNal
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

#End Region

#Region " .:: DECLARATION ::. "

#End Region


    ''' <summary>
    ''' Declared WithEvents, so handlers elsewhere in the class can bind to its events with Handles
    ''' clauses and rebind automatically when the field is reassigned.
    ''' </summary>
    Public WithEvents MojDokRabNal As BazaDokRabNal


    Dim bGranDanok As Integer


#Region " Declaration  "

    Dim MapArtDok As System.Collections.Hashtable
    Dim bSumaFormat As String
    Dim bPCenaFormat As String
    Dim bKolicFormat As String
    Dim bPakuvFormat As String
    Dim bKaloFormat As String

    Dim acPredlLotZaLokac() As String
    Public SlobTekstRasiren As Boolean

    Dim bBeseMagSoDanokTros As Boolean
    Dim bTrosIliProiz As String
    Dim bPoluprDali As String
    Dim bFixOeNal As String
    Dim bFixBrojNal As String
    Dim bFixRabNalId As String
    Dim MojaVaga As CitajVaga
    Dim components As System.ComponentModel.IContainer

#End Region

End Class
