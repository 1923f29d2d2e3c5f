' Saves and restores the state of a form's input controls in an XML file under C:\ib\wtrg\Data,
' named after KojaPodg. NajdiKontr collects the named controls by walking the form's containers.
' WriteUserPref writes one Kontrola element per collected control. GetUserPref reads the file back
' through CitajPrefOdXml and applies each value to the control with the same name. DefPostavi uses
' the same file only to decide which controls to reset to blank defaults, so a file must be saved
' before restoring or resetting has any effect.
Option Strict On
Public Class UsrPrefer
  ''' <summary>
  ''' Holds one saved entry: the control name from the ImePole attribute and the element's text
  ''' content.
  ''' </summary>
  Private Structure SitePrefPolinja
    Dim ImePole As String
    Dim VrednPole As String
  End Structure

  ''' <summary>
  ''' Returns True once the whole file is written. On any exception it closes the writer, shows the
  ''' message and returns False.
  ''' </summary>
  Public Shared Function WriteUserPref(ByVal VoForma As Form, ByVal KojaPodg As String) As Boolean
    Dim kontr() As Control
    Dim ak As Boolean = True
    Dim iStreamWriter As IO.StreamWriter = Nothing

    WriteUserPref = False
    Try
      ' An empty result comes back as an array with upper bound -1, so both checks are needed, and
      ' nothing is written in that case.
      NajdiKontr(VoForma, kontr)
      If IsNothing(kontr) Then Return False
      If UBound(kontr) < 0 Then Return False
      If Not System.IO.Directory.Exists("C:\ib\wtrg\Data") Then
        System.IO.Directory.CreateDirectory("C:\ib\wtrg\Data")
      End If
      Dim PomStr As String = "C:\ib\wtrg\Data\" & KojaPodg & ".xml"
      ' FileMode.Create replaces any earlier file for the same KojaPodg.
      Dim iFileStream As New IO.FileStream(PomStr, IO.FileMode.Create)
      iStreamWriter = New IO.StreamWriter(iFileStream)

      Dim c As Control
      Dim i As Integer
      Dim iUB As Integer
      Dim iDTP As DatumTextBox
      Dim iChck As OpstCheckBox
      Dim iRadio As OpstRadioButton
      Dim iTxt As OpstTextBox
      Dim i2Txt As StrTextBox
      Dim i3Txt As NumTextBox
      Dim i4Txt As TugaSifra
      Dim DOpstLista As OpstListBox
      Dim iDCL As OpstChkListBox
      iUB = UBound(kontr)
      iStreamWriter.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
      iStreamWriter.WriteLine("<Podg>")
      For i = 0 To iUB
        c = kontr(i)
        iStreamWriter.Write("    <Kontrola")
        iStreamWriter.Write(" ImePole=""" & CStr(kontr(i).Name) & """")
        iStreamWriter.Write(">")
        ' The first matching TypeOf branch decides the format. A control that matches no branch
        ' still gets an empty Kontrola element.
        If TypeOf c Is DatumTextBox Then
          iDTP = CType(c, DatumTextBox)
          ' A date equal to the current day is stored as the word today, so a restore on a later
          ' day shows that later day. Any other date is stored as two-digit day, month and year.
          If iDTP.Value = Date.Today Then
            iStreamWriter.Write("today")
          Else
            iStreamWriter.Write(Format(iDTP.Value, "dd.MM.yy"))
          End If
        ElseIf TypeOf c Is OpstCheckBox Then
          iChck = CType(c, OpstCheckBox)
          ' ak is always True, so this writes D when checked and N otherwise.
          If iChck.Checked = ak Then
            iStreamWriter.Write("D")
          Else
            iStreamWriter.Write("N")
          End If
        ElseIf TypeOf c Is OpstRadioButton Then
          iRadio = CType(c, OpstRadioButton)
          If iRadio.Checked = ak Then
            iStreamWriter.Write("D")
          Else
            iStreamWriter.Write("N")
          End If
        ElseIf TypeOf c Is OpstTextBox Then
          iTxt = CType(c, OpstTextBox)
          ' Escape turns characters such as < and & into entities so the text cannot break the
          ' element. The reader decodes them again when the content is read.
          iStreamWriter.Write(System.Security.SecurityElement.Escape(iTxt.Text))
        ElseIf TypeOf c Is StrTextBox Then
          i2Txt = CType(c, StrTextBox)
          iStreamWriter.Write(System.Security.SecurityElement.Escape(i2Txt.Text))
        ElseIf TypeOf c Is NumTextBox Then
          i3Txt = CType(c, NumTextBox)
          iStreamWriter.Write(System.Security.SecurityElement.Escape(i3Txt.Text))
        ElseIf TypeOf c Is TugaSifra Then
          i4Txt = CType(c, TugaSifra)
          iStreamWriter.Write(System.Security.SecurityElement.Escape(i4Txt.Text))
        ElseIf TypeOf c Is GroupBox Then
          ' For a group box only its visibility is saved, as D or N.
          If c.Visible = ak Then
            iStreamWriter.Write("D")
          Else
            iStreamWriter.Write("N")
          End If
        ElseIf TypeOf c Is OpstListBox Then
          DOpstLista = CType(c, OpstListBox)
          ' Only the scroll position is saved; GetUserPref later both scrolls to that index and
          ' selects it.
          iStreamWriter.Write(DOpstLista.TopIndex.ToString())
        ElseIf TypeOf c Is OpstChkListBox Then
          iDCL = CType(c, OpstChkListBox)
          ' GetUserPref splits this string on commas and passes the parts to CekirajOdLista.
          iStreamWriter.Write(iDCL.DajCekirani())
        End If
        iStreamWriter.WriteLine("</Kontrola>")
      Next
      iStreamWriter.WriteLine("</Podg>")
      iStreamWriter.Flush()
      iStreamWriter.Close()
      Return True
    Catch ex As Exception
      If iStreamWriter IsNot Nothing Then iStreamWriter.Close()
      MsgBox(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Returns False when the file is missing, unreadable or empty, or when the form has no
  ''' collectable controls. An exception shows its message and also returns False.
  ''' </summary>
  Public Shared Function GetUserPref(ByVal VoForma As Form, ByVal KojaPodg As String) As Boolean
    Dim PodgPref() As SitePrefPolinja
    Dim kontr() As Control
    Try
      CitajPrefOdXml(KojaPodg, PodgPref)
      If IsNothing(PodgPref) OrElse UBound(PodgPref) < 0 Then Return False
      NajdiKontr(VoForma, kontr)
      If IsNothing(kontr) OrElse UBound(kontr) < 0 Then Return False
      Dim iUBp, iUBk, i, j As Integer
      Dim PomStr As String
      Dim c As Control
      Dim iDTP As DatumTextBox
      Dim iChck As OpstCheckBox
      Dim iRadio As OpstRadioButton
      Dim iTxt As OpstTextBox
      Dim i2Txt As StrTextBox
      Dim i3Txt As NumTextBox
      Dim i4Txt As TugaSifra
      Dim DOpstLista As OpstListBox
      Dim value As Integer
      Dim ValueList As String()
      Dim iDCL As OpstChkListBox
      Dim sCekirani As String
      iUBp = UBound(PodgPref)
      iUBk = UBound(kontr)
      For i = 0 To iUBk
        PomStr = CStr(kontr(i).Name())
        c = kontr(i)

        If PomStr.Trim() = "" Then Continue For
        For j = 0 To iUBp
          ' Only the first entry with a matching name is applied. Exit For ends the search, so
          ' later duplicates are ignored.
          If PomStr = PodgPref(j).ImePole Then
            If TypeOf c Is DatumTextBox Then
              iDTP = CType(c, DatumTextBox)
              If PodgPref(j).VrednPole = "today" Then
                iDTP.Value = Today
              Else
                ' Konv.ObjVoDate receives the dd.MM.yy text exactly as WriteUserPref wrote it.
                iDTP.Value = Konv.ObjVoDate(PodgPref(j).VrednPole)
              End If
            ElseIf TypeOf c Is OpstCheckBox Then
              iChck = CType(c, OpstCheckBox)
              ' Any value other than D, including an empty one, unchecks the box.
              If Konv.ObjVoStr(PodgPref(j).VrednPole) = "D" Then
                iChck.Checked = True
              Else
                iChck.Checked = False
              End If
            ElseIf TypeOf c Is OpstRadioButton Then
              iRadio = CType(c, OpstRadioButton)
              If Konv.ObjVoStr(PodgPref(j).VrednPole) = "D" Then
                iRadio.Checked = True
              Else
                iRadio.Checked = False
              End If
            ElseIf TypeOf c Is OpstTextBox Then
              iTxt = CType(c, OpstTextBox)
              iTxt.Text = Konv.ObjVoStr(PodgPref(j).VrednPole)
            ElseIf TypeOf c Is StrTextBox Then
              i2Txt = CType(c, StrTextBox)
              i2Txt.Text = Konv.ObjVoStr(PodgPref(j).VrednPole)
            ElseIf TypeOf c Is NumTextBox Then
              i3Txt = CType(c, NumTextBox)
              i3Txt.Text = Konv.ObjVoStr(PodgPref(j).VrednPole)
            ElseIf TypeOf c Is TugaSifra Then
              i4Txt = CType(c, TugaSifra)
              i4Txt.Text = Konv.ObjVoStr(PodgPref(j).VrednPole)
            ElseIf TypeOf c Is GroupBox Then
              If Konv.ObjVoStr(PodgPref(j).VrednPole) = "D" Then
                c.Visible = True
              Else
                c.Visible = False
              End If
            ElseIf TypeOf c Is OpstListBox Then
              DOpstLista = CType(c, OpstListBox)
              value = Konv.ObjVoInt(PodgPref(j).VrednPole)

              ' The bound check skips a saved index the list can no longer show; for example, a
              ' saved 7 is ignored when the list has 5 items.
              If value < DOpstLista.Items.Count Then
                DOpstLista.TopIndex = value
                DOpstLista.SetSelected(value, True)
              End If
            ElseIf TypeOf c Is OpstChkListBox Then
              iDCL = CType(c, OpstChkListBox)
              sCekirani = Konv.ObjVoStr(PodgPref(j).VrednPole)
              ' An empty saved value leaves the list's current checks untouched.
              If sCekirani.Trim <> "" Then
                ValueList = Split(sCekirani, ",")
                iDCL.CekirajOdLista(ValueList)
              End If
            End If
            Exit For
          End If
        Next
      Next
      Return True
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Starts with 101 slots, lets the recursive walk grow the array by 100 at a time, then trims it
  ''' to the number found. With nothing found, trimming to -1 leaves an empty array whose UBound is
  ''' -1.
  ''' </summary>
  Private Shared Sub NajdiKontr(ByVal VoForma As Form, ByRef kontr() As Control)
    Dim iUB As Integer = 100
    ReDim kontr(iUB)
    Dim Najdeni As Integer = -1
    GeneralnoNajdiKontr(VoForma, kontr, iUB, Najdeni)
    ReDim Preserve kontr(Najdeni)
  End Sub

  ''' <summary>
  ''' Walks the controls depth-first. iUB and Najdeni are passed by reference, so every level of the
  ''' recursion appends to the same array in visiting order.
  ''' </summary>
  Private Shared Sub GeneralnoNajdiKontr( _
      ByVal MojContainer As Control, _
      ByRef kontr() As Control, _
      ByRef iUB As Integer, _
      ByRef Najdeni As Integer)
    Dim c As Control
    Dim Ts As String
    For Each c In MojContainer.Controls
      Ts = c.GetType.Name
      ' Matching uses the exact runtime type name, so a derived type with a different name is not
      ' searched into and is handled as an ordinary control.
      If Ts = "OpstMaskTabPage" OrElse Ts = "OpstEdenTabPage" OrElse Ts = "TabControl" OrElse Ts = "Panel" Then
        GeneralnoNajdiKontr(c, kontr, iUB, Najdeni)
      ElseIf Ts = "GroupBox" Then
        ' An unnamed group box is only searched through. A named one is stored itself, so its
        ' visibility can be saved, and then searched.
        If c.Name = "" Then
          GeneralnoNajdiKontr(c, kontr, iUB, Najdeni)
        Else
          Najdeni = Najdeni + 1
          If Najdeni > iUB Then
            iUB = iUB + 100
            ReDim Preserve kontr(iUB)
          End If
          kontr(Najdeni) = c
          GeneralnoNajdiKontr(c, kontr, iUB, Najdeni)
        End If
      ElseIf Ts <> "Label" AndAlso c.Name <> "" Then
        Najdeni = Najdeni + 1
        If Najdeni > iUB Then
          iUB = iUB + 100
          ReDim Preserve kontr(iUB)
        End If
        kontr(Najdeni) = c
      End If
    Next
  End Sub

  ''' <summary>
  ''' Fills KoiPolinja with the saved pairs and returns True. If the file does not exist, it returns
  ''' False and leaves the array untouched. On a read error it shows the message and sets the array
  ''' to Nothing, which is why callers test IsNothing.
  ''' </summary>
  Private Shared Function CitajPrefOdXml(ByVal KojaPodg As String, ByRef KoiPolinja() As SitePrefPolinja) As Boolean
    Dim MK As Xml.XmlTextReader = Nothing
    Try
      Dim PomStr As String = "C:\ib\wtrg\Data\" & KojaPodg & ".xml"
      MK = New Xml.XmlTextReader(PomStr)
      ' With no resolver, external entities and DTD references are not fetched.
      MK.XmlResolver = Nothing
      If Not System.IO.File.Exists(PomStr) Then Return False
      Dim i, iUB As Integer
      i = -1
      iUB = 100
      ReDim KoiPolinja(iUB)
      MK.WhitespaceHandling = Xml.WhitespaceHandling.None
      ' MoveToContent lands on the Podg root and Read moves to its first child, so the loop starts
      ' on the first Kontrola element.
      MK.MoveToContent()
      MK.Read()
      ' ReadElementString consumes the whole element and leaves the reader on the next sibling.
      ' Reaching the closing Podg tag, or an element with another name, ends the loop.
      While MK.Name() = "Kontrola"
        i = i + 1
        If i > iUB Then
          iUB = iUB + 100
          ReDim Preserve KoiPolinja(iUB)
        End If
        With KoiPolinja(i)
          ' The attribute must be read before ReadElementString moves past the element.
          .ImePole = MK.GetAttribute("ImePole")
          .VrednPole = MK.ReadElementString("Kontrola")
        End With
      End While
      MK.Close()
      ' Trims the array to the number of entries read; a file with no Kontrola entries gives an
      ' empty array with upper bound -1.
      iUB = i
      ReDim Preserve KoiPolinja(iUB)
      Return True
    Catch ex As Exception
      If MK IsNot Nothing Then MK.Close()
      KoiPolinja = Nothing
      MsgBox(ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Resets only the controls named in the saved file: dates to today, check boxes and radio
  ''' buttons off, text boxes cleared and checked lists unchecked. Group boxes and OpstListBox have
  ''' no branch and keep their state. Exceptions raised while setting the controls are not caught
  ''' here.
  ''' </summary>
  Public Shared Sub DefPostavi(ByVal VoForma As PodgOpst, ByVal KojaPodg As String)
    Dim PodgPref() As SitePrefPolinja
    CitajPrefOdXml(KojaPodg, PodgPref)
    If IsNothing(PodgPref) Then Exit Sub
    If UBound(PodgPref) < 0 Then Exit Sub
    Dim kontr() As Control
    NajdiKontr(VoForma, kontr)
    If IsNothing(kontr) Then Exit Sub
    If UBound(kontr) < 0 Then Exit Sub
    Dim iUBp, iUBk, i, j As Integer
    Dim c As Control
    Dim PomStr As String
    Dim iDTP As DatumTextBox
    Dim iChck As OpstCheckBox
    Dim iRadio As OpstRadioButton
    Dim iTxt As OpstTextBox
    Dim i2Txt As StrTextBox
    Dim i3Txt As NumTextBox
    Dim i4Txt As TugaSifra
    Dim iDCL As OpstChkListBox
    iUBp = UBound(PodgPref)
    iUBk = UBound(kontr)
    For i = 0 To iUBk
      c = kontr(i)
      PomStr = CStr(c.Name())
      If PomStr.Trim() = "" Then Continue For
      For j = 0 To iUBp
        If PomStr = PodgPref(j).ImePole Then
          If TypeOf c Is DatumTextBox Then
            iDTP = CType(c, DatumTextBox)
            iDTP.Value = Date.Today
          ElseIf TypeOf c Is OpstCheckBox Then
            iChck = CType(c, OpstCheckBox)
            iChck.Checked = False
          ElseIf TypeOf c Is OpstRadioButton Then
            iRadio = CType(c, OpstRadioButton)
            iRadio.Checked = False
          ElseIf TypeOf c Is OpstTextBox Then
            iTxt = CType(c, OpstTextBox)
            iTxt.Text = ""
          ElseIf TypeOf c Is StrTextBox Then
            i2Txt = CType(c, StrTextBox)
            i2Txt.Text = ""
          ElseIf TypeOf c Is NumTextBox Then
            i3Txt = CType(c, NumTextBox)
            i3Txt.Text = ""
          ElseIf TypeOf c Is TugaSifra Then
            i4Txt = CType(c, TugaSifra)
            i4Txt.Text = ""
          ElseIf TypeOf c Is OpstChkListBox Then
            iDCL = CType(c, OpstChkListBox)
            iDCL.Decekiraj()
          End If
          Exit For
        End If
      Next
    Next
  End Sub

End Class
