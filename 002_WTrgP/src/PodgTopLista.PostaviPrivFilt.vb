' Part of the top-list form that links filter fields to privileges, stores groups chosen in popup
' pickers and builds a comma-separated supplier list. It also shows or hides two check boxes
' depending on other selections. PostaviPrivFilt first gives each code field its privilege name,
' then hands the whole form to a new PrivFilt. The popup handlers copy the selected group into
' GrKupObj and GrArt when the popup reports back.
Imports System.Windows.Forms
Imports WTrgP.modPrv

Partial Public Class PodgTopLista
    Inherits WTrgP.PodgOpst

    Private Sub PostaviPrivFilt()
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        txtDrugo6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt6
        txtDrugo7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt7
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7
        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto
        txtOd.PrivFiltIme = PrivFilt.IminjaPrivil.Datum_Od
        ' The privilege names must be set before RazresiPrivil runs, since it receives the whole
        ' form. Each call replaces cPrivFilt with a new instance.
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub


    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub


    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        ' The Grkup argument is ignored; the group is read from the popup's GrKup property.
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub


    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        ' As with the customer popup, the event argument is ignored and GrArt is read from the
        ' popup.
        GrArt = wPopUpArt.GrArt

    End Sub

    ''' <summary>
    ''' Joins the four supplier fields with commas and skips blanks. For example, " 12 ", "", "7",
    ''' "" gives "12,7", and four blank fields give "".
    ''' </summary>
    Private Function OdrediDobav() As String
        Dim wDobav As String = ""
        DodajDob(wDobav, txtKom.Text)
        DodajDob(wDobav, txtKom2.Text)
        DodajDob(wDobav, txtKom3.Text)
        DodajDob(wDobav, txtKom4.Text)
        OdrediDobav = wDobav
    End Function

    ''' <summary>
    ''' wDobav is ByRef so each call appends to the caller's string. w1Dob is ByVal, so trimming it
    ''' leaves the text box untouched.
    ''' </summary>
    Private Shared Sub DodajDob(ByRef wDobav As String, ByVal w1Dob As String)

        w1Dob = w1Dob.Trim
        If w1Dob <> "" Then
            If wDobav <> "" Then
                wDobav += ","
            End If
            wDobav += w1Dob
        End If
    End Sub

    ''' <summary>
    ''' chkPatLok is shown only when optPoPat is ticked and Nagr2_PatnLokArt is "D". It is hidden
    ''' whenever optPoPat is not ticked, and its checked state is kept either way.
    ''' </summary>
    Private Sub rdb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If optPoPat.Checked = True Then
            If Nagr2_PatnLokArt = "D" Then
                chkPatLok.Visible = True
            End If
        Else
            chkPatLok.Visible = False
        End If
    End Sub

    Private Sub lstPat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPat.SelectedIndexChanged
        SetirajBezPromet()
    End Sub
    Private Sub SetirajBezPromet()
        ' Shown when any lstPat item is ticked or txtPat is not blank. Hiding it also unticks it,
        ' so a hidden box never stays checked.
        If lstPat.KolkuImaCekirani > 0 Or txtPat.Text.Trim <> "" Then
            chkBezPromet.Visible = True
        Else
            chkBezPromet.Visible = False
            chkBezPromet.Checked = False
        End If
    End Sub

End Class
