' Keeps a set of named, typed values in one string, so that an object can carry them as a single
' serializable field. The string holds a string-to-string dictionary as XML. Each typed property
' reads that dictionary through Data, converts the entry's text to its type and caches the result
' in _dataNative. Setters write both the cache and the dictionary, and the dictionary write passes
' through the overridable _loadDataString and _saveDataString pair. The base _saveDataString
' replaces SerializedData on every write, and that drops the whole cache, so the next get parses
' the text again.
Option Strict On
Option Explicit On
Imports System.Xml.Serialization
Imports System.Xml
Imports System.IO
Imports System.Net
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Utilities

Namespace DalmeBex.Common.BaseObjects.Serialization

	<Serializable(), Obsolete("Way over-complicated. Use Encryption.SymmetricEncryptionHelper and serialization instead")> _
	Public Class SerializationHelperBase

		''' <summary>
		''' The XML text of the dictionary. The parsed cache is marked NonSerialized, so this text
		''' is the state that carries the values across serialization.
		''' </summary>
		Protected _data As String = String.Empty

		''' <summary>
		''' Cache of parsed values, keyed by property name. It is Nothing after SerializedData is
		''' assigned and after binary deserialization, so every accessor recreates it before use. An
		''' entry of the wrong type counts as a miss.
		''' </summary>
		<NonSerialized()> _
		Protected _dataNative As New Dictionary(Of String, Object)

		''' <summary>
		''' Base64 of a blank 1x1 JPEG. EmptyImageString builds it on first use, and all instances
		''' share it.
		''' </summary>
		<NonSerialized()> _
		Protected Shared _strEmptyImageString As String = String.Empty

		Public Sub New()
		End Sub

		''' <summary>
		''' Takes text in the form SerializedData returns, without parsing it, so malformed text
		''' only shows up on the first get.
		''' </summary>
		Public Sub New(ByVal strData As String)
			_data = strData
		End Sub

		<XmlIgnore()> _
		Public Shared ReadOnly Property SupportedPropertyTypes() As List(Of Type)
			Get
				' Type.GetType with a bare full name resolves only core-library types, so the last
				' three types are taken with GetType directly. A new list is built on each call,
				' so a caller can change the returned list without affecting later calls.
				Dim baseTypes As Type() = {Type.GetType(GetType(System.Boolean).FullName), _
					Type.GetType(GetType(System.Byte).FullName), _
					Type.GetType(GetType(System.DateTime).FullName), _
					Type.GetType(GetType(System.Decimal).FullName), _
					Type.GetType(GetType(System.Guid).FullName), _
					Type.GetType(GetType(Int32).FullName), _
					Type.GetType(GetType(String).FullName), _
					Type.GetType(GetType(String).FullName), _
					Type.GetType(GetType(String).FullName), _
					Type.GetType(GetType(String).FullName), _
					GetType(System.Drawing.Image), _
					GetType(System.Uri), _
					GetType(System.Net.IPAddress)}
				Return New List(Of Type)(baseTypes)
			End Get
		End Property

		Public Property SerializedData() As String
			Get
				Return _data
			End Get
			Set(ByVal value As String)
				_data = value
				' Clears the cache so that values parsed from the old text are not returned for
				' the new text; the accessors rebuild the cache lazily.
				_dataNative = Nothing
			End Set
		End Property

		Protected Property Data() As SerializableDictionary(Of String, String)
			Get
				' Rebuilds the dictionary from the stored text on every get, so a caller holds a
				' copy. Changes reach the store only when the copy is assigned back, as
				' _setPropertyDataString does. Empty text gives an empty dictionary.
				Try
					Dim dctData As New SerializableDictionary(Of String, String)
					Dim strData As String = _loadDataString()

					If Not String.IsNullOrEmpty(strData) Then
						dctData = SerializableDictionary(Of String, String).FromXml(strData)
					End If
					Return dctData
				Catch ex As Exception
					Throw New ApplicationException("Unable to get Data from the Helper. ", ex)
				End Try
			End Get
			Set(ByVal value As SerializableDictionary(Of String, String))
				Try
					If Not (value Is Nothing) Then
						' The dictionary's ToString text is what the getter reads back with
						' FromXml. A Nothing value stores empty text, which reads back as an empty
						' dictionary.
						_saveDataString(value.ToString)
					Else
						_saveDataString(String.Empty)
					End If
				Catch ex As Exception
					Throw New ApplicationException("Unable to save Data in the Helper. ", ex)
				End Try
			End Set
		End Property

		''' <summary>
		''' Returns the raw stored text for a name, or an empty string when the name is absent, so a
		''' caller cannot tell a missing entry from an empty one. Parse errors from Data arrive
		''' wrapped twice: an ApplicationException inside a PackageException.
		''' </summary>
		Protected Function _getPropertyDataString(ByVal propertyName As String) As String
			Dim strValue As String = String.Empty

			Try
				Dim dctData As SerializableDictionary(Of String, String) = Data

				If dctData.ContainsKey(propertyName) Then
					strValue = dctData.Item(propertyName)
				End If

				Return strValue
			Catch ex As Exception
				Throw New PackageException("Unable to get value of '" & propertyName & "' property. ", ex)
			End Try
		End Function

		''' <summary>
		''' Read-modify-write of the whole dictionary. Item adds or replaces the entry, and then the
		''' full text is stored again. With the base _saveDataString this also sets _dataNative to
		''' Nothing.
		''' </summary>
		Protected Sub _setPropertyDataString(ByVal propertyName As String, ByVal value As String)
			Try
				Dim dctData As SerializableDictionary(Of String, String) = Data

				dctData.Item(propertyName) = value
				Data = dctData
			Catch ex As Exception
				Throw New PackageException("Unable to assign value of '" & propertyName & "' property. ", ex)
			End Try
		End Sub

		''' <summary>
		''' Default property, so helper("name") reads or writes a Boolean. The typed getters share
		''' one pattern: a cached value of the right type is returned as is; otherwise the stored
		''' text is parsed and cached. For most types, empty or missing text throws.
		''' </summary>
		<XmlIgnore()> _
		Default Public Property BooleanProperty(ByVal propertyName As String) As Boolean
			Get
				Dim blnValue As Boolean = False
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Boolean) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' TryParse accepts "True" and "False" in any letter case, which covers
							' what Boolean.ToString writes in the setter. Any other text yields
							' False without an error.
							Boolean.TryParse(strValue, blnValue)
						Else
							' Thrown inside the Try so that the Catch wraps it with the property
							' name.
							Throw New PackageException("Property value string not found. ")
						End If
					Catch ex As Exception
						Throw New PackageException("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = blnValue
				Else
					blnValue = CType(_dataNative.Item(propertyName), Boolean)
				End If

				Return blnValue
			End Get
			Set(ByVal value As Boolean)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				' Runs after the cache write. With the base storage, this call then clears the
				' whole cache, so the next get re-reads the text.
				_setPropertyDataString(propertyName, value.ToString)
			End Set
		End Property

		Public Property ByteProperty(ByVal propertyName As String) As Byte
			Get
				Dim bytValue As Byte = 0
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Byte) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' Non-numeric or out-of-range text, such as "300", leaves 0 without an
							' error.
							Byte.TryParse(strValue, bytValue)
						Else
							Throw New Exception("Property value string not found. ")
						End If
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = bytValue
				Else
					bytValue = CType(_dataNative.Item(propertyName), Byte)
				End If

				Return bytValue
			End Get
			Set(ByVal value As Byte)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, value.ToString)
			End Set
		End Property

		Public Property ByteArrayProperty(ByVal propertyName As String) As Byte()
			Get
				Dim bytValue As Byte()

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Byte()) Then
					' The bytes are stored as Base64. A missing or empty entry decodes to an empty
					' array instead of throwing, unlike the scalar getters. Malformed Base64
					' throws a FormatException that is not wrapped with the property name.
					bytValue = Convert.FromBase64String(_getPropertyDataString(propertyName))
					_dataNative.Item(propertyName) = bytValue
				Else
					bytValue = CType(_dataNative.Item(propertyName), Byte())
				End If

				Return bytValue
			End Get
			Set(ByVal value As Byte())
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, System.Convert.ToBase64String(value))
			End Set
		End Property

		Public Property DateTimeProperty(ByVal propertyName As String) As DateTime
			Get
				Dim dttValue As DateTime = System.Data.SqlTypes.SqlDateTime.MinValue.Value
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is DateTime) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' The setter's ToString and this TryParse both use the current
							' culture, so text written under one culture may parse differently, or
							' not at all, under another. Text that does not parse gives
							' DateTime.MinValue.
							DateTime.TryParse(strValue, dttValue)
						Else
							Throw New Exception("Property value string not found. ")
						End If
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = dttValue
				Else
					dttValue = CType(_dataNative.Item(propertyName), DateTime)
				End If

				Return dttValue
			End Get
			Set(ByVal value As DateTime)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, value.ToString)
			End Set
		End Property

		Public Property DecimalProperty(ByVal propertyName As String) As Decimal
			Get
				Dim dclValue As Decimal = 0D
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Decimal) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' Culture-dependent in the same way as DateTimeProperty: a decimal
							' separator written under one culture can be read differently under
							' another. Text that does not parse gives 0.
							Decimal.TryParse(strValue, dclValue)
						Else
							Throw New Exception("Property value string not found. ")
						End If
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = dclValue
				Else
					dclValue = CType(_dataNative.Item(propertyName), Decimal)
				End If

				Return dclValue
			End Get
			Set(ByVal value As Decimal)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, value.ToString)
			End Set
		End Property

		Public Property GuidProperty(ByVal propertyName As String) As Guid
			Get
				Dim guidValue As Guid = Guid.Empty
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Guid) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' Unlike the TryParse getters, a malformed string throws a
							' FormatException here, and the Catch wraps it with the property name.
							guidValue = New Guid(strValue)
						Else
							Throw New Exception("Property value string not found. ")
						End If
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = guidValue
				Else
					guidValue = CType(_dataNative.Item(propertyName), Guid)
				End If

				Return guidValue
			End Get
			Set(ByVal value As Guid)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, value.ToString)
			End Set
		End Property

		Public Property Int32Property(ByVal propertyName As String) As Int32
			Get
				Dim intValue As Int32 = 0
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Int32) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' Example: stored "42" gives 42, while "4.2" or "abc" silently give 0.
							Int32.TryParse(strValue, intValue)
						Else
							Throw New Exception("Property value string not found. ")
						End If
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = intValue
				Else
					intValue = CType(_dataNative.Item(propertyName), Int32)
				End If

				Return intValue
			End Get
			Set(ByVal value As Int32)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, value.ToString)
			End Set
		End Property


		Public Property StringProperty(ByVal propertyName As String) As String
			Get
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				' A cached empty or Nothing string counts as a miss, so an empty value is re-read
				' from the store on every get. A missing name returns an empty string rather than
				' throwing.
				If Not _dataNative.ContainsKey(propertyName) OrElse (_dataNative.Item(propertyName) Is Nothing) OrElse String.IsNullOrEmpty(CType(_dataNative.Item(propertyName), String)) Then
					strValue = _getPropertyDataString(propertyName)
					_dataNative.Item(propertyName) = strValue
				Else
					strValue = CType(_dataNative.Item(propertyName), String)
				End If

				Return strValue
			End Get
			Set(ByVal value As String)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value
				_setPropertyDataString(propertyName, value)
			End Set
		End Property

		''' <summary>
		''' Stores any XmlSerializer-compatible object as its XML. propertyType must match the exact
		''' runtime type in both directions, so a derived-class instance is rejected.
		''' </summary>
		Public Property GenericProperty(ByVal propertyName As String, _
				ByVal propertyType As Type) As Object
			Get
				Dim objValue As Object = Nothing
				Dim strData As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				' A cache hit needs a cached Nothing, or a cached object whose full type name
				' equals that of propertyType.
				If Not _dataNative.ContainsKey(propertyName) OrElse _
						(_dataNative.Item(propertyName) IsNot Nothing AndAlso _dataNative.Item(propertyName).GetType().FullName <> propertyType.FullName) Then
					strData = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strData) Then
							Dim slrXml As XmlSerializer = New XmlSerializer(propertyType)
							' With CheckCharacters off, the reader accepts character references
							' outside the XML 1.0 range, such as control characters inside string
							' members.
							Dim xmrAdapter As XmlReader = XmlReader.Create(New StringReader(strData), _
								New XmlReaderSettings() With {.CheckCharacters = False})

							objValue = slrXml.Deserialize(xmrAdapter)

							If (objValue.GetType() IsNot propertyType) Then
								Throw New Exception("Wrong property type: expected " _
										& propertyType.FullName & "; found " & _
										objValue.GetType().FullName & ". ")
							End If
						End If

						' Missing or empty text caches and returns Nothing. A cached Nothing then
						' counts as a hit for any requested type.
						_dataNative.Item(propertyName) = objValue
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try
				Else
					objValue = _dataNative.Item(propertyName)
				End If

				Return objValue
			End Get
			Set(ByVal value As Object)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value

				Dim strData As String = String.Empty

				Try
					' A Nothing value changes only the cache. The stored text keeps its earlier
					' content, and that content reappears once the cache is cleared.
					If (value IsNot Nothing) Then
						If (value.GetType Is propertyType) Then
							Dim slrXml As XmlSerializer = New XmlSerializer(propertyType)
							Dim txrStream As TextWriter = New StringWriter()

							slrXml.Serialize(txrStream, value)

							strData = txrStream.ToString()

							_setPropertyDataString(propertyName, strData)
						Else
							Throw New Exception("Wrong property type: expected " _
									& propertyType.FullName & "; found " & _
									value.GetType().FullName & ". ")
						End If
					End If
				Catch ex As Exception
					Throw New Exception("Unable to set value of '" & propertyName & "' property. ", ex)
				End Try
			End Set
		End Property

		Public Property ImageProperty(ByVal propertyName As String) As Drawing.Image
			Get
				' Set to a new 1x1 bitmap when the stored string is empty or missing, so the
				' getter gives that rather than Nothing.
				Dim imgValue As Drawing.Image = Nothing
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Drawing.Image) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							Dim bytImageData As Byte() = Convert.FromBase64String(strValue)
							Dim stmImage As MemoryStream = New MemoryStream(bytImageData)

							' Image.FromStream needs its stream to stay open for as long as the
							' image is used, so the MemoryStream is not disposed here.
							imgValue = Drawing.Image.FromStream(stmImage)
						Else
							imgValue = New Bitmap(1, 1)
						End If
					Catch ex As Exception
						Throw New Exception("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = imgValue
				Else
					imgValue = CType(_dataNative.Item(propertyName), Drawing.Image)
				End If

				Return imgValue
			End Get
			Set(ByVal value As Drawing.Image)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value

				Dim strValue As String = String.Empty

				Try
					If Not (value Is Nothing) Then
						Dim bytImageData As Byte()
						Dim imgValue As Drawing.Image = value
						Dim stmImage As New MemoryStream
						Dim strEmpty As String = String.Empty

						' Every image is re-encoded as JPEG, so a PNG or a lossless bitmap comes
						' back as JPEG data.
						imgValue.Save(stmImage, Drawing.Imaging.ImageFormat.Jpeg)
						bytImageData = stmImage.ToArray
						strEmpty = System.Convert.ToBase64String(bytImageData)

						' A blank 1x1 image encodes to the same Base64 as EmptyImageString and is
						' stored as empty text. The getter turns empty text back into a new 1x1
						' bitmap. A Nothing value is also stored as empty text.
						If strEmpty <> SerializationHelperBase.EmptyImageString Then
							strValue = strEmpty
						End If
					End If

					_setPropertyDataString(propertyName, strValue)
				Catch ex As Exception
					Throw New Exception("Unable to set value of '" & propertyName & "' property. ", ex)
				End Try
			End Set
		End Property
		''' <summary>
		''' Computed on the first call and kept in the shared field. It uses the same JPEG Save call
		''' as the setter so that the two Base64 strings can be compared.
		''' </summary>
		Protected Shared ReadOnly Property EmptyImageString() As String
			Get
				If String.IsNullOrEmpty(_strEmptyImageString) Then
					Dim imgValue As Drawing.Image = New Bitmap(1, 1)
					Dim stmImage As New MemoryStream
					Dim bytImageData As Byte()

					imgValue.Save(stmImage, Drawing.Imaging.ImageFormat.Jpeg)
					bytImageData = stmImage.ToArray
					_strEmptyImageString = System.Convert.ToBase64String(bytImageData)
				End If

				Return _strEmptyImageString
			End Get
		End Property

		Public Property UriProperty(ByVal propertyName As String) As Uri
			Get
				Dim uriValue As New System.Uri("http://www.microsoft.com")
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is Uri) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' RelativeOrAbsolute accepts relative text too. On failure, the thrown
							' PackageException is wrapped again with the property name.
							If Not Uri.TryCreate(strValue, System.UriKind.RelativeOrAbsolute, uriValue) Then
								Throw New PackageException("'" & strValue & "' is not a valid Url string. ")
							End If
						Else
							Throw New PackageException("Value of '" & propertyName & "' property is an empty string. ")
						End If
					Catch ex As Exception
						Throw New PackageException("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = uriValue
				Else
					uriValue = CType(_dataNative.Item(propertyName), Uri)
				End If

				Return uriValue
			End Get
			Set(ByVal value As Uri)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value

				Dim strValue As String = String.Empty

				Try
					' Nothing is written as the text of a fixed default Uri. Once the cache is
					' cleared, the getter returns that Uri, not Nothing.
					If value Is Nothing Then value = New System.Uri("http://www.microsoft.com")
					strValue = value.ToString
					_setPropertyDataString(propertyName, strValue)
				Catch ex As Exception
					Throw New PackageException("Unable to set value of '" & propertyName & "' property. ", ex)
				End Try
			End Set
		End Property

		Public Property IPAddressProperty(ByVal propertyName As String) As System.Net.IPAddress
			Get
				Dim ipValue As System.Net.IPAddress = System.Net.IPAddress.None
				Dim strValue As String = String.Empty

				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)

				If Not _dataNative.ContainsKey(propertyName) OrElse Not (TypeOf (_dataNative.Item(propertyName)) Is System.Net.IPAddress) Then
					strValue = _getPropertyDataString(propertyName)

					Try
						If Not String.IsNullOrEmpty(strValue) Then
							' TryParse also accepts shorthand forms; for example, "10.1" parses as
							' 10.0.0.1.
							If Not System.Net.IPAddress.TryParse(strValue, ipValue) Then
								Throw New PackageException("'" & strValue & "' is not a valid IP Address string. ")
							End If
						Else
							Throw New PackageException("Value of '" & propertyName & "' property is an empty string. ")
						End If
					Catch ex As Exception
						Throw New PackageException("Unable to get value of '" & propertyName & "' property. ", ex)
					End Try

					_dataNative.Item(propertyName) = ipValue
				Else
					ipValue = CType(_dataNative.Item(propertyName), System.Net.IPAddress)
				End If

				Return ipValue
			End Get
			Set(ByVal value As System.Net.IPAddress)
				If _dataNative Is Nothing Then _dataNative = New Dictionary(Of String, Object)
				_dataNative.Item(propertyName) = value

				Dim strValue As String = String.Empty

				Try
					' Nothing is stored as the text of IPAddress.None, so it reads back as
					' IPAddress.None rather than Nothing.
					If value Is Nothing Then value = System.Net.IPAddress.None
					strValue = value.ToString
					_setPropertyDataString(propertyName, strValue)
				Catch ex As Exception
					Throw New PackageException("Unable to set value of '" & propertyName & "' property. ", ex)
				End Try
			End Set
		End Property

		''' <summary>
		''' Storage hooks: Data reads and writes the text only through this pair, so an override can
		''' keep the text elsewhere or transform it. The base save goes through SerializedData,
		''' which drops the cache.
		''' </summary>
		Protected Overridable Function _loadDataString() As String
			Return _data
		End Function

		Protected Overridable Sub _saveDataString(ByVal strData As String)
			Me.SerializedData = strData
		End Sub

	End Class

End Namespace
