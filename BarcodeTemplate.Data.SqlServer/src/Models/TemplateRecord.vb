Imports BarcodeTemplate.Core.Models

Namespace Models

''' <summary>
''' One row of dbo.LabelTemplates as the template browser lists it; the template XML itself is
''' read only when a template is opened.
''' </summary>
Public Class TemplateRecord
    Public Property CompanyCode As String = ""
    Public Property TemplateCode As String = ""
    Public Property TemplateNameEn As String = ""
    Public Property TemplateNameAr As String = ""
    Public Property PrinterMode As PrinterMode
    Public Property UpdatedAt As DateTime
End Class

End Namespace
