' Builds a symmetric-encryption serialization helper from key and vector material given either as
' byte arrays or as strings. The string forms convert their arguments with GetKeyBytes and then
' chain to the byte-array constructors. The named byte form calls the base name constructor and
' then sets the key and vector fields itself, turning Nothing into empty arrays.
Option Strict On
Option Explicit On
Imports System.Xml.Serialization
Imports Utilities

Namespace DalmeBex.Common.BaseObjects.Serialization

	<Serializable(), Obsolete("Way over-complicated. Use Encryption.SymmetricEncryptionHelper and serialization instead")> _
		Public Class SymmetricEncryptedSerializationHelper
		Inherits SymmetricLocalEncryptionSerializationHelper

		''' <summary>
		''' Lets derived classes create an instance without supplying key material.
		''' </summary>
		Protected Sub New()
		End Sub

		Public Sub New(ByVal strName As String, _
		ByVal bytEncryptionKey As Byte(), ByVal bytEncryptionVector As Byte())
			MyBase.New(strName)

			If bytEncryptionKey IsNot Nothing Then
				_encryptionKey = bytEncryptionKey
			Else
				_encryptionKey = New Byte() {}
			End If

			If bytEncryptionVector IsNot Nothing Then
				_encryptionVector = bytEncryptionVector
			Else
				_encryptionVector = New Byte() {}
			End If
		End Sub

		Public Sub New(ByVal strName As String, _
		ByVal strEncryptionKey As String, ByVal strEncryptionVector As String)
			Me.New(strName, _
			GetKeyBytes(strEncryptionKey), _
			GetKeyBytes(strEncryptionVector))
		End Sub

		Public Sub New(ByVal bytEncryptionKey As Byte(), ByVal bytEncryptionVector As Byte())
			MyBase.New(bytEncryptionKey, bytEncryptionVector)
		End Sub

		Public Sub New(ByVal strEncryptionKey As String, ByVal strEncryptionVector As String)
			Me.New(GetKeyBytes(strEncryptionKey), _
			GetKeyBytes(strEncryptionVector))
		End Sub

		''' <summary>
		''' The result of Encode must be valid Base64, or FromBase64String throws. Empty or Nothing
		''' input is replaced by the text of Guid.Empty, so both branches decode the output of
		''' Encode.
		''' </summary>
		Protected Shared Function GetKeyBytes(ByVal strIn As String) As Byte()
			Dim bytOut As Byte() = New Byte() {}

			If Not String.IsNullOrEmpty(strIn) Then
				bytOut = Convert.FromBase64String(BaseConverter.EncodingHelper.Encode(strIn))
			Else
				Dim guidEmpty As Guid = Guid.Empty

				bytOut = Convert.FromBase64String(BaseConverter.EncodingHelper.Encode(guidEmpty.ToString))
			End If

			Return bytOut
		End Function

	End Class

End Namespace
