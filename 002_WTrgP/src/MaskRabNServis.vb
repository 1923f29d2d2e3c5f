' Declares the shared state of a form class derived from WTrgP.MaskOpst: a timer, format strings,
' flags and a reference to another form.
Partial Public Class MaskRabNServis
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Declared WithEvents so that methods with a Handles clause can receive this timer's events.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer

    Private components As System.ComponentModel.IContainer
#End Region

    Private bKojaPodMaska As String
    Private bSistemAlt As String

    Private UslCeniFixMap As String
    Private UslCeniFixIma As Boolean

    Private bKolicFormat As String
    Private bPakuvFormat As String

    Private bCenaFormat As String
    Private bSumaFormat As String


    Private PakuvMaska As String
    Public SlobTekstRasiren As Boolean

    Private bOdnadvorSifOe As String
    Private bOdnadvorBrNal As String
    ''' <summary>
    ''' Holds a reference to a Windows form; it stays Nothing until assigned.
    ''' </summary>
    Private bPovikanOdForm As System.Windows.Forms.Form

End Class
