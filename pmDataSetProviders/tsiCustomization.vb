Imports System.Drawing

''' <summary>
''' The user's display settings: the colours that gains and losses are drawn in.
''' </summary>
Public Class tsiCustomization
    Public Shared ReadOnly Property Instance As New tsiCustomization

    Public Property ColorPositiveValue As Color = Color.Green
    Public Property ColorNegativeValue As Color = Color.Red
End Class
