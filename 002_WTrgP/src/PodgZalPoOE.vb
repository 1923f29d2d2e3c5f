Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic.DateAndTime



Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class PodgZalPoOE
    Inherits WTrgP.PodgOpst

#Region " OBJECTS "

    Private cPrivFilt As WTrgP.PrivFilt
    ''' <summary>
    ''' This Boolean starts as False until it is assigned.
    ''' </summary>
    Private bSmIti As Boolean
#End Region

#Region "PANELI"

    ' Druga

    '---------------------------
    '  TabParalBaza
    '-------------------------

#End Region ' PANELI

#Region " LABELS "
    Private sKojIzv As String
    Private bSM_SM As Boolean
    Private bSM_NAB As Boolean
    Private OrgEd As String ' vo pogled na g.opstojba 
    Private KoiOE As String ' vo pogled na g.opstojba vrakja kje go zeme SOE ili GOE
    Private KojaGOrgEd As String
    ''' <summary>
    ''' An array field declared without bounds is Nothing until ReDim or an assignment gives it one.
    ''' Reading Length or an element before then throws NullReferenceException.
    ''' </summary>
    Private KoiCeni() As SiteCeni

    ''' <summary>
    ''' These four array fields are Nothing until sized or assigned. Each needs its own ReDim,
    ''' because giving one a size does not size the others.
    ''' </summary>
    Private BaziParal() As String
    Private FirmiParal() As String
    Private DaliKup() As String
    Private DaliArt() As String


#End Region ' LABELS
#Region "Components"
#End Region

End Class
