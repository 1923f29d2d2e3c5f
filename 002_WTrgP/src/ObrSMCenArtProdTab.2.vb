Imports System.Drawing.Printing
Imports System.Threading
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CDBNETCL
Imports JRutines
Imports OperationsInterface
Imports WTrgOpstPr.WTrgArtPriv
Imports WTrgOpstPr.WTrgFirms
Imports WTrgOpstPr.WTrgCenNomen
Imports WTrgOpstPr.BtnOB
Imports WTrgOpstPr.IzborOpcii
Imports WTrgOpstPr.SpecOpisS
Imports WTrgOpstPr.StrEndForm

Partial Public Class ObrSMCenArtProdTab
    Inherits ObrOpst
    ''' <summary>
    ''' In a comma list, WithEvents and the type apply to each name, so both date boxes are
    ''' wired for events alike.
    ''' </summary>
    Private WithEvents txtVaziOd As DatumTextBox, txtVaziDo As DatumTextBox
    ''' <summary>
    ''' This is fully qualified because System.Threading is imported and also defines a Timer,
    ''' so the short name would be ambiguous. This timer raises Tick on the UI thread, so its
    ''' handlers can touch the controls directly.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents MojTabAkc As OpstEdenTabPage, MojTabAnaliza As OpstEdenTabPage
    Private WithEvents MojTabPoed As OpstEdenTabPage, MojTabOtvAkc As OpstEdenTabPage
    Private WithEvents optAnalizaX As OpstRadioButton, optRedovenX As OpstRadioButton
    Private WithEvents txtSifra_LayOutX As TugaSifra, txtRabat2_DDD As NumTextBox
    Private WithEvents txtRabat1_DDD As NumTextBox, txtXVaziDo As DatumTextBox
    Private WithEvents txtAktiven_DDD As OpstTextBox, cmdSetZgolX As Button
    Private WithEvents txtRedAkc_DDD As OpstTextBox, txtIme1 As OpstTextBox
    Private WithEvents lstCenDob_DDD As NasLstEd
    Private WithEvents lstCenGrOrgX As NasLstEd
    Private WithEvents txtDodaj3_NNN As OpstTextBox, txtDodaj2_NNN As OpstTextBox
End Class
