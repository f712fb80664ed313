Imports System.Xml

''' <summary>
''' An XML document with path helpers. In a path the last segment names an attribute, the others
''' the elements leading to it.
''' </summary>
Public Class clsXml
	Inherits XmlDocument

	''' <summary>
	''' The value of the attribute the path ends in, below ctx or the document; "" where the element
	''' or attribute does not exist.
	''' </summary>
	Public Function GetInformation(ByVal path As String, Optional ByVal ctx As XmlElement = Nothing) As String
		Dim el As XmlElement = ctx
		Dim lngPos As Integer = InStrRev(path, "/")
		If lngPos > 0 Then
			el = GetFirstElement(Left(path, lngPos - 1), ctx)
		End If
		Return GetInformationByElement(el, Mid(path, lngPos + 1))
	End Function

	Public Function GetInformationByElement(ByVal el As XmlElement, ByVal name As String) As String
		If el Is Nothing Then Return ""
		Return el.GetAttribute(name)
	End Function

	''' <summary>
	''' The first element the XPath expression finds below ctx or the document, or Nothing.
	''' </summary>
	Public Function GetFirstElement(ByVal xpath As String, Optional ByVal ctx As XmlElement = Nothing) As XmlElement
		Dim node As XmlNode
		If ctx Is Nothing Then
			node = SelectSingleNode(xpath)
		Else
			node = ctx.SelectSingleNode(xpath)
		End If
		Return TryCast(node, XmlElement)
	End Function

	Public Function GetFirstChildElement(ByVal el As XmlElement) As XmlElement
		If el Is Nothing Then Return Nothing
		Return NextElement(el.FirstChild)
	End Function

	Public Function GetNextElement(ByVal el As XmlElement) As XmlElement
		If el Is Nothing Then Return Nothing
		Return NextElement(el.NextSibling)
	End Function

	Private Shared Function NextElement(ByVal node As XmlNode) As XmlElement
		While Not node Is Nothing AndAlso Not TypeOf node Is XmlElement
			node = node.NextSibling
		End While
		Return CType(node, XmlElement)
	End Function

	Public Function AddElement(ByVal parent As XmlNode, ByVal name As String) As XmlElement
		Return CType(parent.AppendChild(CreateElement(name)), XmlElement)
	End Function

	Public Sub AddAttribute(ByVal el As XmlElement, ByVal name As String, ByVal value As String)
		el.SetAttribute(name, value)
	End Sub

End Class
