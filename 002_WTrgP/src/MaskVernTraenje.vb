' Edit form for one BazaVernTraenje record, holding a code and a name, built on MaskOpst. The
' object is held WithEvents: when it raises DodeliOdObj its values are copied into the text boxes,
' and when the name box is validated its text is written back to the object. OdPocetok resets the
' object with Odnovo and then refreshes the boxes by calling the same handler directly.
Option Strict On

Public Class MaskVernTraenje
    Inherits WTrgP.MaskOpst

#Region "Pomosni funkcii"

    Public Sub New(ByVal LokObj As BazaVernTraenje, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' prvin go dodeluva objektot za dodeluvanje
        ' pa ja napravia kontrolata, bidejki ima potreba da gi javi pri validacija
        MoiVernTraenje = LokObj
        ' The code box is a Kluc given the object and the four navigation buttons; its length 6
        ' matches the width passed to DodPole for it below.
        txtSifra = New Kluc("VernTraenje", 6, MoiVernTraenje, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-tar", 550, fontTekNum, 9)

        ' go SETIRA PARAMETRITE
        SetirajParamForma(TipoviMaski.Mala)

        ' Fields are added between NovGroup and ZavrsiGroup so that they are placed in grboxOsn.
        NovGroup(grboxOsn)

        DodPole("m-sifravernost", 6, lblSifra, txtSifra)
        DodPole("m-imevernost", 30, lblIme, txtIme)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()

        MoiVernTraenje.Odnovo()
        MoiVernTraenje_DodeliOdObj()

        ' Focus moves to the code box only when it is both visible and enabled and so can take
        ' input.
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra

    End Sub

#End Region


#Region "Dodeli od objekt"

    Private WithEvents MoiVernTraenje As BazaVernTraenje

    Private Sub MoiVernTraenje_DodeliOdObj() Handles MoiVernTraenje.DodeliOdObj

        With MoiVernTraenje

            ' The code goes through Konv.ObjVoStr before it is shown, while the name is assigned
            ' directly.
            txtSifra.Text = Konv.ObjVoStr(.Sifra_Vernost)
            txtIme.Text = .Ime_Vernost

        End With
    End Sub

#End Region

#Region "Dodeli kon objekt"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated

        MoiVernTraenje.Ime_Vernost = txtIme.Text
    End Sub
#End Region

#Region "MeniLevo"

    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"a-katart", _
                             "a-grupi", _
                             "a-podgr", _
                             "-", _
                             "a-tarmodel", _
                             "a-verntraenje", _
                             "a-viddog"}
    End Function

#End Region

End Class
