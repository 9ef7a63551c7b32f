Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports BarcodeTemplate.Core.Models

Namespace Serialization
''' <summary>
''' Reads and writes a whole template as XML: the template's texts, its page and one node per
''' element, every public property as an attribute in the invariant culture. An image's Base64
''' travels inside its element, so the file needs nothing beside it.
''' </summary>
Public Class XmlTemplateSerializer
    ''' <summary>
    ''' Node names of the element kinds; the map works in both directions.
    ''' </summary>
    Private Shared ReadOnly ElementKinds As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase) From {
        {"Text", GetType(TextElement)},
        {"Barcode", GetType(BarcodeElement)},
        {"Image", GetType(ImageElement)},
        {"Rectangle", GetType(RectangleElement)},
        {"Line", GetType(LineElement)}
    }

    Public Function Serialize(template As LabelTemplate) As String
        If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))

        Dim root As New XElement("LabelTemplate")
        WriteProperties(root, template)
        If template.Page IsNot Nothing Then
            Dim pageNode As New XElement("Page")
            WriteProperties(pageNode, template.Page)
            root.Add(pageNode)
        End If

        Dim elementsNode As New XElement("Elements")
        For Each element As LabelElement In If(template.Elements, New List(Of LabelElement)())
            If element Is Nothing Then Continue For
            Dim kind As String = ElementKinds.FirstOrDefault(Function(pair) pair.Value Is element.GetType()).Key
            If kind Is Nothing Then Throw New NotSupportedException("Unsupported element type: " & element.GetType().FullName)
            Dim node As New XElement(kind)
            WriteProperties(node, element)
            elementsNode.Add(node)
        Next
        root.Add(elementsNode)

        ' The writer entitizes line breaks inside attribute values, so a multi-line text expression
        ' reads back unchanged.
        Dim settings As New XmlWriterSettings() With {.Indent = True}
        Using writer As New Utf8StringWriter()
            Using xml As XmlWriter = XmlWriter.Create(writer, settings)
                Call New XDocument(root).Save(xml)
            End Using
            Return writer.ToString()
        End Using
    End Function

    Public Function Deserialize(xml As String) As LabelTemplate
        If String.IsNullOrWhiteSpace(xml) Then Throw New InvalidDataException("The template XML is empty.")

        Dim root As XElement = XDocument.Parse(xml).Root
        If root Is Nothing OrElse root.Name.LocalName <> "LabelTemplate" Then
            Throw New InvalidDataException("The XML is not a label template.")
        End If

        Dim template As New LabelTemplate()
        ReadProperties(root, template)

        Dim pageNode As XElement = root.Element("Page")
        If pageNode IsNot Nothing Then ReadProperties(pageNode, template.Page)

        Dim elementsNode As XElement = root.Element("Elements")
        If elementsNode IsNot Nothing Then
            For Each node As XElement In elementsNode.Elements()
                Dim elementType As Type = Nothing
                If Not ElementKinds.TryGetValue(node.Name.LocalName, elementType) Then
                    Throw New InvalidDataException("Unknown label element '" & node.Name.LocalName & "'.")
                End If
                Dim element = DirectCast(Activator.CreateInstance(elementType), LabelElement)
                ReadProperties(node, element)
                template.Elements.Add(element)
            Next
        End If

        Return template
    End Function

    ''' <summary>
    ''' Only properties of simple types are attributes; the page and the element list are nodes of
    ''' their own. A Nothing string is left out and reads back as the property's default. The
    ''' common element properties (Id, Name, position) come first.
    ''' </summary>
    Private Shared Function SimpleProperties(type As Type) As IEnumerable(Of PropertyInfo)
        Return type.GetProperties(BindingFlags.Public Or BindingFlags.Instance).
            Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso
                              (p.PropertyType.IsPrimitive OrElse p.PropertyType.IsEnum OrElse
                               p.PropertyType Is GetType(String) OrElse p.PropertyType Is GetType(Decimal))).
            OrderBy(Function(p) If(p.DeclaringType Is GetType(LabelElement), 0, 1))
    End Function

    Private Shared Sub WriteProperties(node As XElement, source As Object)
        For Each prop As PropertyInfo In SimpleProperties(source.GetType())
            Dim value As Object = prop.GetValue(source, Nothing)
            If value Is Nothing Then Continue For
            Dim text As String
            If TypeOf value Is Single Then
                text = DirectCast(value, Single).ToString("R", CultureInfo.InvariantCulture)
            ElseIf TypeOf value Is Double Then
                text = DirectCast(value, Double).ToString("R", CultureInfo.InvariantCulture)
            Else
                text = Convert.ToString(value, CultureInfo.InvariantCulture)
            End If
            node.SetAttributeValue(prop.Name, text)
        Next
    End Sub

    Private Shared Sub ReadProperties(node As XElement, target As Object)
        For Each prop As PropertyInfo In SimpleProperties(target.GetType())
            Dim attribute As XAttribute = node.Attribute(prop.Name)
            If attribute Is Nothing Then Continue For
            Dim value As Object
            If prop.PropertyType.IsEnum Then
                value = [Enum].Parse(prop.PropertyType, attribute.Value, True)
            Else
                value = Convert.ChangeType(attribute.Value, prop.PropertyType, CultureInfo.InvariantCulture)
            End If
            prop.SetValue(target, value, Nothing)
        Next
    End Sub

    Private NotInheritable Class Utf8StringWriter
        Inherits StringWriter

        Public Sub New()
            MyBase.New(CultureInfo.InvariantCulture)
        End Sub

        ''' <summary>
        ''' The declaration then says utf-8, which is how File.WriteAllText stores the text.
        ''' </summary>
        Public Overrides ReadOnly Property Encoding As Encoding
            Get
                Return New UTF8Encoding(False)
            End Get
        End Property
    End Class
End Class
End Namespace
