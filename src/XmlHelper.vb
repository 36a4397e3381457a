Imports System.Xml

Public Class XmlHelper

    Public Shared Function CreateXmlDocument() As XmlDocument
        Return New XmlDocument
    End Function

    Public Shared Sub SetNodeValue(ByVal mNode As XmlNode, ByVal mValue As String)
        ' Setting InnerText replaces every child of mNode with one text node; markup in mValue
        ' stays literal.
        mNode.InnerText = mValue
    End Sub

End Class
