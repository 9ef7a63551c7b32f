' Declares two private helpers nested in the designer form: a row tag that pairs a label element
' with an integer version for the layer list, and an enumeration of commands that align elements
' or match their width or height.
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Designer.WinForms.Controls

Namespace Forms

    Partial Public Class FrmTemplateDesigner
        Inherits System.Windows.Forms.Form

        Private NotInheritable Class LayerListRowTag
            Public Sub New(rowElement As LabelElement, rowVersion As Integer)
                Me.Element = rowElement
                Me.Version = rowVersion
            End Sub

            Public Property Element As LabelElement
            Public Property Version As Integer
        End Class

        Private Enum ArrangeCommand
            AlignLeft
            AlignRight
            AlignTop
            AlignBottom
            AlignHorizontalCenter
            AlignVerticalCenter
            SameWidth
            SameHeight
        End Enum

    End Class

End Namespace
