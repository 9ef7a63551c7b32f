Imports System.ComponentModel

Namespace Models
''' <summary>
''' A label design: its page and the elements drawn on it, back to front.
''' </summary>
Public Class LabelTemplate
    Public Property TemplateCode As String = ""
    Public Property TemplateNameEn As String = ""
    Public Property TemplateNameAr As String = ""
    Public Property Page As LabelPage = New LabelPage()

    <Browsable(False)>
    Public Property Elements As List(Of LabelElement) = New List(Of LabelElement)()
End Class
End Namespace
