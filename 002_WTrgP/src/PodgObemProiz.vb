' A report parameter form that places organisational unit, group, subgroup, brand, article range
' and date range fields in one panel and passes them to IzvMater.ObemProizvodstvo. On load it sets
' the focus, the checkbox caption and the checked display button, then renames the text boxes. On
' display the two dates become strings and, with the fixed code "G" and the trimmed texts, go to
' the report call.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class PodgObemProiz

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Both report names are empty, and ImaCrystal returns False for this form.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function ImeInterno() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOe, txtOe, lblImeOe, 15)
        DodPoleOpisMe("Grupa", 3, lblGrupa, txtGrupa, lblImeGrupa, 15)
        DodPoleOpisMe("Podgrupa", 5, lblPodg, txtPodg, lblImePodg, 15)
        DodPoleOpisMe("brand", 4, lblBrand, txtBrand, lblImeBrand, 10)
        DodPoleOpisMe("p-art_od", 5, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 5, lblArtDo, txtArtDo, lblImeArtDo, 10)

        DodPoleMe("datum", 8, lblOd, txtOd)
        ' txtDo goes on the same row to the right of txtOd and shares lblOd, so one label covers
        ' the whole date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOe
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        btnEkran.Checked = True
        IminjataPostavi()
    End Sub
    Private Sub IminjataPostavi()
        ' These names replace the designer names after load, so any lookup of the controls by name
        ' must use the short "t" names.
        txtOe.Name = "tOrgEd"
        txtGrupa.Name = "tGrupa"
        txtPodg.Name = "tPodg"
        txtBrand.Name = "tBrand"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOe
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' The date boxes hold object values, so Konv.ObjVoStr turns them into strings; Do_ has an
        ' underscore because Do is a reserved word.
        Dim Od As String = Konv.ObjVoStr(txtOd.Value)
        Dim Do_ As String = Konv.ObjVoStr(txtDo.Value)
        IzvMater.ObemProizvodstvo("G", txtOe.Text.Trim, txtGrupa.Text.Trim, txtPodg.Text.Trim, txtBrand.Text.Trim _
        , txtArtOd.Text.Trim, txtArtDo.Text.Trim, Od, Do_)
    End Sub

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

End Class
