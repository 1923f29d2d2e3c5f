' Drives a device through three native entry points of ESL.dll, using the device number, IP
' address and port given to the constructor. Zapocni and Zavrsi pass those three values to the
' open and close entry points. The antenna, promotion and price methods all call the single INS
' entry point, each with the device number and eight integers. Every public method turns a native
' result of 1 into True and any other result into False.
Imports System.Runtime.InteropServices


Public Class ESLUred

    Private m_BrUred As Int32
    Private m_IPAdresa As String
    Private m_BrPorta As Int32


    <DllImport("ESL.dll", EntryPoint:="OPT", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function OtvoriPort(ByVal n As Int32, <[In]()> ByVal ip As String, ByVal pn As Int32) As Int32
    End Function


    <DllImport("ESL.dll", EntryPoint:="CPT", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function ZatvoriPort(ByVal n As Int32, <[In]()> ByVal ip As String, ByVal pn As Int32) As Int32
    End Function

    ''' <summary>
    ''' All command methods share this entry point and differ only in the integers after the device
    ''' number. Callers pass strings such as "0", which Visual Basic converts to Int32 before the
    ''' call.
    ''' </summary>
    <DllImport("ESL.dll", EntryPoint:="INS", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function Pravi(ByVal n As Int32, ByVal ID As Int32, ByVal b As Int32, ByVal c As Int32, ByVal d As Int32, ByVal e As Int32, ByVal f As Int32, ByVal g As Int32, ByVal h As Int32) As Int32
    End Function


    Public Sub New(ByVal BrUred As Int32, ByVal IPAdresa As String, ByVal BrPorta As Int32)
        m_BrUred = BrUred
        m_IPAdresa = IPAdresa
        m_BrPorta = BrPorta

    End Sub

    Public Function Zapocni() As Boolean
        Dim pom As Int32 = 0

        pom = OtvoriPort(m_BrUred, m_IPAdresa, m_BrPorta)

        If pom = 1 Then
            Zapocni = True
        Else
            Zapocni = False
        End If

    End Function

    Public Function Zavrsi() As Boolean
        Dim pom As Int32 = 0

        pom = ZatvoriPort(m_BrUred, m_IPAdresa, m_BrPorta)

        If pom = 1 Then
            Zavrsi = True
        Else
            Zavrsi = False
        End If

    End Function

    ''' <summary>
    ''' The antenna number goes in the last slot, with every other slot zero.
    ''' </summary>
    Public Function VkluciAntena(ByVal BrAntena As Int32) As Boolean
        Dim pom As Int32 = 0

        pom = Pravi(m_BrUred, 0, "0", "0", "0", "0", "0", "0", BrAntena.ToString)

        If pom = 1 Then
            VkluciAntena = True
        Else
            VkluciAntena = False
        End If

    End Function

    ''' <summary>
    ''' Same call shape as VkluciAntena, with the fixed value 3 in the last slot.
    ''' </summary>
    Public Function IskluciAnteni() As Boolean
        Dim pom As Int32 = 0

        pom = Pravi(m_BrUred, 0, "0", "0", "0", "0", "0", "0", "3")

        If pom = 1 Then
            IskluciAnteni = True
        Else
            IskluciAnteni = False
        End If

    End Function


    ''' <summary>
    ''' VkluciPromocija and IskluciPromocija differ only in the next-to-last slot, 1 versus 0, and
    ''' both put 15 in the last slot.
    ''' </summary>
    Public Function VkluciPromocija(ByVal ID As Int32) As Boolean
        Dim pom As Int32 = 0

        pom = Pravi(m_BrUred, ID, "0", "0", "0", "0", "0", "1", "15")

        If pom = 1 Then
            VkluciPromocija = True
        Else
            VkluciPromocija = False
        End If

    End Function

    Public Function IskluciPromocija(ByVal ID As Int32) As Boolean
        Dim pom As Int32 = 0

        pom = Pravi(m_BrUred, ID, "0", "0", "0", "0", "0", "0", "15")

        If pom = 1 Then
            IskluciPromocija = True
        Else
            IskluciPromocija = False
        End If

    End Function


    Public Function PostaviCena(ByVal Cena As Decimal, ByVal ID As Int32, ByVal Sektor As Integer) As Boolean
        Dim pom As Int32 = 0
        Dim Cifra5 As String
        Dim Cifra4 As String
        Dim Cifra3 As String
        Dim Cifra2 As String
        Dim Cifra1 As String
        Dim DecCiper As String

        Dim bCifr5 As Boolean
        Dim CenaDec As String


        ' The 0000.00 format rounds to two decimals and pads to four integer digits. Removing both
        ' "." and "," strips whichever decimal separator the culture uses, leaving six digits:
        ' 12.5 becomes "0012.50" and then "001250".
        CenaDec = Cena.ToString("0000.00")

        CenaDec = CenaDec.Replace(".", "")
        CenaDec = CenaDec.Replace(",", "")


        ' Positions are read as thousands, hundreds, tens, units, tenths and hundredths. A Cena of
        ' 10000 or more gives a longer string, and these positions then read only its first six
        ' digits.
        Cifra5 = CenaDec.Substring(0, 1)
        Cifra4 = CenaDec.Substring(1, 1)
        Cifra3 = CenaDec.Substring(2, 1)
        Cifra2 = CenaDec.Substring(3, 1)
        Cifra1 = CenaDec.Substring(4, 1)
        DecCiper = CenaDec.Substring(5, 1)

        ' bCifr5 turns True at the first non-zero digit, so only the leading run of zeros among
        ' the first three positions becomes 15, while a later zero and the units digit stay 0. For
        ' example, 12.5 sends 15, 15, 1, 2, 5, 0, and 0.5 sends 15, 15, 15, 0, 5, 0.
        bCifr5 = False

        If Cifra5 = "0" And bCifr5 = False Then
            Cifra5 = "15"
        Else
            bCifr5 = True
        End If

        If Cifra4 = "0" And bCifr5 = False Then
            Cifra4 = "15"
        Else
            bCifr5 = True
        End If

        If Cifra3 = "0" And bCifr5 = False Then
            Cifra3 = "15"
        Else
            bCifr5 = True
        End If

        pom = Pravi(m_BrUred, ID, Cifra5, Cifra4, Cifra3, Cifra2, Cifra1, DecCiper, Sektor)


        If pom = 1 Then
            PostaviCena = True
        Else
            PostaviCena = False
        End If

    End Function

End Class
