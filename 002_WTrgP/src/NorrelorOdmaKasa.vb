''' <summary>
''' Works out a payment in EUR against the amount in lbltxtIznos. Amounts can be entered in EUR, in
''' den (converted at bKurs), and in two invoice fields. PresmSve reads every field again and fills
''' all the result labels. It runs once on load and again whenever any of the four input fields is
''' validated, so each result reflects the current entries together.
''' </summary>
Public Class NorrelorOdmaKasa
    Inherits NorrelorOpst

    ''' <summary>
    ''' bKurs turns den into EUR and the unpaid remainder into a suggested den amount. bKursFra is
    ''' used only to show the invoice amounts in den.
    ''' </summary>
    Private bKurs, bKursFra As Decimal
    Private bNorrelorPrethFra As String

    Public Sub New(ByVal AktMoznost As String, ByVal wKurs As Decimal, ByVal wKursFra As Decimal, ByVal wNorrelorPrethFra As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
        bKurs = wKurs
        bKursFra = wKursFra
        bNorrelorPrethFra = wNorrelorPrethFra
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "NAPLATA (EUR)"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        SetFontSizeTxtLbl(11, 10)
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 11, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1 / 100)
        DodPoleMe("m-iznos", 9, lblIznos, lbltxtIznos)
        lbltxtIznos.BorderStyle = BorderStyle.FixedSingle
        DodPoleMe("eur", 9, lblIznosEur, txtIznosEur)
        DodPoleOpisMe("p-den", 9, lblIznosDen, txtIznosDen, lblIznosDenEur, 9)
        DodPoleMe("prazen", 9, lblIznosDenPredlog, lbltxtIznosDenPredlog)
        lblIznosDenPredlog.Text = "Kurs gotovina: " & bKurs.ToString

        NadoluTekMe(1 / 2)
        DodLabelaMe("prazen", lblKursFra)
        lblKursFra.Text = "Kurs na faktura: " & bKursFra.ToString
        ' The paid-on-invoice field is placed only when the flag equals "D", but PresmSve reads it
        ' in every case.
        If bNorrelorPrethFra = "D" Then
            DodPoleOpisMe("na-faktura-plat-eur", 9, lblIznosFra, txtIznosFra, lblIznosFraDen, 9)
        End If
        DodPoleOpisMe("na-faktura-ost-eur", 9, lblIznosFraOst, txtIznosFraOst, lblIznosFraOstDen, 9)
        DodPoleMe("ostanuva-got", 9, lblOstanuva, lbltxtOstanuva)
        lbltxtOstanuva.BorderStyle = BorderStyle.FixedSingle

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' Runs before focus is set, so the labels are filled from the moment the form is shown.
        PresmSve()
        Me.ActiveControl = txtIznosEur
    End Sub
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznosEur.Validated, txtIznosDen.Validated, txtIznosFra.Validated, txtIznosFraOst.Validated
        PresmSve()
    End Sub
    Private Sub PresmSve()
        Dim Iznos, IznosEur, IznosEurZaost, IznosDen, IznosDenOst, IznosFra, IznosFraOst As Decimal
        Iznos = Konv.TxtVoDec(lbltxtIznos.Text)
        IznosEur = Konv.TxtVoDec(txtIznosEur.Text)
        IznosFra = Konv.TxtVoDec(txtIznosFra.Text)
        IznosFraOst = Konv.TxtVoDec(txtIznosFraOst.Text)

        ' The den entry is divided by bKurs and rounded to 2 places. For example, 1230 at 61.5
        ' gives 20.00 EUR.
        IznosDen = Math.Round(Konv.TxtVoDec(txtIznosDen.Text) / bKurs, 2)

        ' Example: amount 100, EUR 20, den 20.00 EUR, invoice 0, invoice remainder 10, which
        ' leaves 50.
        IznosEurZaost = Iznos - IznosEur - IznosDen - IznosFra - IznosFraOst
        ' The den entry is left out here, so the suggestion is the den amount that would settle
        ' the rest: (100-20-0-10)*61.5 = 4305.00.
        IznosDenOst = Math.Round((Iznos - IznosEur - IznosFra - IznosFraOst) * bKurs, 2)

        lbltxtIznosDenPredlog.Text = "(" & IznosDenOst.ToString & ")"
        lblIznosDenEur.Text = IznosDen.ToString & " Eur"
        lbltxtOstanuva.Text = IznosEurZaost.ToString
        ' These labels only show the invoice amounts in den. The EUR values themselves are already
        ' subtracted above at face value.
        lblIznosFraDen.Text = Math.Round(Konv.TxtVoDec(txtIznosFra.Text) * bKursFra, 2).ToString & " Den"
        lblIznosFraOstDen.Text = Math.Round(Konv.TxtVoDec(txtIznosFraOst.Text) * bKursFra, 2).ToString & " Den"
    End Sub

End Class
