' Collects the filter values for a report (organisational unit, date, client, group, subgroup,
' article range, control number and sort order) and hands them to IzvMater.PreglZalAltKol.
' NacrtajEkran lays out the fields on pnlLev. DrugoLoad sets the starting focus, fills the sort
' list, renames several controls and applies the privilege filter. IzvrsiPrikaz turns the sort
' list's position into a one-letter code and runs the report with the text of each field.
Imports WTrgP.KonstWTrgP
Imports WTrgP.modPrv

Public Class PodgZalAltKolic
    Inherits PodgOpst

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Passes an empty string and False to the base along with AktMoznost, the value
    ''' PostaviPrivFilt later hands to RazresiPrivil.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

#Region "Metodi za obrabotka na druga forma"

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        ' Each field is registered with its label and input between NovBezGroup and
        ' ZavrsiNovBezGroup, in the order shown. The client and subgroup captions are looked up
        ' through AltIm.NajdiOpcImeMaska rather than given as fixed keys.
        NovBezGroup()
        Me.DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        Me.DodPoleMe("datum", 10, Me.lblDatum, Me.txtDatum)
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, Me.lblKom, Me.txtKom, Me.lblImeKom, 10)
        Me.DodPoleOpisMe("Grupa", 6, Me.lblGr, Me.txtGr, Me.lblImeGr, 10)
        Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, Me.lblPodg, Me.txtPodg, Me.lblImePodg, 10)
        Me.DodPoleOpisMe("p-art_od", 10, Me.lblArtOd, Me.txtArtOd, Me.lblImeArtOd, 10)
        Me.DodPoleOpisMe("p-art_do", 10, Me.lblArtDo, Me.txtArtDo, Me.lblImeArtDo, 10)
        Me.DodPoleMe("kontr-broj", 10, Me.lblKser, Me.txtKser)
        Me.DodPoleMe("p-podr", 10, Me.lblPodr, Me.lstPodr)
        ZavrsiNovBezGroup()
    End Sub

    ''' <summary>
    ''' Entry positions matter, because IzvrsiPrikaz maps list positions, not the stored codes, to
    ''' sort letters. Reordering or inserting entries here changes which sort the report receives.
    ''' </summary>
    Private Sub PopolniListi()

        'ListBoxot za podreduvanje
        Dim alPodr As New ArrayList
        Me.lstPodr.Font = New Font(TekProm.fontTekNum, 9.0!)
        With alPodr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "Podgrupa"))
            .Add(New ArrListBox(resTek.GetStrRob("Grupa"), "Grupa"))
            .Add(New ArrListBox(resTek.GetStrRob("Lokacija"), "Lokacija"))
            .Add(New ArrListBox(resTek.GetStrRob("ktodob"), "ktodob"))
            .Add(New ArrListBox(resTek.GetStrRob("Sifra2"), "artikli2"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime2"), "ime2"))
            .Add(New ArrListBox(resTek.GetStrRob("m-rok"), "m-rok"))
        End With
        With Me.lstPodr
            .DataSource = alPodr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOrgEd 'izbira najgorna sifra na pocetok
        PopolniListi()
        ' The names are set before PostaviPrivFilt, so RazresiPrivil is given the form with these
        ' control names already in place.
        IminjataPostavi()
        PostaviPrivFilt()
    End Sub

    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtArtOd.Name = "tArtOd"
        Me.txtArtDo.Name = "tArtDo"
        Me.txtPodg.Name = "tPodg"
        Me.txtGr.Name = "tGr"
        Me.txtKom.Name = "tKom"
        Me.lstPodr.Name = "olbPodr"
    End Sub

    Private Sub PostaviPrivFilt()

        ' The privilege name is assigned to txtKom before RazresiPrivil is called with the form
        ' and AktMoznost, so the tag exists when it runs.
        Me.txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto
        cPrivFilt = New PrivFilt()

        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

#End Region

    Protected Overrides Sub IzvrsiPrikaz()

        Dim sOrderBotto As String

        ' "S" covers TopIndex 0 and any value outside 1 to 8. For example, TopIndex 3, the Grupa
        ' entry's position, yields "G", and 8, the m-rok entry, yields "R".
        sOrderBotto = "S"
        If Me.lstPodr.TopIndex = 1 Then
            sOrderBotto = "A"
        ElseIf Me.lstPodr.TopIndex = 2 Then
            sOrderBotto = "P"
        ElseIf Me.lstPodr.TopIndex = 3 Then
            sOrderBotto = "G"
        ElseIf Me.lstPodr.TopIndex = 4 Then
            sOrderBotto = "L"
        ElseIf Me.lstPodr.TopIndex = 5 Then
            sOrderBotto = "K"
        ElseIf Me.lstPodr.TopIndex = 6 Then
            sOrderBotto = "C"
        ElseIf Me.lstPodr.TopIndex = 7 Then
            sOrderBotto = "B"
        ElseIf Me.lstPodr.TopIndex = 8 Then
            sOrderBotto = "R"
        End If

        ' The date control's Value goes through Konv.ObjVoStr so that the report receives text.
        ' Every other filter is the raw text box contents, which is an empty string when left
        ' blank.
        Call IzvMater.PreglZalAltKol( _
                KadeIzv, _
                txtOrgEd.Text, _
                Konv.ObjVoStr(txtDatum.Value), _
                txtKom.Text, _
                txtGr.Text, _
                txtPodg.Text, _
                txtArtOd.Text, _
                txtArtDo.Text, _
                sOrderBotto, _
                txtKser.Text)

    End Sub

End Class
