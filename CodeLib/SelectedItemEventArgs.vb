' Event data carrying the index of a selected item, set through the constructor and read or
' replaced through SelectedItem.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design

Public Class SelectedItemEventArgs
    Inherits EventArgs

    Public Sub New(ByVal index As Integer)
        SelectedItem = index

    End Sub

    Private m_SelItem As Integer
    Public Property SelectedItem() As Integer
        Get
            Return m_SelItem
        End Get
        Set(ByVal Value As Integer)
            m_SelItem = Value
        End Set
    End Property
End Class
