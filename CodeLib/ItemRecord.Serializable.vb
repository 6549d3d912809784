' Serializable record of an item: a description, code and notes as bytes, a child flag, and groups
' of file and description fields.
Imports System

<Serializable()> _
Public Class ItemRecord
    Public Description As String
    Public Code() As Byte
    Public bChild As Boolean
    Public Notes() As Byte
    Public F_Description As String
    Public F_File() As Byte
    Public F_OrigDateTime As String
    Public F_Size As String
    Public P_Description As String
    Public P_File() As Byte
    Public W_File() As Byte
End Class
