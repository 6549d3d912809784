Imports System.ComponentModel

''' <summary>
''' Export writes every public field through XmlSerializer, so renaming or retyping a field
''' changes the XML and breaks reading older exports. Byte arrays are written as base64.
''' </summary>
<Serializable()> _
Public Class clsNode
    Implements IDisposable
    Public Description As String
    Public Code() As Byte
    Public bChild As Boolean
    Public Notes() As Byte
    Public NotesText() As Byte
    Public Syntax As Integer
    ''' <summary>
    ''' File and Pic are created with the object, so Export can Add to them without a null
    ''' check.
    ''' </summary>
    Public File As New cFile()
    Public Pic As New PictureCollection()

    ''' <summary>
    ''' These hold one web page. When several rows match, Export keeps the last.
    ''' </summary>
    Public W_Description As String
    Public W_File() As Byte
    Public W_TextBody() As Byte
#Region " IDisposable Support "

    Private disposed As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears references and disposes File. The disposed flag makes a second call do nothing.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposeManagedResources As Boolean)
        ' Process only if mananged and unmanaged resources have
        ' not been disposed.
        If Not Me.disposed Then
            If disposeManagedResources Then
                ' Dispose managed resources.

                If Not Me.Notes Is Nothing Then
                    Me.Notes = Nothing
                End If
                If Not Me.NotesText Is Nothing Then
                    Me.NotesText = Nothing
                End If
                If Not Me.Code Is Nothing Then
                    Me.Code = Nothing
                End If
                If Not W_File Is Nothing Then
                    W_File = Nothing
                End If
                If Not W_TextBody Is Nothing Then
                    W_TextBody = Nothing
                End If
                If Not (Me.File Is Nothing) Then
                    Me.File.Dispose()
                    Me.File = Nothing
                End If
                If Not (Me.Pic Is Nothing) Then
                    Me.Pic = Nothing
                End If

            End If

            Me.disposed = True
        End If
    End Sub


#End Region

End Class
