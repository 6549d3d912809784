Imports UtilityLibrary

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " WINDOWS FORM DESIGNER "

#Region " WINDOWS CONTROL DECLARATIONS "

#End Region


#End Region

End Class
