' Declares the state of a partial class derived from PodgOpst. Shared fields are set up once and
' are common to every instance, while the undecorated Dim fields belong to each instance
' separately.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.io
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Security.Cryptography

Imports WTrgP.ModApp
Imports WTrgP.ModGlob
Imports WTrgP.ModVir
Imports WTrgP.ModKol
Imports WTrgP.Pecatenje

Partial Public Class PodgVirman
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Created once for the class and reused by every instance, so any state it keeps carries over
    ''' from one instance to the next.
    ''' </summary>
    Private Shared ProcitajPret As New ZemiVirman

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Starts as "N" while the other shared strings start empty; because they are Shared, values
    ''' set by one instance stay visible to all others.
    ''' </summary>
    Private Shared DaliNalogodavac As String = "N"
    Private Shared SifraNalog As String = ""
    Private Shared MestoNalog As String = ""
    Private Shared Stampac As String = ""
    Private Shared DecSep As String = ""
    Private Shared ThouSep As String = ""

    Dim bBeseBan As String 'sifra na bankata be<se
    Dim bBeseBan1 As String
    Dim bPBeseBan As String
    Dim bPIOSBeseBan As String
    Dim bNIOSBeseBan As String
    Dim bPIzvBeseBan As String
    Dim bNIzvBeseBan As String


    ''' <summary>
    ''' These start as Nothing, so they must be assigned before any member is used on them.
    ''' </summary>
    Dim oTable As DataTable
    Dim oDS As DataSet
    Dim oTableF As DataTable
    Dim oDSF As DataSet

    ''' <summary>
    ''' Both flags start as False.
    ''' </summary>
    Private bIzmenet As Boolean
    Private bIzmenetPret As Boolean

    Private Shared tekstPP10 As String
    Private Shared tekstPP30 As String
    Private Shared tekstPP40 As String
    Private Shared tekstPP50 As String
    Private Shared sBanka1 As String
    Private Shared sBanka2 As String
    Private Shared sPBanka1 As String
    Private Shared sPBanka2 As String

    Dim bVoForm As EkranOpst

    ''' <summary>
    ''' Declared without a size, so the array is Nothing until it is created or assigned.
    ''' </summary>
    Private DokZaNal() As Dokumenti

    Dim bStKom As String
    Dim bStKto As String
    Dim bStKto2 As String
    Dim bStKD As String

    Private bIznosFormat As String


End Class
