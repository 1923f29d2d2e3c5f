' Holds a DataSet passed in at construction and, once the user confirms the Zacuvaj save dialog,
' writes it as XML to the chosen file.
Imports System.Windows.Forms
Partial Public Class ZacuvajXML
    Inherits Form

    Dim bDS As DataSet

    Public Sub New(ByRef DS As DataSet)
        DSet = DS
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Property DSet() As DataSet
        Get
            DSet = bDS
        End Get
        Set(ByVal Value As DataSet)
            bDS = Value
        End Set
    End Property

    Private Sub Zacuvaj_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Zacuvaj.FileOk
        bDS.WriteXml(Zacuvaj.FileName)
    End Sub


End Class
