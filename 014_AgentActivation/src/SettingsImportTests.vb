''' <summary>
''' An NUnit fixture checks that the settings singleton's ImportEncryptedConfig returns the expected
''' Boolean for each string in a fixed list of encoded configuration strings. GetEncryptedSettings
''' builds the cases, and the single test runs them in list order against one shared settings
''' instance.
''' </summary>
<NUnit.Framework.TestFixture()> _
Public Class SettingsImportTests

    ''' <summary>
    ''' Obtained once when the class is first used, so every case imports into the same settings
    ''' object.
    ''' </summary>
    Private Shared _dcaSettings As DalmeBex.DCA.DCASettings = DalmeBex.DCA.DCASettings.GetInstance
    <NUnit.Framework.Test()> Public Sub TestEncryptedConfigImport()
        For Each encryptedConfigTest As ImportTestCase In GetEncryptedSettings()
            ' A failed assertion throws, so the first failing case ends the loop and the later
            ' cases do not run. The case's description is added to the failure message.
            NUnit.Framework.Assert.That(_dcaSettings.ImportEncryptedConfig(encryptedConfigTest.EncryptedString) = encryptedConfigTest.ExpectedResult, "Failed in test Asandosufgasoup!:: " & encryptedConfigTest.Description)
        Next
    End Sub

    Private Structure ImportTestCase
        ''' <summary>
        ''' The arguments are typed Object and converted with CBool and CStr, so a value that cannot
        ''' be converted throws InvalidCastException.
        ''' </summary>
        Public Sub New(ByVal expectedResultIn As Object, ByVal descriptionIn As Object, ByVal encryptedStringIn As Object)
            ExpectedResult = CBool(expectedResultIn)
            Description = CStr(descriptionIn)
            EncryptedString = CStr(encryptedStringIn)
        End Sub
        Public Property ExpectedResult As Boolean
        Public Property Description As String
        Public Property EncryptedString As String
    End Structure

    Private Function GetEncryptedSettings() As List(Of ImportTestCase)

        ' The cases mix expected successes and failures, including an empty string that must be
        ' rejected.
        Dim retVal As Collections.Generic.List(Of ImportTestCase) = New List(Of ImportTestCase) From {New ImportTestCase(True, "reg path affected", "jC1XRPfAlIhzVRqn8yFvbg=="), _
                                                                                                      New ImportTestCase(True, "cache location affected", "CV27glYLWRQ5K/X8nQUIJw=="), _
                                                                                                      New ImportTestCase(True, "pingtester", "yo7PoH4nbtB4dEE4ynn5qg=="), _
                                                                                                      New ImportTestCase(False, "failure returns", "DFzoNsrySOau18dDP9lS8g=="), _
                                                                                                      New ImportTestCase(False, "failure returns empty string", ""), _
                                                                                                      New ImportTestCase(True, "reg path affected", "wZJA1z/cShp9PregTrtbkQ=="), _
                                                                                                      New ImportTestCase(True, "counter circuit boo", "YvRNm2Tf+hITywWib0ccvA==")}
        Return retVal

    End Function

End Class
