Imports BarcodeTemplate.Core.Models

Namespace Validation
''' <summary>
''' Error blocks a batch row from printing; Warning and Info are shown only.
''' </summary>
Public Enum PreflightIssueSeverity
    Info = 0
    Warning = 1
    [Error] = 2
End Enum

''' <summary>
''' One finding of the preflight: for the whole template (blank SampleName) or for one sample's
''' label, and for one element when ElementName is set.
''' </summary>
Public Class PreflightIssue
    Public Property Severity As PreflightIssueSeverity
    Public Property Category As String = ""
    Public Property SampleName As String = ""
    Public Property ElementName As String = ""
    Public Property Message As String = ""

    ''' <summary>
    ''' An element's issue names it in the message too, as the batch grid shows the message
    ''' alone: "Barcode: The barcode value is empty."
    ''' </summary>
    Friend Shared Function Create(severity As PreflightIssueSeverity, category As String, element As LabelElement, message As String) As PreflightIssue
        Dim name As String = Caption(element)
        Return New PreflightIssue() With {
            .Severity = severity,
            .Category = category,
            .ElementName = name,
            .Message = If(element Is Nothing, message, name & ": " & message)
        }
    End Function

    ''' <summary>
    ''' An unnamed element goes by its type name, as in the designer's lists.
    ''' </summary>
    Friend Shared Function Caption(element As LabelElement) As String
        If element Is Nothing Then Return ""
        If String.IsNullOrWhiteSpace(element.Name) Then Return element.GetType().Name
        Return element.Name
    End Function
End Class
End Namespace
