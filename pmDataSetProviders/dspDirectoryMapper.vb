Imports System.IO

''' <summary>
''' Maps the folders the charts read from. TemplatesDir is the Templates folder beside the
''' running program; pmChart looks there for chstype&lt;N&gt;.dat chart templates.
''' </summary>
Public Class dspDirectoryMapper
    Public Shared ReadOnly Property Instance As New dspDirectoryMapper

    Public ReadOnly Property TemplatesDir As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Templates")
        End Get
    End Property
End Class
