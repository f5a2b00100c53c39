#Region "Metadata"
'
' Object Oriented Flight Planning, Mission Data Editor
'
' [Classes]
'
' frmMain: contains main window and commands
'
#End Region 'Metadata
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

End Class
