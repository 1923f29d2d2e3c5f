' Declares event-bound members for the class: a Windows Forms timer and two NasLstEd instances
' whose events other parts of the partial class can handle.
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
    ''' Tick fires on the UI thread, so handlers may update controls without marshaling.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    Private WithEvents lstCenDob_DDD As NasLstEd
    Private WithEvents lstCenGrOrgX As NasLstEd
End Class
