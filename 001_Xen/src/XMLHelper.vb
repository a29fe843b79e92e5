' Searches a list of pair elements for the first whose key attribute equals Key and returns its
' value attribute, or the default if none matches.
Imports System.Xml

Public Class XMLHelper

	Public Shared Function GetSingleKeyAttibute(ByVal Nodes As XmlNodeList, ByVal Key As String, ByVal [Default] As String) As String

		For Each RootNode As XmlElement In Nodes
			For Each childNode As XmlAttribute In RootNode.Attributes
				If childNode.Name = "key" AndAlso childNode.Value = Key Then
					Return RootNode.GetAttribute("value")
				End If
			Next
		Next

		Return [Default]
	End Function

End Class
