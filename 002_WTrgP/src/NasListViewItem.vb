' A ListView item that carries one extra Boolean flag, ReadOnlyNas, kept in a private field.
Option Strict On
Imports System.Windows.Forms

Public Class NasListViewItem
    Inherits System.Windows.Forms.ListViewItem

    ''' <summary>
    ''' Stays False until the ReadOnlyNas property is set.
    ''' </summary>
    Private bReadOnlyNas As Boolean = False

    Public Property ReadOnlyNas() As Boolean
        Get
            Return bReadOnlyNas
        End Get
        Set(ByVal min As Boolean)
            bReadOnlyNas = min
        End Set
    End Property
End Class
