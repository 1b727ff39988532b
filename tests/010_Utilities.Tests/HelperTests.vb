Imports Utilities

Public Class HelperTests

    ''' <summary>Wrapped ids sort through the untyped comparison as their Guids do.</summary>
    <Fact>
    Public Sub WrappedGuidsSort()
        Dim low As New DalmeBex.Common.PFGuid(New Guid("00000000-0000-0000-0000-000000000001"))
        Dim high As New DalmeBex.Common.PFGuid(New Guid("00000000-0000-0000-0000-000000000002"))
        Dim ids As New Collections.ArrayList() From {high, low}
        ids.Sort()
        Assert.Same(low, ids(0))
    End Sub

    ''' <summary>Text with a tab and a newline survives the base-36 round trip.</summary>
    <Fact>
    Public Sub Base36OfControlCharacters()
        Dim text As String = "a" & vbTab & "b" & vbLf
        Assert.Equal(text, Base36Codec.DecodeChars(Base36Codec.EncodeChars(text)))
    End Sub

    ''' <summary>Hex text keeps two digits for a control character and reads back an odd length.</summary>
    <Fact>
    Public Sub HexOfControlCharacters()
        Assert.Equal("0941", BaseConverter.StringToHex(vbTab & "A"))
        Assert.Equal(vbTab & "AB", BaseConverter.HexToString("94142"))
    End Sub

    ''' <summary>A span of thirty days, given in days, is counted without overflow.</summary>
    <Fact>
    Public Sub LongDurationInDays()
        Assert.Contains("30", New HumanDuration(30, 0, 0, 0, 0L).Parts.Values)
    End Sub

    ''' <summary>A one-pixel-high image narrowed to a tenth keeps one pixel of height.</summary>
    <Fact>
    Public Sub ThinImageResizes()
        Using source As New Drawing.Bitmap(1000, 1), resized As Drawing.Image = ImageHelper.Resize(source, 100, Nothing)
            Assert.Equal(New Drawing.Size(100, 1), resized.Size)
        End Using
    End Sub

    ''' <summary>Stop before the first launch, and Stop in the pause before a restart, end the runner with no further launch.</summary>
    <Fact>
    Public Sub StoppedRunnerLaunchesNoMore()
        Dim runner As New ProcessRunner("true", Nothing, True) With {.RestartDelay = 500}
        runner.Stop()
        Dim starts As Integer = 0
        Dim exited As New Threading.ManualResetEvent(False)
        AddHandler runner.Started, Sub() starts += 1
        AddHandler runner.Exited, Sub(code As Integer) exited.Set()
        Dim worker As Threading.Thread = runner.StartInBackground()
        Assert.True(exited.WaitOne(10000))
        runner.Stop()
        Assert.True(worker.Join(5000))
        Assert.Equal(1, starts)
    End Sub

    ''' <summary>A character outside the table is written as the replacement character.</summary>
    <Fact>
    Public Sub UnmappedCharacterBecomesReplacement()
        Assert.Equal(New Byte() {65, 63}, New TableEncoding().GetBytes("A" & ChrW(8364)))
    End Sub

    ''' <summary>A fraction is written as JSON wants it, with a point, also where the culture writes a comma.</summary>
    <Fact>
    Public Sub JsonFractionHasAPoint()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal("1.5", New JsonNumber(1.5D).ToString())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
