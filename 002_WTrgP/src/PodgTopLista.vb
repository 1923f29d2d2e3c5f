Imports Microsoft.Office.Core
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports WTrgP.Funkcii
Imports WTrgP.Tabeli

Partial Public Class PodgTopLista
    Inherits WTrgP.PodgOpst
    ''' <summary>
    ''' Every field here is declared WithEvents, so any method of this class with a Handles clause
    ''' naming it is wired through the field. Assigning a new control moves those handlers to the
    ''' new instance, and assigning Nothing detaches them. A control created but never stored here
    ''' gets none of its Handles methods.
    ''' </summary>
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtKoef As WTrgP.NumTextBox
    Private WithEvents txtPat As WTrgP.TugaSifra
    Private WithEvents txtBrandOd As WTrgP.TugaSifra
    Private WithEvents wPopUpArt As NasPanelPopUpGrArt
    Private WithEvents btnGrArt As System.Windows.Forms.Button
    Private WithEvents btnGrKup As System.Windows.Forms.Button
    Private WithEvents txtTipKup As WTrgP.TugaSifra
    Private WithEvents chPrikProd As WTrgP.OpstCheckBox
    Private WithEvents txtArtOd As WTrgP.TugaSifra
    Private WithEvents chPrikKolic As WTrgP.OpstCheckBox
    Private WithEvents chStavki As WTrgP.OpstCheckBox
    Private WithEvents txtGrPat As WTrgP.TugaSifra
    Private WithEvents txtIznosDo As WTrgP.NumTextBox
    Private WithEvents optKolic As WTrgP.OpstRadioButton
    Private WithEvents txtArtDo As WTrgP.TugaSifra
    Private WithEvents txtDrugo1 As WTrgP.TugaSifra
    Private WithEvents lstPat As WTrgP.OpstChkListBox
    Private WithEvents txtDrugo2 As WTrgP.TugaSifra
    Private WithEvents txtDrugo3 As WTrgP.TugaSifra
    Private WithEvents txtDrugo4 As WTrgP.TugaSifra
    Private WithEvents optKolicina As WTrgP.OpstRadioButton
    Private WithEvents txtDrugo5 As WTrgP.TugaSifra
    Private WithEvents txtDrugo6 As WTrgP.TugaSifra
    Private WithEvents txtDrugo7 As WTrgP.TugaSifra
    Private WithEvents chPrethBaza As WTrgP.OpstCheckBox
    Private WithEvents txtIznosOd As WTrgP.NumTextBox
    ''' <summary>
    ''' The tab pages follow the same rule. Since all these fields are Private, only code in this
    ''' class's partial files can name them in a Handles clause; PodgOpst and any form derived from
    ''' this one cannot.
    ''' </summary>
    Private WithEvents MojTabOsnoven As WTrgP.OpstEdenTabPage
    Private WithEvents lstBrand As WTrgP.OpstChkListBox
    Private WithEvents MojTabTret As WTrgP.OpstEdenTabPage
    Private WithEvents chPrikAltSif As WTrgP.OpstCheckBox
    Private WithEvents txtPosr As WTrgP.TugaSifra
    Private WithEvents lstOrgEd As WTrgP.OpstChkListBox
    Private WithEvents txtSifZbiren As WTrgP.TugaSifra
    Private WithEvents lstGrupa As WTrgP.OpstChkListBox
    Private WithEvents optPoKolic As WTrgP.OpstRadioButton
    Private WithEvents optProdazna As WTrgP.OpstRadioButton
    Private WithEvents optNabavna As WTrgP.OpstRadioButton
    Private WithEvents optObjekt As WTrgP.OpstRadioButton
    Private WithEvents optVrednost As WTrgP.OpstRadioButton
    Private WithEvents txtSifraOd As WTrgP.TugaSifra
    Private WithEvents txtSifraDo As WTrgP.TugaSifra
    Private WithEvents chTop10 As WTrgP.OpstCheckBox
    Private WithEvents chPoEdMera As WTrgP.OpstCheckBox
    Private WithEvents chNabavki As WTrgP.OpstCheckBox
    Private WithEvents txtIstTek As WTrgP.StrTextBox
    Private WithEvents txtDenovi As WTrgP.NumTextBox
    Private WithEvents MojTabGrArt As WTrgP.OpstEdenTabPage
    Private WithEvents txtPod2 As WTrgP.TugaSifra
    Private WithEvents MojTabGrKup As WTrgP.OpstEdenTabPage
    Private WithEvents txtPod3 As WTrgP.TugaSifra
    Private WithEvents txtDivizija As WTrgP.TugaSifra
    Private WithEvents txtPod4 As WTrgP.TugaSifra
    Private WithEvents MojTabGrPodg As WTrgP.OpstEdenTabPage
    Private WithEvents MojTabPodArt As WTrgP.OpstEdenTabPage
    Private WithEvents txtPod5 As WTrgP.TugaSifra
    Private WithEvents MojTabBrand As WTrgP.OpstEdenTabPage
    Private WithEvents txtSifraTip As WTrgP.TugaSifra
    Private WithEvents MojTabPatnik As WTrgP.OpstEdenTabPage
    Private WithEvents txtGr As WTrgP.TugaSifra
    Private WithEvents txtPodg As WTrgP.TugaSifra
    Private WithEvents optPoPodg As WTrgP.OpstRadioButton
    Private WithEvents txtSifMest As WTrgP.TugaSifra
    Private WithEvents chPrikAltIme As WTrgP.OpstCheckBox
    Private WithEvents chPrikBarKod As WTrgP.OpstCheckBox
    Private WithEvents txtSifra_KatStatus As WTrgP.TugaSifra
    Private WithEvents optPodg As WTrgP.OpstRadioButton
    Private WithEvents MojTabPodelba As WTrgP.OpstEdenTabPage
    Private WithEvents lstPodg As WTrgP.OpstChkListBox
End Class
