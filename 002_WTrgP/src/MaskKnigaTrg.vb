''' <summary>
''' Edits one trade book record held in a BazaKnigaTrg object, on a form built on MaskOpst. The
''' object raises DodeliOdObj to push its values into the controls. Each control's Validated handler
''' writes the edited value back, so the object and the screen stay in step field by field. The
''' internal number field is a Kluc tied to the same object and the four navigation buttons. When
''' Zemi.MojaOrgEd is set, the org-unit field is locked to it on load, put into records not loaded
''' from the database, and checked again before the record is accepted.
''' </summary>
Public Class MaskKnigaTrg
    Inherits WTrgP.MaskOpst
    ''' <summary>
    ''' Declared WithEvents so that the object's DodeliOdObj event reaches MojaKnigaTrg_DodeliOdObj;
    ''' it is the same object passed to the base constructor.
    ''' </summary>
    Private WithEvents MojaKnigaTrg As WTrgP.BazaKnigaTrg
    Private sPoraka As String = ""

    Sub New(ByVal LokObj As BazaKnigaTrg, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must be assigned before the Kluc is created, because the key control receives this
        ' object together with the navigation buttons.
        MojaKnigaTrg = LokObj

        txtInterenBr = New Kluc("KNIGATRG", 6, MojaKnigaTrg, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Error markers from GreskaProv are placed on this form.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-knigatrg", 550, TekProm.fontTekNum, 9, 670)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-intbr", 5, lblIntBr, txtInterenBr, lblIntBr1, 5)
        NadoluTekMe(0.5)
        DodPoleOpis("p-OE", 3, lblSifOE, txtSifraOE, lblImeOE, 20)
        DodPole("m-datdok", 8, lblDatDok, txtDatDok)
        DodPole("m-datknz", 8, lblDatKnz, txtDatKnz)
        DodPole("m-brdok", 15, lblBr, txtBroj)
        DodPole("m-opis", 40, lblOpis, txtOpis)
        NadoluTekMe(0.9)
        DodPole("m-prodvr", 9, lblPV, txtProdVred)
        DodPole("m-nabvr", 9, lblNV, txtNabVred)
        DodPole("m-vredprod", 9, lblVP, txtVredProd)
        ' The payment field is laid out only when the country parameter is "SR", though
        ' txtUplata_DR is still filled from the object in every case.
        If TekParam.Drzava = "SR" Then
            DodPole("m-uplatadr", 9, lblDR, txtUplata_DR)
        End If
        ZavrsiGroup(640)
        txtInterenBr.DelOdKluc = True
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return True
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        lblIntBr1.Visible = False

        ' The org-unit code is fixed and disabled only when MojaOrgEd has non-blank text.
        If Zemi.MojaOrgEd.Trim <> "" Then
            txtSifraOE.Text = Zemi.MojaOrgEd.Trim
            txtSifraOE.Enabled = False
        End If
        Me.ActiveControl = txtInterenBr
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object, then copies its values into the controls directly so the screen shows
        ' them; focus returns to the key field only when it is visible and enabled.
        MojaKnigaTrg.Odnovo()
        MojaKnigaTrg_DodeliOdObj()
        If txtInterenBr.Visible And txtInterenBr.Enabled Then
            Me.ActiveControl = txtInterenBr
        End If
    End Sub

    Private Sub MojaKnigaTrg_DodeliOdObj() Handles MojaKnigaTrg.DodeliOdObj
        With MojaKnigaTrg
            txtSifraOE.Text = Convert.ToString(.Sifra_OE)
            txtDatDok.Value = .Datum_Dok
            txtDatKnz.Value = .Datum_Knz
            txtBroj.Text = .Broj
            txtOpis.Text = .Opis
            txtProdVred.Text = Convert.ToString(.ProdVredn)
            txtVkalkDan.Text = Convert.ToString(.VkalkDan)
            txtObvrskaDan.Text = Convert.ToString(.ObvrskaDan)
            txtVredProd.Text = Convert.ToString(.VrednProd)
            txtNabVred.Text = Convert.ToString(.NabVred)
            txtUplata_DR.Text = Convert.ToString(.Uplata_DR)
        End With
        ' For records not loaded from the database, the fixed org unit replaces whatever the
        ' object holds. A record from the database keeps its own code on screen, and
        ' DrugoProveriAkc refuses it if that differs.
        If Zemi.MojaOrgEd.Trim <> "" AndAlso MojaKnigaTrg.SostObj <> SostDataObj.DefiniranOdBaza Then
            txtSifraOE.Text = Zemi.MojaOrgEd
        End If


    End Sub

    ''' <summary>
    ''' Returns True when no org unit is fixed. When one is fixed, the screen code must equal
    ''' MojaOrgEd exactly; on a match it is copied into the object before the record is accepted.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If Zemi.MojaOrgEd.Trim <> "" Then
            ' Vo slucaj ako se raboti za konkretna org.ed. pazi edno da
            'ne zapishe sto ne e korektno. Olesnuva uvozot.
            If txtSifraOE.Text <> Zemi.MojaOrgEd Then
                MessageBox.Show("DOZVOLENO E DA SE RABOTI SAMO ZA Org.ed. " & Zemi.MojaOrgEd)
                Return False
            End If
            MojaKnigaTrg.Sifra_OE = txtSifraOE.Text
            Return True
        End If


        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()

        ' Dim a(2) gives three slots, indexes 0 to 2, one per left-menu entry.
        Dim a(2) As String
        a(0) = "a-trg_kniga"
        a(1) = "a-analmatdok"
        a(2) = "a-izv_prom_ceni"
        Return a
    End Function

    Private Sub txtInterenBr_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInterenBr.Enter
        ' When focus enters the field, it is filled with the next number, unless a record loaded
        ' from the database is shown: its number is kept.
        If MojaKnigaTrg.SostObj <> SostDataObj.DefiniranOdBaza Then
            ' SledenBroj is queried over cn each time focus enters, so re-entering the field
            ' fetches the number again.
            txtInterenBr.Text = Convert.ToString(MojaKnigaTrg.SledenBroj(cn))
        End If
    End Sub

    Private Sub txtInterenBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInterenBr.Validated
        MojaKnigaTrg.InterenBr = Konv.TxtVoInt(txtInterenBr.Text)
    End Sub

    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        ' The old value is compared before it is overwritten. If the document date was the 3rd and
        ' the user enters the 5th, the booking date becomes the 5th on screen and in the object.
        ' Leaving the document date unchanged keeps a separately edited booking date.
        Dim bPromena As Boolean = Not Object.Equals(MojaKnigaTrg.Datum_Dok, txtDatDok.Value)
        MojaKnigaTrg.Datum_Dok = txtDatDok.Value
        If bPromena Then
            Me.txtDatKnz.Value = txtDatDok.Value
            MojaKnigaTrg.Datum_Knz = txtDatDok.Value
        End If
    End Sub

    Private Sub txtDatKnz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatKnz.Validated
        MojaKnigaTrg.Datum_Knz = txtDatKnz.Value
    End Sub

    Private Sub txtBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj.Validated
        MojaKnigaTrg.Broj = txtBroj.Text
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojaKnigaTrg.Opis = txtOpis.Text
    End Sub

    Private Sub txtProdVred_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProdVred.Validated
        ' Decimal fields all pass through Konv.TxtVoDec and reach the object as soon as their
        ' control is validated.
        MojaKnigaTrg.ProdVredn = Konv.TxtVoDec(txtProdVred.Text)
    End Sub

    Private Sub txtVkalkDan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVkalkDan.Validated
        MojaKnigaTrg.VkalkDan = Konv.TxtVoDec(txtVkalkDan.Text)
    End Sub

    Private Sub txtObvrskaDan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtObvrskaDan.Validated
        MojaKnigaTrg.ObvrskaDan = Konv.TxtVoDec(txtObvrskaDan.Text)
    End Sub

    Private Sub txtVredProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVredProd.Validated
        MojaKnigaTrg.VrednProd = Konv.TxtVoDec(txtVredProd.Text)
    End Sub

    Private Sub txtNabVred_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabVred.Validated
        MojaKnigaTrg.NabVred = Konv.TxtVoDec(txtNabVred.Text)
    End Sub


    Private Sub txtSifraOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOE.Validated
        ' The code is trimmed before it reaches the object.
        MojaKnigaTrg.Sifra_OE = txtSifraOE.Text.Trim
    End Sub

    Private Sub txtUplata_DR_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUplata_DR.Validated
        MojaKnigaTrg.Uplata_DR = Konv.TxtVoDec(txtUplata_DR.Text)
    End Sub

End Class
