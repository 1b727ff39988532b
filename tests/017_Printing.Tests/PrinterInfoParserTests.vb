Imports Printing

''' <summary>The identification reader, against an address where no printer answers.</summary>
Public Class PrinterInfoParserTests

    Shared Sub New()
        Hashing.SnmpAgentClient.SnmpPort = 16161
    End Sub

    ''' <summary>A model name is text, not a pattern: one cut off after an opening parenthesis still reads.</summary>
    <Fact>
    Public Sub New_TakesAModelWithAnOpenParenthesis()
        Using nic As New ReportBuilder2(True, 1, 500)
            Assert.NotNull(nic.Parser.CheckQuickConnectionSetup("127.0.0.2", 500, False, "", False, "", False, "", "", "", "", "public"))
            Assert.Null(Record.Exception(Function() New PrinterInfoParser("Stand-in Laser Printer LP-4200 (", "127.0.0.2", "public", 500, nic.Parser)))
        End Using
    End Sub

End Class
