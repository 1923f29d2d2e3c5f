' Collects the parameters for IzvNal.DDVPrijava: a posting date range, a refund checkbox and a
' delivery date that are placed on the form only when TekParam.Drzava is "BH", and a checklist
' filled from DajFirParal. DrugoLoad presets the start date and fills the checklist. IzvrsiPrikaz
' reads every control, including the two that may not be on the form, and passes the values to the
' report together with KadeIzv.
Imports System.Windows.Forms

Public Class PodgPreglDDVPrijava
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overloads Overrides Function ImeIzvestaj() As String

    End Function
#End Region

    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Dim with several names and As New gives each variable its own new instance.
    ''' </summary>
    Dim lblDatNalOd, lblDatNalDo, lblDostaviDo As New System.Windows.Forms.Label
    Private WithEvents txtDostaviDo, txtDatNalOd, txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim lblPovrat As New Label
    Private WithEvents optPovrat As New OpstCheckBox

    Dim lblFirParal As New Label
    Private WithEvents lstFirParal As New OpstChkListBox

    ''' <summary>
    ''' DajFirParal fills BaziParal and FirmiParal; Prazno receives both trailing outputs.
    ''' </summary>
    Dim BaziParal(), FirmiParal() As String, Prazno() As String
    Dim grboxOpt As New System.Windows.Forms.GroupBox
    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-brutobilans", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)

        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' The end date sits to the right of the start date on the same row and shares lblDatNalOd,
        ' so lblDatNalDo is never placed.
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        ' Outside "BH" these controls still exist, so IzvrsiPrikaz reads their default values.
        If TekParam.Drzava = "BH" Then
            DodPoleMe("a-baranje-povrat", 12, lblPovrat, optPovrat)
            DodPoleMe("a-dostava-do", 8, lblDostaviDo, txtDostaviDo)
        End If
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)

        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatNalOd
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)

        ' The checklist stays hidden unless DajFirParal returns a non-Nothing BaziParal.
        lblFirParal.Visible = False
        lstFirParal.Visible = False
        DajFirParal(BaziParal, FirmiParal, Prazno, Prazno)
        If BaziParal Is Nothing = False Then
            lblFirParal.Visible = True
            lstFirParal.Visible = True
            lstFirParal.Height = 120
            Dim ArrList As New ArrayList
            lstFirParal.Font = New Font(TekProm.fontTekNum, 9)
            ' Items are paired by index, so index 0 joins FirmiParal(0) with BaziParal(0);
            ' FirmiParal must have at least as many entries as BaziParal.
            For Inx As Integer = 0 To UBound(BaziParal)
                ArrList.Add(New ArrListBox(FirmiParal(Inx), BaziParal(Inx)))
            Next

            With lstFirParal
                .DataSource = ArrList
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With
        End If
    End Sub
    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatNalOd
    End Sub
    Protected Overloads Overrides Function TocnaVisina() As Integer
        ' A fixed height, where the other form uses ZgolemenaVisina.
        TocnaVisina = 580
    End Function
    Protected Overloads Overrides Sub IzvrsiPrikaz()
        Dim DatumOd As String = CStr(txtDatNalOd.Value)
        Dim DatumDo As String = CStr(txtDatNalDo.Value)
        Dim DatumDostavi As String = CStr(txtDostaviDo.Value)

        ' Every single quote is stripped from the checked items, so "'A'" becomes "A", and Trim
        ' then removes the outer spaces.
        Dim Firmi As String = ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici(), "'", ""))
        ' optPovrat.Checked is sent even when the checkbox was never placed on the form.
        IzvNal.DDVPrijava(KadeIzv, DatumOd, DatumDo, optPovrat.Checked, Firmi.Trim, DatumDostavi)
    End Sub
    Protected Overloads Overrides Function DefMeniLevo() As String()
        ' The empty strings split the left menu keys into groups.
        DefMeniLevo = {"a-gknal", "", "a-preglnalog", "a-kartanal", "a-kartsint", "a-pregl_nalozi", "a-brutobilans", "", "a-pregtipnal", "a-ktoan", "h-F8p", "h-F12"}
    End Function
End Class
