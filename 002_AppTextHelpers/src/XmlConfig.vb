Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Public Class XmlConfig
	Private _document As XmlDocument
	

#Region "Constructors"
	Private Sub New()

	End Sub
	''' <summary>
	''' Returns Nothing when the parser reported an error, returned no text, or returned text
	''' that is not well-formed XML, so callers must check for Nothing before use.
	''' </summary>
	Public Shared Function Load(ByVal parser As ReportCommandParser) As XmlConfig
		If Not parser.HasError AndAlso Not String.IsNullOrEmpty(parser.Result) Then
			Dim config As New XmlConfig()
			Try
				With config
					If ._document Is Nothing Then
						._document = New XmlDocument()
						' Clearing the resolver keeps the parser from fetching external DTDs
						' or entities named in the returned text.
						._document.XmlResolver = Nothing
					End If
					._document.Load(New StringReader(parser.Result))
				End With

				Return config
			Catch
			End Try
		End If
		Return Nothing
	End Function


#End Region

#Region "Applying filters"
	''' <summary>
	''' A null config gives Nothing, while a missing node or a failed query gives String.Empty,
	''' so callers can tell the two apart.
	''' </summary>
	Public Shared Function GetValue(ByVal config As XmlConfig, ByVal xpath As String) As String
		Try
			If config IsNot Nothing Then
				' The packed prefix is joined directly to the caller's path, so the path must
				' be written to follow it.
				Dim node As XmlNode = config._document.SelectSingleNode(ResourceReader.ReadPackedString(104) & xpath)
				If node IsNot Nothing Then
					Return node.InnerText
				End If
			Else
				Return Nothing
			End If
		Catch
		End Try
		Return String.Empty
	End Function

	Public Shared Function GetValue(ByVal xml As String, ByVal xpath As String) As String
		Try
			Dim document As New XmlDocument()
			document.XmlResolver = Nothing
			document.LoadXml(xml)

			Dim node As XmlNode = document.SelectSingleNode(ResourceReader.ReadPackedString(104) & xpath)
			If node IsNot Nothing Then
				Return node.InnerText
			End If
		Catch
		End Try
		Return String.Empty
	End Function

	Public Shared Function SelectNodes(ByVal config As XmlConfig, ByVal xpath As String) As XmlNodeList
		If config Is Nothing Then
			Return Nothing
		Else
			Return config._document.SelectNodes(ResourceReader.ReadPackedString(104) & xpath)
		End If
	End Function

	Public Shared Function SelectNodes(ByVal xml As String, ByVal xpath As String) As XmlNodeList
		Dim document As New XmlDocument()
		document.XmlResolver = Nothing

		document.LoadXml(xml)
		Return document.SelectNodes(ResourceReader.ReadPackedString(104) & xpath)
	End Function
#End Region
End Class
