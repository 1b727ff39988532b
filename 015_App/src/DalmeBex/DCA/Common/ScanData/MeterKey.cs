namespace DalmeBex.DCA.Common.ScanData
{
    /// <summary>
    /// Members have implicit values in declaration order, so inserting or reordering entries shifts
    /// every later number; any stored or transmitted numeric values would then map to different
    /// counters.
    /// </summary>
    public enum MeterKey
    {
        CopierColor,
        CopierColorFull,
        CopierColorOne,
        CopierColorTwo,
        CopierMono,
        CopierMonoDuplex,
        CopierTotal,

        DocumentFeeder,

        DocumentFiling,
        DocumentFilingFullColor,
        DocumentFilingMono,
        DocumentFilingTwoColor,

        FaxMono,
        FaxReceive,
        FaxSend,
        FaxTotal,

        Fold,

        IFaxReceive,
        IFaxSend,
        IScan,

        LetterDuplex,

        Lifecount,
        LifecountColor,
        LifecountColorFull,
        LifecountColorMono,
        LifecountColorOne,
        LifecountColorTwo,
        LifecountMono,

        OtherColor,
        OtherMono,

        PrintColor,
        PrintColorFull,
        PrintColorOne,
        PrintColorTwo,
        PrintMono,
        PrintMonoDuplex,
        PrintTotal,

        Punch,

        ReportMono,

        SaddleStitch,

        ScanEmail,
        ScanEmailFullColor,
        ScanEmailMono,
        ScanEmailTwoColor,

        ScanHdd,
        ScanHddFullColor,
        ScanHddMono,
        ScanHddTwoColor,

        ScanPrintColor,
        ScanPrintMono,

        ScanSendFullColor,
        ScanSendMono,

        ScanTotal,

        Stapler,

        SupplyCountBelt,
        SupplyCountDrumBlack,
        SupplyCountDrumCyan,
        SupplyCountDrumMagenta,
        SupplyCountDrumYellow,
        SupplyCountFuser,
        SupplyCountTonerBlack,
        SupplyCountTonerCyan,
        SupplyCountTonerMagenta,
        SupplyCountTonerYellow,
        SupplyCountUsedTonerBlack,
        SupplyCountUsedTonerCyan,
        SupplyCountUsedTonerMagenta,
        SupplyCountUsedTonerYellow,
        SupplyCountWaste,

        /// <summary>
        /// Unknown is last and takes the highest value; new keys added above it move its number.
        /// </summary>
        Unknown
    }
}
