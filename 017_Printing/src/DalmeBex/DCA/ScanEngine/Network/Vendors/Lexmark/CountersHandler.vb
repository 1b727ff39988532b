Imports Printing
Namespace Global.DalmeBex.DCA.ScanEngine.Network.Vendors.Lexmark
    ''' <summary>
    ''' Codes group by high nibble: &amp;H1x print, &amp;H2x copy, &amp;H3x fax, &amp;H4x blank,
    ''' &amp;H5x page counts. For print, copy and fax the low nibble is 0 total, 1 mono, 2 color, so
    ''' faxColor is &amp;H30 + 2 = 50.
    ''' </summary>
    Public Enum paperGeneralCountType
        totalPicked = &H1               ' [1]
        totalSafe = &H2                 ' [2]
        totalMonoSafe = &H3             ' [3]
        totalColorSafe = &H4            ' [4]
        printNHold = &H5                ' [5]
        usbDirect = &H6                 ' [6]
        printTotal = &H10               ' [16]
        printMono = &H11                ' [17]
        printColor = &H12               ' [18]
        copyTotal = &H20                ' [32]
        copyMono = &H21                 ' [33]
        copyColor = &H22                ' [34]
        faxTotal = &H30                 ' [48]
        faxMono = &H31                  ' [49]
        faxColor = &H32                 ' [50]
        blankTotal = &H40               ' [64]
        blankPrint = &H41               ' [65]
        blankCopy = &H42                ' [66]
        blankFax = &H43                 ' [67]
        printerPageCount = &H50         ' [80]
        modularPageCount = &H51         ' [81]
    End Enum

    ''' <summary>
    ''' The high byte is the source (0 ADF, 1 flatbed, 3 duplex) and the low byte is the job (1 to
    ''' 5), so scanToNetDuplex = &amp;H300 + 4 = 772.
    ''' </summary>
    Public Enum scanCountType
        'ADF
        copyAdf = &H1                   ' [1]
        faxAdf = &H2                    ' [2]
        scanToEmailAdf = &H3            ' [3]
        scanToNetAdf = &H4              ' [4]
        scanToLocalHostAdf = &H5        ' [5]
        'Flatbed
        copyFlatbed = &H101             ' [257]
        faxFlatbed = &H102              ' [258]
        scanToEmailFlatbed = &H103      ' [259]
        scanToNetFlatbed = &H104        ' [260]
        scanToLocalHostFlatbed = &H105  ' [261]
        'Duplex
        copyDuplex = &H301              ' [769]
        faxDuplex = &H302               ' [770]
        scanToEmailDuplex = &H303       ' [771]
        scanToNetDuplex = &H304         ' [772]
        scanToLocalHostDuplex = &H305   ' [773]
    End Enum

    ''' <summary>
    ''' Values jump from 5 to 16 and from 22 to 32. Casting a number in a gap gives an unnamed
    ''' value, and Enum.IsDefined returns False for it.
    ''' </summary>
    Public Enum UnitsTC
        'A unit of cost or a measurement not specified in this TEXTUAL- CONVENTION.
        unknown = 1
        'A unit of cost other than items or sides.
        other = 2
        'Items, such as for charging purposes.
        items = 3
        'Sides, such as for charging purposes.
        sides = 4
        'Single sheets of paper, tape, transparencies, or similar units.
        sheets = 5
        'A metric unit of length. (smallest decimal unit)
        millimeters = 16
        'A metric unit of length.
        centimeters = 17
        'A metric unit of length.
        meters = 18
        'An English unit of length.
        inches = 19
        'An English unit of length.
        feet = 20
        'A metric unit of mass.
        grams = 21
        'An English unit of mass, equal to one-sixteenth of the avoirdupois pound.
        ounces = 22
        'A unit of time. (smallest decimal unit).
        nanoseconds = 32
        'A unit of time.
        microseconds = 33
        'A unit of time.
        milliseconds = 34
        'A unit of time.
        seconds = 35
        'A unit of time.
        minutes = 36
        'A unit of time.
        hours = 37
        'A unit of time.
        days = 38
        'A unit of time.
        weeks = 39
        'A unit of time.
        months = 40
        'A unit of time.
        years = 41
    End Enum

End Namespace
