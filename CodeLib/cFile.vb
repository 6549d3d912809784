' Holds the cFileItem attachments of an exported node as a typed list over a private ArrayList.
' ICollection and IEnumerable let it be counted, copied and enumerated, as XmlSerializer does when
' clsNode is written. Items are only appended, through Add, and read back by index. Dispose clears
' the list once and sets it to Nothing, so later use throws.
Imports System.ComponentModel

Public Class cFile
    Implements ICollection
    Implements IDisposable

#Region "Variables"

    Private empArray As New ArrayList()

#End Region


#Region "Constructor"
    'Constructor
    Public Sub New()

    End Sub

#End Region


#Region "Properties"
    Default Public ReadOnly Property Item(ByVal index As Int32) As cFileItem
        Get
            ' An index outside 0 to Count - 1 raises ArgumentOutOfRangeException.
            Return CType(empArray(index), cFileItem)
        End Get
    End Property


#End Region


#Region "ICollection Members"


    Public Sub CopyTo(ByVal a As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        empArray.CopyTo(a, index)
    End Sub


    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return empArray.Count
        End Get
    End Property


    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            ' Callers lock on the collection itself, since IsSynchronized reports False.
            Return Me
        End Get
    End Property


    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

#End Region

#Region "IEnumerable Members"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return empArray.GetEnumerator()
    End Function

#End Region


#Region "Methods"
    Public Function Add(ByVal newEmployee As cFileItem) As Integer
        empArray.Add(newEmployee)
        ' Yields the count after adding, one more than the new item's index: an empty list gives
        ' 1.
        Return empArray.Count
    End Function

#End Region

#Region " IDisposable Support "

    Private disposed As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' A second call finds disposed set and does nothing.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposeManagedResources As Boolean)
        ' Process only if mananged and unmanaged resources have
        ' not been disposed.
        If Not Me.disposed Then
            If disposeManagedResources Then
                ' Dispose managed resources.

                If Not (Me.empArray Is Nothing) Then
                    Me.empArray.Clear()
                    Me.empArray = Nothing
                End If

            End If

            Me.disposed = True
        End If
    End Sub


#End Region

End Class
