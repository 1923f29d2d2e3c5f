' Binds one BazaKStapki record to a small form with a date and two decimal fields. Values flow
' from the object to the text boxes whenever the object raises DodeliOdObj. They flow back field
' by field as each text box passes validation. OdPocetok resets the object and repaints the form
' from it. DodeliOdObj does not refill the date box, which is only written to the object.
Imports System.Data.SqlClient
Imports WTrgP.Konv

Public Class MaskKStapki
    Inherits MaskOpst
    Private WithEvents MoiKStapki As BazaKStapki

    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaKStapki, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MoiKStapki = LokObj
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("meni-popis", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-datod", 8, lblDatum, txtDatum)
        DodPole("p-god_qualerex_stapka", 6, lblGReal, txtGReal)
        DodPole("p-god_reval_stapka", 6, lblGReval, txtGReval)
        ZavrsiGroup(624)
        txtDatum.DelOdKluc = True

    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatum
    End Sub

    ''' <summary>
    ''' Odnovo runs first so that the handler below copies the reset values, not the previous ones,
    ''' into the two numeric boxes.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiKStapki.Odnovo()
        MoiKStapki_DodeliOdObj()
        Me.ActiveControl = txtDatum
    End Sub

    Private Sub MoiKStapki_DodeliOdObj() Handles MoiKStapki.DodeliOdObj
        Dim Moj As BazaKStapki = MoiKStapki
        With Moj
            txtGReal.Text = ObjVoStr(.GReal)
            txtGReval.Text = ObjVoStr(.GReval)
        End With
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MoiKStapki.Datum = txtDatum.Value
    End Sub

    Private Sub txtGReal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGReal.Validated
        ' ObjVoDec converts the typed text, and the object is updated only after the box validates
        ' on losing focus, so a value still being edited is not in the object yet.
        MoiKStapki.GReal = ObjVoDec(txtGReal.Text)
    End Sub

    Private Sub txtGReval_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGReval.Validated
        MoiKStapki.GReval = ObjVoDec(txtGReval.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeni() As String = {"a-kstapki", "a-klistad", "a-klpokart", "a-pecklisti"}
        Return sMeni
    End Function


End Class
