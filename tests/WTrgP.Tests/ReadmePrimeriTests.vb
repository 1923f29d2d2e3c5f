' These tests run worked examples end to end through the screens' own code, using the shared
' SqlStandIn fixture. They cover an export that writes text files, a register import that reads a
' file relative to the current directory, the tax saved on a combined invoice, and re-saving a
' seeded document type. Two tests change process-wide state before the screen runs: one sets PATH,
' and the other sets the current directory, which its Finally block restores.
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' README's examples as written: a-export and a-raskn in the program's own folder
''' c:\izvestai\, a-zb-prev-form's tax, a-tipdok's seeded type 945.
''' </summary>
<Collection("WTrgP")>
Public Class ReadmePrimeriTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub EksportotGiPisuvaFajloviteVoPapkataIzvestai()
        ' bcp on PATH: a launcher of the stand-in bcp.exe, as README sets it up.
        Dim Bin As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-bcp59-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(Bin)
        ' The script hands all its arguments to the built bcp.exe under mono. Prepending its
        ' folder to PATH, with ":" as the Unix separator, lets the program's bcp call find it
        ' first.
        File.WriteAllText(Bin & "/bcp", "#!/bin/sh" & vbLf & "exec mono """ & Path.GetFullPath(Path.Combine(Sql.Papka, "../../../../../stubs/Bcp/bin/Debug/net48/bcp.exe")) & """ ""$@""" & vbLf)
        Process.Start("chmod", "+x " & Bin & "/bcp").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' Konfig org_ed_so_ceni_kasa_xml 65, then Zapiši.
        Sql.VoEkran(Of WTrgP.ObrExp)(Poraki, Sub()
                                                ' This is set before the screen opens. 65 then
                                                ' appears as the first tab-separated column of the
                                                ' expected line.
                                                WTrgP.Zemi.OrgEdSoCeniKasaXML = 65
                                                SqlStandIn.Meni("a-export")()
                                            End Sub, Sub(o) Klikni(o, "cmdObrabotka"))
        ' The file is read before the five export files are deleted, so the assertion still has
        ' its contents.
        Dim Lanvenex As String() = File.ReadAllLines("c:/izvestai/Lanvenex1.txt")
        For Each f As String In {"grupi1", "podgrup1", "Abarkod1", "Katart1", "Lanvenex1"}
            File.Delete("c:/izvestai/" & f & ".txt")
        Next
        Assert.Equal({"65" & vbTab & "65001" & vbTab & "65.000000" & vbTab & "40.000000"}, Lanvenex)
    End Sub

    <Fact>
    Public Sub RasknizuvanjetoGoCitaFajlotOdPapkataNaProgramata()
        ' The program in another working folder than the stand-in's (README: the stand-in started
        ' from the repository's root), the register's empty file in its c:\izvestai\.
        Dim Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-raskn59-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(Papka & "/c:/izvestai")
        File.WriteAllText(Papka & "/c:/izvestai/WProm0.txt", "")
        Dim Tekst As String = ""
        Environment.CurrentDirectory = Papka
        Try
            Sql.VoEkran(Of WTrgP.ObrRasknKasa)(Poraki, SqlStandIn.Meni("a-raskn"),
                Sub(o)
                    Klikni(o, "cmdObrabotka")
                    Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub)
        Finally
            ' The working directory is moved back before the delete, so the folder being removed
            ' is no longer the current directory.
            Environment.CurrentDirectory = Sql.Papka
            Directory.Delete(Papka, True)
        End Try
        Assert.Contains("Zemeni podatoci od proda`ba vo TMP. od WProm0.txt", Tekst)
        Assert.Contains("Vneseno. za market 50, datum 20/05/24 - dokument 101", Tekst)
    End Sub

    <Fact>
    Public Sub ZbirnataFakturaGoNosiDanokotNaDveteIspratnici()
        Sql.VoEkran(Of WTrgP.ObrZbPrevForm)(Poraki, SqlStandIn.Meni("a-zb-prev-form"),
            Sub(e)
                Vnesi(e, "txtSifGOe", "IS")
                Vnesi(e, "txtSifraPrev", "000002")
                ' The DateTimePicker's Value is set directly, and the button steps run only after
                ' both dates are set.
                CType(SqlStandIn.Kontrola(e, "txtDatumOd"), DateTimePicker).Value = New Date(2027, 5, 1)
                CType(SqlStandIn.Kontrola(e, "txtDatumDo"), DateTimePicker).Value = New Date(2027, 5, 31)
                Klikni(e, "cmdRaspr")
                Klikni(e, "cmdSite")
                Klikni(e, "cmdObrabotka")
                e.Close()
            End Sub)
        ' Notes 140/3 and 140/4: 1800 and 2400 with 5 % tax in the price, 85.71 + 114.29.
        Dim Zacuvana As String = Sql.Log().Split({vbLf}, StringSplitOptions.None).Last(Function(l) l.Contains("EXEC sp_ZacuvajDokrZb @"))
        ' 1800 + 2400 gives 4200.
        Assert.Contains("@Toc200=4200", Zacuvana)
        ' 85.71 + 114.29 gives 200.
        Assert.Contains("@Danok2=200", Zacuvana)
    End Sub

    <Fact>
    Public Sub SeedovaniotTipDokumentSeZacuvuvaPovtorno()
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                 Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt("a-tipdok", "", "", "", Nothing, Nothing)
                                                 ' Typing the seeded code 945 loads the existing
                                                 ' type, so cmdPotv changes it rather than adding a
                                                 ' new one.
                                                 Vnesi(Maska, "txtSifra", "945")
                                                 Klikni(Maska, "cmdPotv")
                                                 Maska.Close()
                                             End Sub, Sub(m) Klikni(m, "KopceDA"))
        Assert.Empty(Poraki)
        ' The trailing comma matches only a call in which 945 is followed by further parameters.
        Assert.Contains("EXEC SP_IzmeniTipDok @Sifra_Dok=945,", Sql.Log())
    End Sub
End Class
