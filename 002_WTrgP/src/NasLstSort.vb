''' <summary>
''' Podreduvaci za NasLstEd (ListViewItemSorter) po klik na naslov na kolona: po broj, po datum ili
''' po tekst, rastecki ili opagacki spored LstTekPodred.
''' </summary>
Public Class NasLstSort

    ''' <summary>
    ''' Zaednicko za trite: tekstot na kelijata vo kolonata i nasokata.
    ''' </summary>
    Public MustInherit Class SortOpst
        Implements IComparer

        Private bKolona As Integer
        Private bPodred As NasLstEd.LstTekPodred

        Public Sub New(ByVal Kolona As Integer, ByVal Podred As NasLstEd.LstTekPodred)
            bKolona = Kolona
            bPodred = Podred
        End Sub

        ''' <summary>
        ''' Reads the two rows' cells in the chosen column, lets the subclass compare them, and then
        ''' flips the sign for Opagacki; for example SortPoBroj on cells "5" and "12" gives -1
        ''' ascending, and with Opagacki it gives 1, so the 12 row comes first.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim Rez As Integer = SporediTekst(Kelija(x), Kelija(y))
            If bPodred = NasLstEd.LstTekPodred.Opagacki Then Rez = -Rez
            Return Rez
        End Function

        ''' <summary>
        ''' The CType throws InvalidCastException for anything that is not a ListViewItem. A column
        ''' index at or past the row's SubItems count yields "", so short rows sort as empty cells
        ''' rather than failing. Index 0 is the item's own text.
        ''' </summary>
        Private Function Kelija(ByVal Red As Object) As String
            Dim Item As ListViewItem = CType(Red, ListViewItem)
            If bKolona < Item.SubItems.Count Then Return Item.SubItems(bKolona).Text
            Return ""
        End Function

        Protected MustOverride Function SporediTekst(ByVal Tekst1 As String, ByVal Tekst2 As String) As Integer
    End Class

    Public Class SortPoBroj
        Inherits SortOpst

        Public Sub New(ByVal Kolona As Integer, ByVal Podred As NasLstEd.LstTekPodred)
            MyBase.New(Kolona, Podred)
        End Sub

        Protected Overrides Function SporediTekst(ByVal Tekst1 As String, ByVal Tekst2 As String) As Integer
            ' Both cells are trimmed before Konv.TxtVoDec, so padding around a number does not
            ' change its place in the order.
            Return Konv.TxtVoDec(Tekst1.Trim).CompareTo(Konv.TxtVoDec(Tekst2.Trim))
        End Function
    End Class

    Public Class SortPoDatum
        Inherits SortOpst

        Public Sub New(ByVal Kolona As Integer, ByVal Podred As NasLstEd.LstTekPodred)
            MyBase.New(Kolona, Podred)
        End Sub

        Protected Overrides Function SporediTekst(ByVal Tekst1 As String, ByVal Tekst2 As String) As Integer
            ' Unlike SortPoBroj, the cell text goes to Konv.TxtVoDate without Trim.
            Return Konv.TxtVoDate(Tekst1).CompareTo(Konv.TxtVoDate(Tekst2))
        End Function
    End Class

    Public Class SortPoTekst
        Inherits SortOpst

        Public Sub New(ByVal Kolona As Integer, ByVal Podred As NasLstEd.LstTekPodred)
            MyBase.New(Kolona, Podred)
        End Sub

        Protected Overrides Function SporediTekst(ByVal Tekst1 As String, ByVal Tekst2 As String) As Integer
            ' Comparison uses the current culture and ignores case, so "abc" and "ABC" compare as
            ' equal and their relative order is not fixed by this comparer.
            Return String.Compare(Tekst1, Tekst2, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

End Class
