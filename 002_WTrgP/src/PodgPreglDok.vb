' Report parameter form on top of PodgOpst that serves two report variants, chosen by the KojIzv
' property: "PD" and any other value, such as "DF". NacrtajEkran reads KojIzv to decide which
' fields and groups go on the left panel. DrugoLoad fills captions, defaults and the document type
' list. IzvrsiPrikaz turns the control states into arguments and runs either IzvFin.PreglDok or
' IzvMater.AnalDevFra. Because layout, title and run all read KojIzv, its value at each of those
' points decides the variant.
Imports WTrgP.modPrv

Public Class PodgPreglDok
    Inherits PodgOpst

#Region "Deklaracii"
    Private sKojIzv As String

#End Region

#Region "Osnovni metodi"
  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub


#End Region

#Region "Izvestaj"

  Protected Overrides Function ImeIzvestaj() As String
      ' "DF" gets an empty title, and every other value, "PD" included, gets the fixed title.
      If sKojIzv = "DF" Then Return ""
      Return "ANALITIKA NA RABOTNI NALOZI"
  End Function

  Protected Overrides Sub NacrtajEkran()

    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)


    Me.SetirajParamForma(TipoviMaski.Gusta)

    NovContainer(pnlLev)

    NovBezGroup()

    NadoluTekMe(0.1)
    DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    ' The group org-unit field is added only for "DF". Its text still reaches AnalDevFra for other
    ' non-"PD" values.
    If sKojIzv = "DF" Then DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

    DodPoleMe("m-datdok", 8, lblOd, txtOd)
    DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

    DodPoleMe("prazen", 10, lblCh, chSite)
    ' "PD" gets only a document type field. Any other value gets the article and tariff
    ' checkboxes, the partner field and the list of output document types.
    If sKojIzv = "PD" Then
      DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
    Else
      DodPoleMe("prazen", 10, lblArtikli, chArtikli)
      DodPoleMe("prazen", 10, lblPoTarifi, chPoTarifi)
      DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
      DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
    End If

    ZavrsiNovBezGroup()

    If sKojIzv = "PD" Then

      ' Each price option gets a radio button only when its caption in TekParam is non-blank.
      ' Selecting optPoDok first makes the per-document price the default.
      NovGroupRadio(grboxCeni, pnlLev, "meni-cena")
        DodPoleRadio("p-cena_podok", optPoDok)
        If TekParam.CenaNaslov1.ToString.Trim <> "" Then DodPoleRadio("qwe", optPoCena1)
        If TekParam.CenaNaslov2.ToString.Trim <> "" Then DodPoleRadio("qwe", optPoCena2)
        optPoDok.Checked = True
      ZavrsiGroupRadio(190)

    End If

    NovContainer(pnlDesen)
    DefContainer()
  End Sub

  Protected Overrides Sub DrugoLoad()

    Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        ' The start date defaults to the first date of the current year.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        optPoCena1.Font = New Font(TekProm.fontTek, 10)
        optPoCena1.Text = TekParam.CenaNaslov1
        optPoCena2.Font = New Font(TekProm.fontTek, 10)
        optPoCena2.Text = TekParam.CenaNaslov2

    lstTipDokProd.PopLst2Uslovi("sp_PodigniMatTipDok", "sifra_za", "1", "Dev", "D")
    lstTipDokProd.Height = 150
    lstTipDokProd.Width = 200

    chArtikli.Text = resTek.GetStrRob("p-po_art")

    chPoTarifi.Text = resTek.GetStrRob("p-po_tar")

  End Sub

  Protected Overrides Sub NaknPoPotv()

    Me.ActiveControl = txtOrgEd

  End Sub

  Protected Overrides Function TocnaVisina() As Integer
    Return ZgolemenaVisina(2)
  End Function

  Protected Overrides Sub IzvrsiPrikaz()

    Dim bDa As Boolean = True

    Dim dtOd, dtDo As String
    Dim KojaC As KojaCena = KojaCena.Osnovna
    Dim sCena As String = "Cena po dokument"
    Dim sArt As String
    Dim Nso As String = lstTipDokProd.DajCekiraniPoNovo
    Dim Nesaop As DaNe = DaNe.Ne

    ' When chSite is checked, both dates are passed as empty strings, so no date range is sent.
    If chSite.CheckState = CheckState.Unchecked Then
      dtOd = Convert.ToString(txtOd.Value)
      dtDo = Convert.ToString(txtDo.Value)
    Else
      dtOd = ""
      dtDo = ""
    End If

    ' With neither price option checked, the defaults apply: KojaCena.Osnovna with the label "Cena
    ' po dokument". Otherwise the checked option's price kind and its trimmed caption are used.
    If optPoCena1.Checked = bDa Then
      KojaC = KojaCena.DogCena
      sCena = optPoCena1.Text.Trim
    ElseIf optPoCena2.Checked = bDa Then
      KojaC = KojaCena.MalCena
      sCena = optPoCena2.Text.Trim
    End If

    ' The article choice is sent as "D" or "N". A checked tariff box sets Nesaop to DaNe.Da.
    If chArtikli.CheckState = CheckState.Unchecked Then
      sArt = "N"
    Else
      sArt = "D"
    End If
    If chPoTarifi.Checked = True Then
      Nesaop = DaNe.Da
    End If


    ' Only the non-"PD" call receives the checked list items, the partner and the group org unit.
    If sKojIzv = "PD" Then
      IzvFin.PreglDok(KadeIzv, txtOrgEd.Text.Trim, dtOd, dtDo, txtTipDok.Text.Trim, KojaC, sCena)
    Else
      IzvMater.AnalDevFra(KadeIzv, txtOrgEd.Text.Trim, dtOd, dtDo, Nso, txtKom.Text, txtGOrgEd.Text, sArt, Nesaop)
    End If

  End Sub

#End Region

#Region "Sostojba"
  ''' <summary>
  ''' Changing either date unchecks chSite, so the typed range takes effect.
  ''' </summary>
  Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
    chSite.CheckState = CheckState.Unchecked
  End Sub

  ''' <summary>
  ''' The org unit and the group org unit exclude each other: validating a non-blank one clears the
  ''' other.
  ''' </summary>
  Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
    If txtGOrgEd.Text.Trim <> "" Then
      txtOrgEd.Text = ""
    End If
  End Sub

  Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
    If txtOrgEd.Text.Trim <> "" Then
      txtGOrgEd.Text = ""
    End If
  End Sub

  Public Property KojIzv() As String
    Get
      Return sKojIzv
    End Get
    Set(ByVal Value As String)
      sKojIzv = Value
    End Set
  End Property

  Protected Overrides Function DefMeniLevo() As String()
      Dim sMeni() As String = {"", _
                             "a-ispfakt", _
                             "a-kalk", _
                             "a-analmatdok", _
                             "a-napl"}

      Return sMeni
  End Function
#End Region

End Class
