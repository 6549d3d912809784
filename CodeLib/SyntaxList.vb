' Supplies a fixed drop-down list of values for a string property, such as in a property grid.
' GetStandardValues returns the contents of LibraryConfig.Names. The two flags declare that list
' supported and exclusive, so the value has to be picked from it.
Imports System.ComponentModel

Public Class SyntaxList
    Inherits StringConverter


    '''<summary>数据类型转换关键字列表</summary>
    Public Sub New()

    End Sub


    '''<summary>数据类型转换关键字列表</summary>
    Public Overrides Function GetStandardValues(ByVal h As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        ' The list is rebuilt from LibraryConfig.Names on each request, so changes to that
        ' collection show up the next time the list opens.
        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(LibraryConfig.Names)
    End Function

    '''<summary>数据类型转换关键字列表</summary>
    Public Overrides Function GetStandardValuesSupported(ByVal h As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    '''<summary>数据类型转换关键字列表</summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal h As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

End Class
