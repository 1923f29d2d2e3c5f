''' <summary>
''' A parameter form for the article priority-list report. NacrtajEkran lays out a sales-object
''' list, a division field and an article from/to range on pnlLev, then opens pnlDesen before
''' DefContainer. The load and post-confirm hooks both walk ActiveControl across the fields.
''' IzvrsiPrikaz hands the selected list code, the division as an integer and the article bounds to
''' IzvVelrerio.PregKatPrior.
''' </summary>
Public Class PodgPregKatPrior

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA PRIORITETNI LISTI NA ARTIKLI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.NovContainer(pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        Me.DodPoleMe("m-vidprodobj", 15, lblVidProdM, lstVidProdM)
        ' The division field's label key comes from AltIm.NajdiOpcImeMaska instead of a literal
        ' key like the other fields.
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        Me.DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        Me.DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        Me.ZavrsiNovBezGroup()
        ' pnlDesen is opened as a container, but no fields are added to it before DefContainer.
        Me.NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' ActiveControl is assigned from the last field back to the first, so the final assignment
        ' leaves lstVidProdM focused.
        Me.ActiveControl = Me.txtArtDo
        Me.ActiveControl = Me.txtArtOd
        Me.ActiveControl = Me.txtDivizija
        Me.ActiveControl = Me.lstVidProdM
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' This follows the same reverse order as DrugoLoad, so focus returns to lstVidProdM after
        ' confirmation.
        Me.ActiveControl = Me.txtArtDo
        Me.ActiveControl = Me.txtArtOd
        Me.ActiveControl = Me.txtDivizija
        Me.ActiveControl = Me.lstVidProdM
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' The division text goes through Konv.ObjVoInt, while the article bounds are passed as raw
        ' text.
        IzvVelrerio.PregKatPrior(KadeIzv, lstVidProdM.SelektiranaSifra(), Konv.ObjVoInt(txtDivizija.Text), txtArtOd.Text, txtArtDo.Text)
    End Sub

#Region "Propertys"
    ''' <summary>
    ''' KojIzv is backed by sKojIzv and is an empty string until it is set.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

#End Region

End Class
