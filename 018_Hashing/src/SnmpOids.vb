''' <summary>
''' Holds SNMP object identifiers as dotted-decimal String constants, with no methods and no runtime
''' state, so every member is fixed at compile time. StandardMibOids gathers identifiers under the
''' mib-2 arc 1.3.6.1.2.1 plus the private-enterprise root. Each Enterprise class gathers
''' identifiers below 1.3.6.1.4.1, most of them under the enterprise number in its own name. Several
''' classes also carry identifiers from other enterprise arcs, and many values appear under more
''' than one name, so a search for an identifier should cover every nested class. Values are read
''' through the nesting, for example SnmpOids.StandardMibOids.SysName.
''' </summary>
Public Class SnmpOids

    ''' <summary>
    ''' Holds the same string as StandardMibOids.PrivateEnterpriseRoot but is declared Friend, so
    ''' only code in this assembly sees it. Every dotted value in the Enterprise classes except
    ''' Enterprise236Oids.HrSwInstalledName begins with this arc. A plain string-prefix test needs a
    ''' trailing dot: "1.3.6.1.4.1.11" is a string prefix of the Enterprise1129Oids values, which
    ''' start "1.3.6.1.4.1.1129", although arc 1129 is not below arc 11, while "1.3.6.1.4.1.11." is
    ''' not a prefix of them.
    ''' </summary>
    Friend Const EnterpriseRootOid As String = "1.3.6.1.4.1"

    ''' <summary>
    ''' Every member except PrivateEnterpriseRoot lies under MibIiRoot. Under SNMP convention, a
    ''' value ending in .0 names the single instance of a scalar object and can be read with a
    ''' direct get. The other values end in a table, entry or column arc, or in a column followed by
    ''' index arcs. Whether a value suits a direct get or only a walk therefore depends on its
    ''' trailing arcs, not on its name. Some members share one value, noted where they occur.
    ''' </summary>
    Public Class StandardMibOids

        ''' <summary>
        ''' Duplicates the outer Friend EnterpriseRootOid as a separate constant, so editing one
        ''' leaves the other unchanged. Like every Public Const here, its text is copied into
        ''' referencing code at compile time, so another assembly keeps the old string until it is
        ''' rebuilt.
        ''' </summary>
        Public Const PrivateEnterpriseRoot As String = "1.3.6.1.4.1"
        ''' <summary>
        ''' SysDescr, SysObjectId, SysUpTime, SysContact, SysName, SysLocation and SysServices take
        ''' sub-arcs 1 to 7 of 1.3.6.1.2.1.1, each followed by .0. They are declared in scattered
        ''' places in this class, not in that numeric order.
        ''' </summary>
        Public Const SysObjectId As String = "1.3.6.1.2.1.1.2.0"
        Public Const SysName As String = "1.3.6.1.2.1.1.5.0"
        Public Const SysLocation As String = "1.3.6.1.2.1.1.6.0"
        ''' <summary>
        ''' IfPhysAddress and IpAdEntNetMask end at a column arc with no index. Reading one
        ''' interface or address needs its index appended; for example IfPhysAddress &amp; ".1"
        ''' names the instance whose index is 1.
        ''' </summary>
        Public Const IfPhysAddress As String = "1.3.6.1.2.1.2.2.1.6"
        Public Const IpAdEntNetMask As String = "1.3.6.1.2.1.4.20.1.3"
        Public Const SysDescr As String = "1.3.6.1.2.1.1.1.0"
        Public Const SysServices As String = "1.3.6.1.2.1.1.7.0"
        ''' <summary>
        ''' Every other member of this class except PrivateEnterpriseRoot begins with this value
        ''' followed by a dot. That makes it a dividing test between these identifiers and the
        ''' enterprise ones.
        ''' </summary>
        Public Const MibIiRoot As String = "1.3.6.1.2.1"
        ''' <summary>
        ''' The 25.3.2.1.3 arc nests three levels deep: HrDeviceTypeTable (declared further down)
        ''' ends at .3, this constant appends .1, and HrDeviceTypeInstance appends another .1.
        ''' HrDeviceErrors has the same shape one arc over, at 25.3.2.1.4 plus .1.
        ''' </summary>
        Public Const HrDeviceTypeRoot As String = "1.3.6.1.2.1.25.3.2.1.3.1"
        Public Const HrDeviceTypeInstance As String = "1.3.6.1.2.1.25.3.2.1.3.1.1"
        Public Const HrPrinterStatus As String = "1.3.6.1.2.1.25.3.5.1.2.1"
        Public Const HrDeviceErrors As String = "1.3.6.1.2.1.25.3.2.1.4.1"
        Public Const PrtMarkerSuppliesEntry As String = "1.3.6.1.2.1.43.10.2.1.4.1.1"
        Public Const PrtMarkerSuppliesLevel As String = "1.3.6.1.2.1.43.5.1.1.17.1"
        ''' <summary>
        ''' PrtInputTable is this value minus its last .1, so the table value followed by a dot is a
        ''' prefix of this one.
        ''' </summary>
        Public Const PrtInputEntry As String = "1.3.6.1.2.1.43.16.5.1.2.1.1"
        Public Const PrtInputTable As String = "1.3.6.1.2.1.43.16.5.1.2.1"
        Public Const PrtGeneralConfigChanges As String = "1.3.6.1.2.1.43.5.1.1.3.1"
        ''' <summary>
        ''' PrtMediaPathTable (…43.12.1.1.4.1) is the shared prefix of the seven constants that
        ''' follow. They append .1 through .7 in declaration order: Entry is .1, MediaType .2, and
        ''' so on up to Description at .7. PrtMediaPathEntryIndex, declared near the end of the
        ''' class, is one arc shorter and is the parent of PrtMediaPathTable.
        ''' </summary>
        Public Const PrtMediaPathTable As String = "1.3.6.1.2.1.43.12.1.1.4.1"
        Public Const PrtMediaPathEntry As String = "1.3.6.1.2.1.43.12.1.1.4.1.1"
        Public Const PrtMediaPathMediaType As String = "1.3.6.1.2.1.43.12.1.1.4.1.2"
        ''' <summary>
        ''' PrtMediaPathDescriptionEntry, declared further down, holds this same string ending in
        ''' 4.1.3. The two names are independent constants with one value, so a value comparison
        ''' cannot tell them apart.
        ''' </summary>
        Public Const PrtMediaPathMaxSpeed As String = "1.3.6.1.2.1.43.12.1.1.4.1.3"
        Public Const PrtMediaPathPrintMode As String = "1.3.6.1.2.1.43.12.1.1.4.1.4"
        Public Const PrtMediaPathStatus As String = "1.3.6.1.2.1.43.12.1.1.4.1.5"
        Public Const PrtMediaPathRowStatus As String = "1.3.6.1.2.1.43.12.1.1.4.1.6"
        Public Const PrtMediaPathDescription As String = "1.3.6.1.2.1.43.12.1.1.4.1.7"
        ''' <summary>
        ''' Colorant values 1 to 7 append .1 through .7 to PrtMarkerSuppliesDescEntry
        ''' (…43.11.1.1.9.1), which is itself PrtMarkerColorantEntry (…43.11.1.1.9) plus .1. For
        ''' example, PrtMarkerColorantValue4 equals PrtMarkerSuppliesDescEntry &amp; ".4". Each
        ''' constant holds its full string, so changing the prefix constant does not move these
        ''' seven.
        ''' </summary>
        Public Const PrtMarkerColorantValue1 As String = "1.3.6.1.2.1.43.11.1.1.9.1.1"
        Public Const PrtMarkerColorantValue2 As String = "1.3.6.1.2.1.43.11.1.1.9.1.2"
        Public Const PrtMarkerColorantValue3 As String = "1.3.6.1.2.1.43.11.1.1.9.1.3"
        Public Const PrtMarkerColorantValue4 As String = "1.3.6.1.2.1.43.11.1.1.9.1.4"
        Public Const PrtMarkerColorantValue5 As String = "1.3.6.1.2.1.43.11.1.1.9.1.5"
        Public Const PrtMarkerColorantValue6 As String = "1.3.6.1.2.1.43.11.1.1.9.1.6"
        Public Const PrtMarkerColorantValue7 As String = "1.3.6.1.2.1.43.11.1.1.9.1.7"
        ''' <summary>
        ''' Name entries 1 to 7 follow the same pattern on arc 8. Each is PrtMarkerSuppliesTable
        ''' (…43.11.1.1.8.1) plus .1 through .7, and PrtMarkerSuppliesTable is PrtMarkerNameEntry
        ''' (…43.11.1.1.8) plus .1. Entry n here and colorant value n above differ only in the 8
        ''' versus 9 before the .1.n tail.
        ''' </summary>
        Public Const PrtMarkerNameEntry1 As String = "1.3.6.1.2.1.43.11.1.1.8.1.1"
        Public Const PrtMarkerNameEntry2 As String = "1.3.6.1.2.1.43.11.1.1.8.1.2"
        Public Const PrtMarkerNameEntry3 As String = "1.3.6.1.2.1.43.11.1.1.8.1.3"
        Public Const PrtMarkerNameEntry4 As String = "1.3.6.1.2.1.43.11.1.1.8.1.4"
        Public Const PrtMarkerNameEntry5 As String = "1.3.6.1.2.1.43.11.1.1.8.1.5"
        Public Const PrtMarkerNameEntry6 As String = "1.3.6.1.2.1.43.11.1.1.8.1.6"
        Public Const PrtMarkerNameEntry7 As String = "1.3.6.1.2.1.43.11.1.1.8.1.7"
        ''' <summary>
        ''' PrtMarkerEntry is PrtMarkerTable (…43.11.1.1.6, declared further down) plus .1. The next
        ''' seven constants append .1 to .7 to it in declaration order; for example,
        ''' PrtMarkerCurrentLevel is PrtMarkerEntry &amp; ".6". Each holds its own full string, so
        ''' changing PrtMarkerEntry does not change them.
        ''' </summary>
        Public Const PrtMarkerEntry As String = "1.3.6.1.2.1.43.11.1.1.6.1"
        Public Const PrtMarkerIndex As String = "1.3.6.1.2.1.43.11.1.1.6.1.1"
        Public Const PrtMarkerMarkTech As String = "1.3.6.1.2.1.43.11.1.1.6.1.2"
        Public Const PrtMarkerCounterUnit As String = "1.3.6.1.2.1.43.11.1.1.6.1.3"
        Public Const PrtMarkerCapacityUnit As String = "1.3.6.1.2.1.43.11.1.1.6.1.4"
        Public Const PrtMarkerMaxCapacity As String = "1.3.6.1.2.1.43.11.1.1.6.1.5"
        Public Const PrtMarkerCurrentLevel As String = "1.3.6.1.2.1.43.11.1.1.6.1.6"
        Public Const PrtMarkerStatus As String = "1.3.6.1.2.1.43.11.1.1.6.1.7"
        Public Const PrtMarkerSuppliesDescEntry As String = "1.3.6.1.2.1.43.11.1.1.9.1"
        Public Const PrtMarkerSuppliesTypeEntry As String = "1.3.6.1.2.1.43.11.1.1.7.1"
        Public Const PrtMarkerSuppliesTable As String = "1.3.6.1.2.1.43.11.1.1.8.1"
        ''' <summary>
        ''' Holds the same string as PrtMediaPathMaxSpeed above; relative to PrtMediaPathTable, its
        ''' final arc is 3.
        ''' </summary>
        Public Const PrtMediaPathDescriptionEntry As String = "1.3.6.1.2.1.43.12.1.1.4.1.3"
        Public Const PrtMarkerLifeCountEntry As String = "1.3.6.1.2.1.43.10.2.1.6.1.1"
        Public Const PrtOutputTable As String = "1.3.6.1.2.1.43.18.1.1.8"
        Public Const PrtOutputEntry As String = "1.3.6.1.2.1.43.18.1.1.7"
        Public Const PrtOutputIndex As String = "1.3.6.1.2.1.43.18.1.1.8"
        ''' <summary>
        ''' PrtOutputName through PrtOutputSupportedUnit take final arcs 2 through 9 consecutively,
        ''' counting the shared .7 and .8 values above.
        ''' </summary>
        Public Const PrtOutputName As String = "1.3.6.1.2.1.43.18.1.1.2"
        Public Const PrtOutputVendorName As String = "1.3.6.1.2.1.43.18.1.1.3"
        Public Const PrtOutputModel As String = "1.3.6.1.2.1.43.18.1.1.4"
        Public Const PrtOutputMaxCapacity As String = "1.3.6.1.2.1.43.18.1.1.5"
        Public Const PrtOutputRemainingCapacity As String = "1.3.6.1.2.1.43.18.1.1.6"
        Public Const PrtOutputStatus As String = "1.3.6.1.2.1.43.18.1.1.7"
        Public Const PrtOutputDescription As String = "1.3.6.1.2.1.43.18.1.1.8"
        Public Const PrtOutputSupportedUnit As String = "1.3.6.1.2.1.43.18.1.1.9"
        Public Const PrtMarkerSuppliesMaxValue As String = "1.3.6.1.2.1.43.11.1.1.5.1"
        Public Const PrtInputMediaName As String = "1.3.6.1.2.1.43.8.2.1.9.1"
        Public Const PrtInputMediaDimFeedDir As String = "1.3.6.1.2.1.43.8.2.1.10.1"
        Public Const PrtInputMediaType As String = "1.3.6.1.2.1.43.8.2.1.18.1"
        Public Const PrtInputMediaWeight As String = "1.3.6.1.2.1.43.8.2.1.13.1"
        Public Const PrtInputMediaLoadedMark As String = "1.3.6.1.2.1.43.13.4.1.9.1"
        ''' <summary>
        ''' Ends in .0, so by SNMP convention it names a scalar instance. It is the only member of
        ''' this class under 1.3.6.1.2.1.25 that does.
        ''' </summary>
        Public Const HrSystemNumUsers As String = "1.3.6.1.2.1.25.2.2.0"
        ''' <summary>
        ''' Every Prt-named member of this class begins with this value followed by a dot.
        ''' PrtMarkerMibRoot, by contrast, is the single path 43.10.2.1.2, and no other member
        ''' starts with it.
        ''' </summary>
        Public Const PrinterMibRoot As String = "1.3.6.1.2.1.43"
        Public Const PrtMarkerMibRoot As String = "1.3.6.1.2.1.43.10.2.1.2"
        Public Const PrtGeneralEntry As String = "1.3.6.1.2.1.43.7.1.1.2"
        Public Const PrtGeneralPrinterName As String = "1.3.6.1.2.1.43.7.1.1.3"
        Public Const PrtGeneralSerialNumber As String = "1.3.6.1.2.1.43.7.1.1.4"
        Public Const PrtInputEntryIndex As String = "1.3.6.1.2.1.43.5.1.1.2"
        Public Const PrtInputCapacity As String = "1.3.6.1.2.1.43.5.1.1.10"
        Public Const SysContact As String = "1.3.6.1.2.1.1.4.0"
        ''' <summary>
        ''' Parent of HrDeviceTypeRoot. A walk started here covers every instance under arc
        ''' 25.3.2.1.3, whereas a walk from HrDeviceTypeRoot stays below its .1 branch.
        ''' </summary>
        Public Const HrDeviceTypeTable As String = "1.3.6.1.2.1.25.3.2.1.3"
        Public Const PrtInputTypeEntry As String = "1.3.6.1.2.1.43.5.1.1.4"
        Public Const SysUpTime As String = "1.3.6.1.2.1.1.3.0"
        Public Const PrtMarkerSuppliesEntryIndex As String = "1.3.6.1.2.1.43.10.2.1.4"
        Public Const PrtMarkerColorantEntry As String = "1.3.6.1.2.1.43.11.1.1.9"
        Public Const PrtMarkerNameEntry As String = "1.3.6.1.2.1.43.11.1.1.8"
        Public Const PrtMarkerColorantTable As String = "1.3.6.1.2.1.43.11.1.1.5"
        Public Const PrtMarkerTable As String = "1.3.6.1.2.1.43.11.1.1.6"
        Public Const PrtMarkerSuppliesIndex As String = "1.3.6.1.2.1.43.11.1.1.3"
        Public Const PrtMarkerSuppliesTypeTable As String = "1.3.6.1.2.1.43.11.1.1.7"
        ''' <summary>
        ''' One arc above PrtMediaPathTable; every media-path constant in this class begins with
        ''' this value followed by a dot.
        ''' </summary>
        Public Const PrtMediaPathEntryIndex As String = "1.3.6.1.2.1.43.12.1.1.4"

    End Class

    ''' <summary>
    ''' Its single value is also held by Enterprise1602Oids.Ent2699_1_2_1_2_1_1_2_1. Neither
    ''' constant refers to the other, so a change to one has to be made to both to keep them equal.
    ''' </summary>
    Public Class EnterpriseProduct2699Oids

        Public Const ProductOid2699 As String = "1.3.6.1.4.1.2699.1.2.1.2.1.1.2.1"

    End Class

    ''' <summary>
    ''' Member names drop a fixed prefix and spell the remaining arcs with underscores. Plain Oid
    ''' names follow 1.3.6.1.4.1.11.2.3.9.4.2.1, NetOid names follow 1.3.6.1.4.1.11.2.4, and
    ''' StatusOid names follow 1.3.6.1.4.1.11.2.3.9. For example, Oid4_1_10_1_1_3_1_0 is the first
    ''' prefix plus .4.1.10.1.1.3.1.0.
    ''' </summary>
    Public Class Enterprise11Oids

        Public Const Oid1_3_3_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.3.0"
        ''' <summary>
        ''' NetOid3_1_12_1_2_4 and NetOid3_1_12_1_2_4Second hold the same string, as do
        ''' StatusOid1_1_7_0 and StatusOid1_1_7_0Second. NetOid3_1_12_1_2 is the parent of the
        ''' NetOid pair, one arc up.
        ''' </summary>
        Public Const NetOid3_1_12_1_2_4 As String = "1.3.6.1.4.1.11.2.4.3.1.12.1.2.4"
        Public Const NetOid3_1_12_1_2_4Second As String = "1.3.6.1.4.1.11.2.4.3.1.12.1.2.4"
        Public Const StatusOid1_1_7_0 As String = "1.3.6.1.4.1.11.2.3.9.1.1.7.0"
        ''' <summary>
        ''' These four members differ only in the arc before the final .0, which runs from 1 to 4.
        ''' The same four-way pattern repeats under 4.1.11.1.1 and 4.1.11.1.2 further down, giving
        ''' eight more members.
        ''' </summary>
        Public Const Oid4_1_10_1_1_3_1_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.10.1.1.3.1.0"
        Public Const Oid4_1_10_1_1_3_2_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.10.1.1.3.2.0"
        Public Const Oid4_1_10_1_1_3_3_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.10.1.1.3.3.0"
        Public Const Oid4_1_10_1_1_3_4_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.10.1.1.3.4.0"
        Public Const NetOid3_1_12_1_2 As String = "1.3.6.1.4.1.11.2.4.3.1.12.1.2"
        ''' <summary>
        ''' Oid1_20_6 and Oid1_20_7 do not end in .0, unlike most of their neighbours, so by
        ''' convention they are not scalar instances and cannot be assumed readable with a direct
        ''' get.
        ''' </summary>
        Public Const Oid1_20_6 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.20.6"
        Public Const Oid1_20_7 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.20.7"
        Public Const Oid1_18_6_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.18.6.0"
        Public Const Oid1_3_5_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.5.0"
        Public Const Oid1_2_8_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.2.8.0"
        Public Const StatusOid1_1_7_0Second As String = "1.3.6.1.4.1.11.2.3.9.1.1.7.0"
        Public Const Oid4_1_11_1_1_1_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.1.1.0"
        Public Const Oid4_1_11_1_1_2_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.1.2.0"
        Public Const Oid4_1_11_1_1_3_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.1.3.0"
        Public Const Oid4_1_11_1_1_4_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.1.4.0"
        Public Const Oid4_1_11_1_2_1_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.2.1.0"
        Public Const Oid4_1_11_1_2_2_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.2.2.0"
        Public Const Oid4_1_11_1_2_3_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.2.3.0"
        Public Const Oid4_1_11_1_2_4_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.11.1.2.4.0"
        Public Const Oid1_3_11_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.11.0"
        Public Const Oid1_3_12_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.12.0"
        Public Const Oid4_1_10_4_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.10.4.0"
        Public Const Oid4_1_10_3_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.10.3.0"
        Public Const Oid4_1_5_2_1_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.5.2.1.0"
        ''' <summary>
        ''' Oid4_1_5_3 and Oid4_1_5_4 end without .0, while their sibling Oid4_1_5_2_1_0 does; the
        ''' three share the 4.1.5 branch.
        ''' </summary>
        Public Const Oid4_1_5_3 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.5.3"
        Public Const Oid4_1_5_4 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.5.4"
        Public Const Oid1_16_1_9_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.9.0"
        Public Const Oid4_1_2_5_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.5.0"
        Public Const Oid4_1_2_6_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.6.0"
        Public Const Oid4_1_2_7_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.7.0"
        ''' <summary>
        ''' Oid5_1_20_0, Oid5_1_64_0, Oid3_7_1_32_0 and the four Oid2_2_1_n_0 members are scalar
        ''' instances in different branches below the same 11.2.3.9.4.2.1 prefix.
        ''' </summary>
        Public Const Oid5_1_20_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.5.1.20.0"
        Public Const Oid5_1_64_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.5.1.64.0"
        Public Const Oid2_2_1_63_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.2.2.1.63.0"
        Public Const Oid3_7_1_32_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.3.7.1.32.0"
        Public Const Oid2_2_1_74_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.2.2.1.74.0"
        Public Const Oid2_2_1_44_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.2.2.1.44.0"
        Public Const Oid2_2_1_61_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.2.2.1.61.0"
        Public Const Oid2_2_1_62_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.2.2.1.62.0"
        Public Const Oid1_16_1_1_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.1.1"
        Public Const Oid1_16_1_1_3 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.1.3"
        Public Const Oid1_16_1_1_10 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.1.10"
        Public Const Oid1_16_3_1_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.3.1.1"
        Public Const Oid1_16_3_1_3 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.3.1.3"
        Public Const Oid1_16_3_1_6 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.3.1.6"
        ''' <summary>
        ''' Twelve members form a grid under 1.16.1.14. The second-to-last arc is 4, 5 or 7 and the
        ''' last arc is 1 to 4, so Oid1_16_1_14_5_3 is that branch plus .5.3. Declaration order
        ''' groups by the last arc first.
        ''' </summary>
        Public Const Oid1_16_1_14_4_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.4.1"
        Public Const Oid1_16_1_14_5_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.5.1"
        Public Const Oid1_16_1_14_7_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.7.1"
        Public Const Oid1_16_1_14_4_2 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.4.2"
        Public Const Oid1_16_1_14_5_2 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.5.2"
        Public Const Oid1_16_1_14_7_2 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.7.2"
        Public Const Oid1_16_1_14_4_3 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.4.3"
        Public Const Oid1_16_1_14_5_3 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.5.3"
        Public Const Oid1_16_1_14_7_3 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.7.3"
        Public Const Oid1_16_1_14_4_4 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.4.4"
        Public Const Oid1_16_1_14_5_4 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.5.4"
        Public Const Oid1_16_1_14_7_4 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.14.7.4"
        Public Const Oid4_1_12_2_5 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.12.2.5"
        Public Const Oid4_1_12_2_2 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.12.2.2"
        Public Const Oid1_16_1_1_15 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.1.15"
        Public Const Oid1_16_1_44 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.44"
        Public Const Oid1_16_1_53_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.53.0"
        Public Const Oid1_16_1_54_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.54.0"
        Public Const Oid1_16_1_55_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.55.0"
        Public Const Oid1_16_1_56_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.16.1.56.0"
        Public Const Oid1_3_1_0 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.1.0"
        Public Const NetOid3_1_10_0 As String = "1.3.6.1.4.1.11.2.4.3.1.10.0"
        ''' <summary>
        ''' Oid1_11, Oid1_11_1 and Oid1_11_1_1 nest one inside the next, each the previous value
        ''' plus .1. A dot-terminated prefix test against Oid1_11 therefore also matches the other
        ''' two.
        ''' </summary>
        Public Const Oid1_11 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.11"
        Public Const Oid1_11_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.11.1"
        Public Const Oid1_11_1_1 As String = "1.3.6.1.4.1.11.2.3.9.4.2.1.1.11.1.1"

    End Class

    ''' <summary>
    ''' Oid names spell the arcs after 1.3.6.1.4.1.367.3.2.1; for example, Oid2_19_5_1_9 is that
    ''' prefix plus .2.19.5.1.9. The three Ent130_111 members lie under arc 130 instead, but their
    ''' tails after 130.111 repeat the 3.2.1 tails of Oid2_1_4_0, Oid2_19_5_1_5 and Oid2_19_5_1_9.
    ''' Oid2_19 is a prefix of every member under 2.19.
    ''' </summary>
    Public Class Enterprise367Oids

        Public Const Oid2_1_4_0 As String = "1.3.6.1.4.1.367.3.2.1.2.1.4.0"
        Public Const Ent130_111_3_2_1_2_1_4_0 As String = "1.3.6.1.4.1.130.111.3.2.1.2.1.4.0"
        Public Const Oid1_1_10_0 As String = "1.3.6.1.4.1.367.3.2.1.1.1.10.0"
        Public Const Oid2_20_1 As String = "1.3.6.1.4.1.367.3.2.1.2.20.1"
        Public Const Oid2_21_1 As String = "1.3.6.1.4.1.367.3.2.1.2.21.1"
        Public Const Oid2_22_1 As String = "1.3.6.1.4.1.367.3.2.1.2.22.1"
        Public Const Oid2_2 As String = "1.3.6.1.4.1.367.3.2.1.2.2"
        Public Const Ent130_111_3_2_1_2_19_5_1_5 As String = "1.3.6.1.4.1.130.111.3.2.1.2.19.5.1.5"
        Public Const Ent130_111_3_2_1_2_19_5_1_9 As String = "1.3.6.1.4.1.130.111.3.2.1.2.19.5.1.9"
        Public Const Oid2_19_5_1_5 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5"
        Public Const Oid2_19_5_1_9 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9"
        ''' <summary>
        ''' Oid2_19_1_0 through Oid2_19_4_0 are scalar instances, one for each sub-arc 1 to 4 of
        ''' 2.19. Oid2_19_3_0 is declared a second time, as Oid2_19_3_0Second.
        ''' </summary>
        Public Const Oid2_19_1_0 As String = "1.3.6.1.4.1.367.3.2.1.2.19.1.0"
        Public Const Oid2_19_2_0 As String = "1.3.6.1.4.1.367.3.2.1.2.19.2.0"
        Public Const Oid2_19_3_0 As String = "1.3.6.1.4.1.367.3.2.1.2.19.3.0"
        Public Const Oid2_19_4_0 As String = "1.3.6.1.4.1.367.3.2.1.2.19.4.0"
        Public Const Oid2_24_1_1_5_1 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.5.1"
        Public Const Oid2_24_1_1_5_2 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.5.2"
        Public Const Oid2_24_1_1_5_3 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.5.3"
        Public Const Oid2_24_1_1_5_4 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.5.4"
        Public Const Reserved1 As String = ""
        Public Const Reserved2 As String = ""
        Public Const Reserved3 As String = ""
        Public Const Reserved4 As String = ""
        Public Const Reserved5 As String = ""
        Public Const Reserved6 As String = ""
        Public Const Reserved7 As String = ""
        Public Const Reserved8 As String = ""
        Public Const Reserved9 As String = ""
        Public Const Reserved10 As String = ""
        Public Const Reserved11 As String = ""
        Public Const Reserved12 As String = ""
        Public Const Reserved13 As String = ""
        Public Const Reserved14 As String = ""
        Public Const Reserved15 As String = ""
        Public Const Oid2_19_5_1_9_4 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.4"
        Public Const Oid2_19_5_1_9_3 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.3"
        Public Const Oid2_19_5_1_9_2 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.2"
        Public Const Oid2_19_5_1_9_19 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.19"
        Public Const Oid2_19_5_1_9_20 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.20"
        Public Const Oid2_19_5_1_9_2Second As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.2"
        Public Const Oid2_19_5_1_9_3Second As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.3"
        Public Const Oid2_19_5_1_9_4Second As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.4"
        Public Const Oid2_19_5_1_9_37 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.37"
        Public Const Oid2_19_5_1_9_38 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.38"
        Public Const Oid2_19_5_1_9_39 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.39"
        Public Const Oid2_19_5_1_9_43 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.43"
        Public Const Oid2_19_5_1_9_42 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.42"
        Public Const Oid7_3_5_1_1_3 As String = "1.3.6.1.4.1.367.3.2.1.7.3.5.1.1.3"
        Public Const Oid2_19 As String = "1.3.6.1.4.1.367.3.2.1.2.19"
        Public Const Oid2_19_5_1_2 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.2"
        Public Const Oid2_19_5_1_3 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.3"
        Public Const Oid2_19_5_1_4 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.4"
        Public Const Oid2_19_5_1_5Second As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.5"
        Public Const Oid2_19_5_1_6 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.6"
        Public Const Oid2_19_5_1_9Second As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9"
        Public Const Oid2_19_5_1_9_4Third As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.4"
        Public Const Oid2_19_3_0Second As String = "1.3.6.1.4.1.367.3.2.1.2.19.3.0"
        Public Const Oid2_19_5_1_9_5 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.5"
        Public Const Oid2_19_5_1_9_2Third As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.2"
        Public Const Oid2_19_5_1_9_3Third As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.3"
        Public Const Oid2_24_1_1_2 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.2"
        Public Const Oid2_24_1_1_3 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.3"
        Public Const Oid2_24_1_1_4 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.4"
        Public Const Oid2_24_1_1_5 As String = "1.3.6.1.4.1.367.3.2.1.2.24.1.1.5"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.1129.2.3.50.1; for example, Oid2_4_1_3_1_1 is that
    ''' prefix plus .2.4.1.3.1.1. Three values are declared twice: Oid3_21_6_1_2_1_1,
    ''' Oid3_4_1_1_4_1_21 and Oid2_4_1_8_1_1 each have a Second copy holding the same string.
    ''' </summary>
    Public Class Enterprise1129Oids

        Public Const Oid2_4_1_3_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.3.1.1"
        Public Const Oid2_4_1_28_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.28.1.1"
        Public Const Oid3_26_1_1_2_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.26.1.1.2.1.1"
        Public Const Oid3_21_6_1_2_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.2.1.1"
        Public Const Oid3_21_6_1_2_1_3 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.2.1.3"
        Public Const Oid3_21_6_1_3_1_3 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.3.1.3"
        Public Const Oid3_21_6_1_4_1_3 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.4.1.3"
        Public Const Oid3_21_6_1_6_1_3 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.6.1.3"
        Public Const Oid3_21_6_1_2_1_1Second As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.2.1.1"
        Public Const Oid3_21_6_1_3_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.3.1.1"
        Public Const Oid3_21_6_1_4_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.4.1.1"
        ''' <summary>
        ''' The 3.4.1.1.4.1 members differ only in their last arc, which takes 14, 20 to 24 and 35
        ''' to 39 across the class; arc 21 is declared twice.
        ''' </summary>
        Public Const Oid3_4_1_1_4_1_24 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.24"
        Public Const Oid3_4_1_1_4_1_21 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.21"
        Public Const Oid2_4_1_8_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.8.1.1"
        Public Const Oid3_4_1_1_4_1_14 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.14"
        Public Const Oid3_4_1_1_4_1_20 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.20"
        Public Const Oid3_4_1_1_4_1_21Second As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.21"
        Public Const Oid3_4_1_1_4_1_22 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.22"
        Public Const Oid3_4_1_1_4_1_23 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.23"
        Public Const Oid3_4_1_1_4_1_35 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.35"
        Public Const Oid3_4_1_1_4_1_36 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.36"
        Public Const Oid3_4_1_1_4_1_37 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.37"
        Public Const Oid3_4_1_1_4_1_38 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.38"
        Public Const Oid3_4_1_1_4_1_39 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.4.1.1.4.1.39"
        Public Const Oid3_21_6_1_7_4 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.7.4"
        Public Const Oid3_21_6_1_8_4 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1.8.4"
        Public Const Oid3_21_6_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.6.1"
        Public Const Oid3_21_5_1_2 As String = "1.3.6.1.4.1.1129.2.3.50.1.3.21.5.1.2"
        ''' <summary>
        ''' All members under 2.3.1 and 2.4.1 end in .1.1. The arc before that tail takes 2, 4, 5,
        ''' 24 and 25 under 2.3.1, and 3, 5, 8, 14, 18 to 28, 37, 38 and 48 under 2.4.1.
        ''' </summary>
        Public Const Oid2_3_1_4_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.3.1.4.1.1"
        Public Const Oid2_3_1_5_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.3.1.5.1.1"
        Public Const Oid2_3_1_24_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.3.1.24.1.1"
        Public Const Oid2_3_1_25_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.3.1.25.1.1"
        Public Const Oid2_4_1_5_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.5.1.1"
        Public Const Oid2_4_1_8_1_1Second As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.8.1.1"
        Public Const Oid2_4_1_14_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.14.1.1"
        Public Const Oid2_4_1_18_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.18.1.1"
        Public Const Oid2_4_1_19_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.19.1.1"
        Public Const Oid2_4_1_20_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.20.1.1"
        Public Const Oid2_4_1_21_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.21.1.1"
        Public Const Oid2_4_1_22_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.22.1.1"
        Public Const Oid2_4_1_23_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.23.1.1"
        Public Const Oid2_4_1_24_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.24.1.1"
        Public Const Oid2_4_1_25_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.25.1.1"
        Public Const Oid2_4_1_26_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.26.1.1"
        Public Const Oid2_4_1_27_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.27.1.1"
        Public Const Oid2_4_1_37_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.37.1.1"
        Public Const Oid2_4_1_38_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.38.1.1"
        Public Const Oid2_4_1_48_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.4.1.48.1.1"
        Public Const Oid2_3_1_2_1_1 As String = "1.3.6.1.4.1.1129.2.3.50.1.2.3.1.2.1.1"

    End Class

    ''' <summary>
    ''' Plain Oid names spell the arcs after 1.3.6.1.4.1.2590.1.1. Ent-prefixed names spell the
    ''' whole path after 1.3.6.1.4.1 and cover arcs 2364, 18334 and 2136. Several 18334 values
    ''' repeat tails of 2590 values: for example, Oid2_1_5_8_3_1_3_1_1 and
    ''' Ent18334_1_1_2_1_5_8_3_1_3_1_1 both end in 1.1.2.1.5.8.3.1.3.1.1 after their enterprise arc.
    ''' The 1.1.1.5.5.1.1.2 and .3 pairs match the same way.
    ''' </summary>
    Public Class Enterprise2590Oids

        ''' <summary>
        ''' Oid1_5_7_2 is a dot-terminated prefix of the two members that follow and of
        ''' Oid1_5_7_2_3_1_4_1.
        ''' </summary>
        Public Const Oid1_5_7_2 As String = "1.3.6.1.4.1.2590.1.1.1.5.7.2"
        Public Const Oid1_5_7_2_2_1 As String = "1.3.6.1.4.1.2590.1.1.1.5.7.2.2.1"
        Public Const Oid1_5_7_2_4_1 As String = "1.3.6.1.4.1.2590.1.1.1.5.7.2.4.1"
        Public Const Oid2_1_5_7_14_2_1_1_2_1 As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.14.2.1.1.2.1"
        Public Const Oid2_1_5_8_3_1_3_1_1 As String = "1.3.6.1.4.1.2590.1.1.2.1.5.8.3.1.3.1.1"
        Public Const Oid1_5_7_2_3_1_4_1 As String = "1.3.6.1.4.1.2590.1.1.1.5.7.2.3.1.4.1"
        Public Const Oid2_1_5_2_1_1_2_1 As String = "1.3.6.1.4.1.2590.1.1.2.1.5.2.1.1.2.1"
        Public Const Oid1_5_5_1_1_2 As String = "1.3.6.1.4.1.2590.1.1.1.5.5.1.1.2"
        Public Const Oid1_5_5_1_1_3 As String = "1.3.6.1.4.1.2590.1.1.1.5.5.1.1.3"
        ''' <summary>
        ''' The 2364 members end in arcs 12, 13 and 14 of 1.2.3.8.1.1, each followed by .1.1. Each
        ''' value appears twice, once plain and once with a Second suffix.
        ''' </summary>
        Public Const Ent2364_1_2_3_8_1_1_12_1_1 As String = "1.3.6.1.4.1.2364.1.2.3.8.1.1.12.1.1"
        Public Const Ent2364_1_2_3_8_1_1_14_1_1 As String = "1.3.6.1.4.1.2364.1.2.3.8.1.1.14.1.1"
        Public Const Ent2364_1_2_3_8_1_1_13_1_1 As String = "1.3.6.1.4.1.2364.1.2.3.8.1.1.13.1.1"
        Public Const Ent2364_1_2_3_6_1_1 As String = "1.3.6.1.4.1.2364.1.2.3.6.1.1"
        Public Const Ent2364_1_2_3_8_1_1_12_1_1Second As String = "1.3.6.1.4.1.2364.1.2.3.8.1.1.12.1.1"
        Public Const Ent2364_1_2_3_8_1_1_13_1_1Second As String = "1.3.6.1.4.1.2364.1.2.3.8.1.1.13.1.1"
        Public Const Ent2364_1_2_3_8_1_1_14_1_1Second As String = "1.3.6.1.4.1.2364.1.2.3.8.1.1.14.1.1"
        ''' <summary>
        ''' Ent18334_1_1_1_5 is a prefix of every 18334.1.1.1.5 member, and Ent18334_1_1_1_5_7_2 of
        ''' the 5.7.2 ones. Under 5.7.2.3.1 the final arcs 1, 2 and 5 to 20 appear, plus one value
        ''' with a further .1. Under 5.7.2.2.1 the final arcs 3 to 8 appear; arcs 3 and 4 are
        ''' declared twice and arc 5 three times.
        ''' </summary>
        Public Const Ent18334_1_1_2_1_5_7_1_1_1_12_1 As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.12.1"
        Public Const Ent18334_1_1_2_1_5_8_3_1_3_1_1 As String = "1.3.6.1.4.1.18334.1.1.2.1.5.8.3.1.3.1.1"
        Public Const Ent18334_1_1_2_1_5_8_5_1_3_1_1 As String = "1.3.6.1.4.1.18334.1.1.2.1.5.8.5.1.3.1.1"
        Public Const Ent18334_1_1_2_1_5_9_2_1_3_1_1 As String = "1.3.6.1.4.1.18334.1.1.2.1.5.9.2.1.3.1.1"
        Public Const Ent18334_1_1_2_1_5_10_1_1_4_1 As String = "1.3.6.1.4.1.18334.1.1.2.1.5.10.1.1.4.1"
        Public Const Ent18334_1_1_2_1_5_8_3_1_3_1_1Second As String = "1.3.6.1.4.1.18334.1.1.2.1.5.8.3.1.3.1.1"
        ''' <summary>
        ''' These four members differ only in their final arc under 5.7.4.4.1.3, declared in the
        ''' order 4, 1, 3, 2.
        ''' </summary>
        Public Const Ent18334_1_1_1_5_7_4_4_1_3_4 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.4.4.1.3.4"
        Public Const Ent18334_1_1_1_5_7_4_4_1_3_1 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.4.4.1.3.1"
        Public Const Ent18334_1_1_1_5_7_4_4_1_3_3 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.4.4.1.3.3"
        Public Const Ent18334_1_1_1_5_7_4_4_1_3_2 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.4.4.1.3.2"
        Public Const Ent18334_1_1_1_5_7_2_1_1_0 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.1.1.0"
        Public Const Ent18334_1_1_1_5_7_2_3_1_7_1 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.7.1"
        Public Const Ent18334_1_1_1_5_7_2_2_1_5 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5"
        ''' <summary>
        ''' Arc 7 of 5.7.2.2.1 appears bare (Ent18334_1_1_1_5_7_2_2_1_7, further down) and here with
        ''' the two-arc suffixes .1.1, .1.2, .2.1 and .2.2.
        ''' </summary>
        Public Const Ent18334_1_1_1_5_7_2_2_1_7_1_1 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.7.1.1"
        Public Const Ent18334_1_1_1_5_7_2_2_1_7_1_2 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.7.1.2"
        Public Const Ent18334_1_1_1_5_7_2_2_1_7_2_1 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.7.2.1"
        Public Const Ent18334_1_1_1_5_7_2_2_1_7_2_2 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.7.2.2"
        Public Const Ent18334_1_1_1_5_7_1 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.1"
        Public Const Ent18334_1_1_1_5 As String = "1.3.6.1.4.1.18334.1.1.1.5"
        Public Const Ent18334_1_1_1_5_7_2_4_1_3 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.4.1.3"
        Public Const Ent18334_1_1_1_5_7_2_4_1_4 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.4.1.4"
        Public Const Ent18334_1_1_1_5_7_2_4_1_5 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.4.1.5"
        Public Const Ent18334_1_1_1_5_7_2_2_1_4 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.4"
        Public Const Ent18334_1_1_1_5_7_2_2_1_3 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.3"
        Public Const Ent18334_1_1_1_5_7_2_2_1_5Second As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5"
        ''' <summary>
        ''' The 2136 members end in arcs 3, 4, 5, 11 and 12 under 1.100.2.2.1.19, plus one value
        ''' under 1.100.3.2.1.14.
        ''' </summary>
        Public Const Ent2136_1_100_2_2_1_19_3 As String = "1.3.6.1.4.1.2136.1.100.2.2.1.19.3"
        Public Const Ent2136_1_100_2_2_1_19_4 As String = "1.3.6.1.4.1.2136.1.100.2.2.1.19.4"
        Public Const Ent2136_1_100_2_2_1_19_5 As String = "1.3.6.1.4.1.2136.1.100.2.2.1.19.5"
        Public Const Ent2136_1_100_2_2_1_19_11 As String = "1.3.6.1.4.1.2136.1.100.2.2.1.19.11"
        Public Const Ent2136_1_100_2_2_1_19_12 As String = "1.3.6.1.4.1.2136.1.100.2.2.1.19.12"
        Public Const Ent2136_1_100_3_2_1_14_1 As String = "1.3.6.1.4.1.2136.1.100.3.2.1.14.1"
        Public Const Ent18334_1_1_1_5_7_2 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2"
        Public Const Ent18334_1_1_1_5_7_2_2_1_3Second As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.3"
        Public Const Ent18334_1_1_1_5_7_2_2_1_4Second As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.4"
        Public Const Ent18334_1_1_1_5_7_2_2_1_5Third As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.5"
        Public Const Ent18334_1_1_1_5_7_2_2_1_6 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.6"
        Public Const Ent18334_1_1_1_5_7_2_2_1_7 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.7"
        Public Const Ent18334_1_1_1_5_7_2_2_1_8 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.2.1.8"
        Public Const Ent18334_1_1_1_5_7_2_3_1_1 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.1"
        Public Const Ent18334_1_1_1_5_7_2_3_1_2 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.2"
        Public Const Ent18334_1_1_1_5_7_2_3_1_5 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.5"
        Public Const Ent18334_1_1_1_5_7_2_3_1_6 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.6"
        Public Const Ent18334_1_1_1_5_7_2_3_1_7 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.7"
        Public Const Ent18334_1_1_1_5_7_2_3_1_8 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.8"
        Public Const Ent18334_1_1_1_5_7_2_3_1_9 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.9"
        Public Const Ent18334_1_1_1_5_7_2_3_1_10 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.10"
        Public Const Ent18334_1_1_1_5_7_2_3_1_11 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.11"
        Public Const Ent18334_1_1_1_5_7_2_3_1_12 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.12"
        Public Const Ent18334_1_1_1_5_7_2_3_1_13 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.13"
        Public Const Ent18334_1_1_1_5_7_2_3_1_14 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.14"
        Public Const Ent18334_1_1_1_5_7_2_3_1_15 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.15"
        Public Const Ent18334_1_1_1_5_7_2_3_1_16 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.16"
        Public Const Ent18334_1_1_1_5_7_2_3_1_17 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.17"
        Public Const Ent18334_1_1_1_5_7_2_3_1_18 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.18"
        Public Const Ent18334_1_1_1_5_7_2_3_1_19 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.19"
        Public Const Ent18334_1_1_1_5_7_2_3_1_20 As String = "1.3.6.1.4.1.18334.1.1.1.5.7.2.3.1.20"
        Public Const Ent18334_1_1_1_5_5_1_1_2 As String = "1.3.6.1.4.1.18334.1.1.1.5.5.1.1.2"
        Public Const Ent18334_1_1_1_5_5_1_1_3 As String = "1.3.6.1.4.1.18334.1.1.1.5.5.1.1.3"
        Public Const Ent18334_1_1_2_1_5_2_1_1_4 As String = "1.3.6.1.4.1.18334.1.1.2.1.5.2.1.1.4"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.1347; for example, Oid43_18_3_1_2_1 is that prefix
    ''' plus .43.18.3.1.2.1. Branches 40, 42, 43, 45 and 46 appear, and the last member,
    ''' Ent1536_1_3_5_4_2_0, lies under arc 1536 instead.
    ''' </summary>
    Public Class Enterprise1347Oids

        Public Const Oid43_5_1_1_1 As String = "1.3.6.1.4.1.1347.43.5.1.1.1"
        Public Const Oid43_5_1_1_28_1 As String = "1.3.6.1.4.1.1347.43.5.1.1.28.1"
        Public Const Oid43_5_1_1_29_1 As String = "1.3.6.1.4.1.1347.43.5.1.1.29.1"
        ''' <summary>
        ''' Oid42_2_1_1_1_2_1 and Oid42_2_1_1_1_6_1, declared further down, are each the parent of
        ''' the member here that has one more .1. That later block covers arcs 2 and 6 to 12 of
        ''' 42.2.1.1.1, each followed by a single .1.
        ''' </summary>
        Public Const Oid42_2_1_1_1_2_1_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.2.1.1"
        Public Const Oid42_2_1_1_1_6_1_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.6.1.1"
        ''' <summary>
        ''' Oid42_3_1 is a prefix of these four. The 42.3.1.3.1.1 members take last arcs 2 to 4, and
        ''' the 42.3.1.4.1.1 member takes 1.
        ''' </summary>
        Public Const Oid42_3_1_3_1_1_2 As String = "1.3.6.1.4.1.1347.42.3.1.3.1.1.2"
        Public Const Oid42_3_1_3_1_1_3 As String = "1.3.6.1.4.1.1347.42.3.1.3.1.1.3"
        Public Const Oid42_3_1_3_1_1_4 As String = "1.3.6.1.4.1.1347.42.3.1.3.1.1.4"
        Public Const Oid42_3_1_4_1_1_1 As String = "1.3.6.1.4.1.1347.42.3.1.4.1.1.1"
        Public Const Oid43_5_4_1_5_1_1 As String = "1.3.6.1.4.1.1347.43.5.4.1.5.1.1"
        Public Const Oid43_5_4_1_5_1_2 As String = "1.3.6.1.4.1.1347.43.5.4.1.5.1.2"
        Public Const Oid42_5_1_1_16_1 As String = "1.3.6.1.4.1.1347.42.5.1.1.16.1"
        Public Const Oid46_5_1_1_7_3 As String = "1.3.6.1.4.1.1347.46.5.1.1.7.3"
        Public Const Oid45_8_1_1_13_4 As String = "1.3.6.1.4.1.1347.45.8.1.1.13.4"
        Public Const Oid40_10_1_1_5_1 As String = "1.3.6.1.4.1.1347.40.10.1.1.5.1"
        Public Const Oid42_2_1_1_1_2_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.2.1"
        Public Const Oid42_2_1_1_1_6_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.6.1"
        Public Const Oid42_2_1_1_1_7_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.7.1"
        Public Const Oid42_2_1_1_1_8_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.8.1"
        Public Const Oid42_2_1_1_1_9_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.9.1"
        Public Const Oid42_2_1_1_1_10_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.10.1"
        Public Const Oid42_2_1_1_1_11_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.11.1"
        Public Const Oid42_2_1_1_1_12_1 As String = "1.3.6.1.4.1.1347.42.2.1.1.1.12.1"
        Public Const Oid42_2_2_1_1_2_1 As String = "1.3.6.1.4.1.1347.42.2.2.1.1.2.1"
        Public Const Oid42_2_2_1_1_3_1 As String = "1.3.6.1.4.1.1347.42.2.2.1.1.3.1"
        Public Const Oid42_3_1 As String = "1.3.6.1.4.1.1347.42.3.1"
        Public Const Oid43_5_1_1_11_1 As String = "1.3.6.1.4.1.1347.43.5.1.1.11.1"
        Public Const Oid43_18_3_1_2_1 As String = "1.3.6.1.4.1.1347.43.18.3.1.2.1"
        Public Const Oid43_18_3_1_3_1 As String = "1.3.6.1.4.1.1347.43.18.3.1.3.1"
        Public Const Oid43_18_3_1_4_1 As String = "1.3.6.1.4.1.1347.43.18.3.1.4.1"
        Public Const Oid43_18_4_1_2_1 As String = "1.3.6.1.4.1.1347.43.18.4.1.2.1"
        Public Const Oid43_18_4_1_3_1 As String = "1.3.6.1.4.1.1347.43.18.4.1.3.1"
        ''' <summary>
        ''' Oid42_5_4_1 is the parent of Oid42_5_4_1_2 and Oid42_5_4_1_5. Oid42_2_4 is a short path
        ''' with nothing below it in this class.
        ''' </summary>
        Public Const Oid42_5_4_1 As String = "1.3.6.1.4.1.1347.42.5.4.1"
        Public Const Oid43_10_1_1_12_1_1 As String = "1.3.6.1.4.1.1347.43.10.1.1.12.1.1"
        Public Const Oid42_5_4_1_2 As String = "1.3.6.1.4.1.1347.42.5.4.1.2"
        Public Const Oid42_5_4_1_5 As String = "1.3.6.1.4.1.1347.42.5.4.1.5"
        Public Const Oid42_5_1_1_35_1 As String = "1.3.6.1.4.1.1347.42.5.1.1.35.1"
        Public Const Oid42_2_4 As String = "1.3.6.1.4.1.1347.42.2.4"
        Public Const Ent1536_1_3_5_4_2_0 As String = "1.3.6.1.4.1.1536.1.3.5.4.2.0"

    End Class

    ''' <summary>
    ''' Oid names spell the arcs after 1.3.6.1.4.1.2385.1.1. A Counter name spells two arcs of a
    ''' longer path: CounterA_B is Oid19_2_1_3 &amp; ".A.4.B". For example, Counter7_53 is
    ''' 1.3.6.1.4.1.2385.1.1.19.2.1.3 followed by .7.4.53. The Ent members lie under arcs 2001 and
    ''' 367; three of the 367 ones equal members of Enterprise367Oids, and
    ''' Ent2001_1_1_1_1_11_1_10_45_0 equals Enterprise2001Oids.Oid1_1_1_11_1_10_45_0.
    ''' </summary>
    Public Class Enterprise2385Oids

        Public Const Ent2001_1_1_1_1_1_3530_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3530.0"
        Public Const Ent2001_1_1_1_1_11_1_10_45_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.45.0"
        Public Const Oid19_2_1_4 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.4"
        Public Const Oid19_2_1_3 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3"
        Public Const Ent367_3_2_1_2_19_5_1_9_1 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.1"
        Public Const Ent367_3_2_1_2_19_5_1_9_3 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.3"
        Public Const Ent367_3_2_1_2_19_5_1_9_2 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.2"
        Public Const Ent367_3_2_1_2_19_5_1_9_6 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.6"
        Public Const Ent367_3_2_1_2_19_5_1_9_5 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.5"
        Public Const Ent367_3_2_1_2_19_5_1_9_11 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.11"
        Public Const Ent367_3_2_1_2_19_5_1_9_9 As String = "1.3.6.1.4.1.367.3.2.1.2.19.5.1.9.9"
        ''' <summary>
        ''' Across the Counter members, A takes 1 or any value from 4 to 16, and B takes 50, 51, 53,
        ''' 54, 60, 61, 63, 64, 70, 75 or 80. Not every A and B pair exists, so check for a specific
        ''' pair before assuming it is declared.
        ''' </summary>
        Public Const Counter1_61 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.61"
        Public Const Counter1_63 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.63"
        Public Const Counter4_61 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.61"
        Public Const Counter4_63 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.63"
        Public Const Counter4_64 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.64"
        Public Const Counter4_80 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.80"
        Public Const Counter13_61 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.13.4.61"
        Public Const Counter1_75 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.75"
        Public Const Counter1_60 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.1.4.60"
        Public Const Counter4_60 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.4.4.60"
        Public Const Counter7_60 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.60"
        Public Const Counter5_60 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.60"
        Public Const Counter5_61 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.61"
        Public Const Counter5_63 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.63"
        Public Const Counter5_64 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.64"
        Public Const Counter6_70 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.70"
        ''' <summary>
        ''' From Counter8_50 on, most A values appear with B of 50, 51, 53 and 54 as a block of
        ''' four; A of 15 and 9 have only 51 and 53.
        ''' </summary>
        Public Const Counter8_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.50"
        Public Const Counter8_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.51"
        Public Const Counter8_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.53"
        Public Const Counter8_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.8.4.54"
        Public Const Counter5_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.50"
        Public Const Counter5_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.51"
        Public Const Counter5_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.53"
        Public Const Counter5_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.5.4.54"
        Public Const Counter15_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.15.4.51"
        Public Const Counter15_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.15.4.53"
        Public Const Counter9_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.9.4.51"
        Public Const Counter9_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.9.4.53"
        Public Const Counter6_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.50"
        Public Const Counter6_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.51"
        Public Const Counter6_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.53"
        Public Const Counter6_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.6.4.54"
        Public Const Counter12_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.50"
        Public Const Counter12_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.51"
        Public Const Counter12_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.53"
        Public Const Counter12_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.12.4.54"
        Public Const Counter7_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.50"
        Public Const Counter7_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.51"
        Public Const Counter7_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.53"
        Public Const Counter7_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.7.4.54"
        Public Const Counter11_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.50"
        Public Const Counter11_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.51"
        Public Const Counter11_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.53"
        Public Const Counter11_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.11.4.54"
        Public Const Counter10_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.50"
        Public Const Counter10_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.51"
        Public Const Counter10_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.53"
        Public Const Counter10_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.10.4.54"
        Public Const Counter16_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.50"
        Public Const Counter16_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.51"
        Public Const Counter16_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.53"
        Public Const Counter16_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.16.4.54"
        Public Const Counter14_50 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.50"
        Public Const Counter14_51 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.51"
        Public Const Counter14_53 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.53"
        Public Const Counter14_54 As String = "1.3.6.1.4.1.2385.1.1.19.2.1.3.14.4.54"

    End Class

    Public Class Enterprise1552Oids

        Public Const Oid21_3_1_1_1_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.1.0"
        Public Const Oid21_3_1_1_1_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.2.0"
        Public Const Oid21_3_1_1_1_3_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.3.0"
        Public Const Oid21_3_1_1_1_4_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.4.0"
        Public Const Oid21_3_1_1_2_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.2.1.0"
        Public Const Oid21_3_1_1_2_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.2.2.0"
        Public Const Oid21_3_1_1_2_3_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.2.3.0"
        Public Const Oid21_3_1_1_2_4_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.2.4.0"
        Public Const Oid21_3_1_2_1_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.2.1.1.0"
        Public Const Oid21_3_1_2_1_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.2.1.2.0"
        Public Const Oid21_3_1_2_1_3_0 As String = "1.3.6.1.4.1.1552.21.3.1.2.1.3.0"
        Public Const Oid21_3_1_2_1_4_0 As String = "1.3.6.1.4.1.1552.21.3.1.2.1.4.0"
        Public Const Oid21_3_1_3_1_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.3.1.1.0"
        Public Const Oid21_3_1_3_1_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.3.1.2.0"
        Public Const Oid21_3_1_3_2_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.3.2.1.0"
        Public Const Oid21_3_1_3_2_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.3.2.2.0"
        Public Const Oid21_3_1_5_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.5.1.0"
        Public Const Oid21_3_1_6_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.6.1.0"
        Public Const Oid21_3_1_6_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.6.2.0"
        Public Const Oid21_3_1_6_3_0 As String = "1.3.6.1.4.1.1552.21.3.1.6.3.0"
        Public Const Oid21_3_1_6_4_0 As String = "1.3.6.1.4.1.1552.21.3.1.6.4.0"
        Public Const Oid21_3_1_6_5_0 As String = "1.3.6.1.4.1.1552.21.3.1.6.5.0"
        Public Const Oid21_3_1_6_6_0 As String = "1.3.6.1.4.1.1552.21.3.1.6.6.0"
        ''' <summary>
        ''' Ten consecutive scalar instances, arcs 4 to 13 under 116.4.
        ''' </summary>
        Public Const Oid116_4_4_0 As String = "1.3.6.1.4.1.1552.116.4.4.0"
        Public Const Oid116_4_5_0 As String = "1.3.6.1.4.1.1552.116.4.5.0"
        Public Const Oid116_4_6_0 As String = "1.3.6.1.4.1.1552.116.4.6.0"
        Public Const Oid116_4_7_0 As String = "1.3.6.1.4.1.1552.116.4.7.0"
        Public Const Oid116_4_8_0 As String = "1.3.6.1.4.1.1552.116.4.8.0"
        Public Const Oid116_4_9_0 As String = "1.3.6.1.4.1.1552.116.4.9.0"
        Public Const Oid116_4_10_0 As String = "1.3.6.1.4.1.1552.116.4.10.0"
        Public Const Oid116_4_11_0 As String = "1.3.6.1.4.1.1552.116.4.11.0"
        Public Const Oid116_4_12_0 As String = "1.3.6.1.4.1.1552.116.4.12.0"
        Public Const Oid116_4_13_0 As String = "1.3.6.1.4.1.1552.116.4.13.0"
        ''' <summary>
        ''' Arcs 101, 102 and 103 after 21.4.1.3.1.4, declared in the order 101, 103, 102.
        ''' </summary>
        Public Const Oid21_4_1_3_1_4_101 As String = "1.3.6.1.4.1.1552.21.4.1.3.1.4.101"
        Public Const Oid21_4_1_3_1_4_103 As String = "1.3.6.1.4.1.1552.21.4.1.3.1.4.103"
        Public Const Oid21_4_1_3_1_4_102 As String = "1.3.6.1.4.1.1552.21.4.1.3.1.4.102"

        ''' <summary>
        ''' Nested inside Enterprise1552Oids and reached as
        ''' SnmpOids.Enterprise1552Oids.Enterprise1552ExtraOids. Each of its five members has the
        ''' same name and value as a member of the enclosing class. Inside this class an unqualified
        ''' name resolves to the inner constant, which shadows the outer one of the same name.
        ''' </summary>
        Public Class Enterprise1552ExtraOids

            Public Const Oid21_3_1_1_1_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.1.0"
            Public Const Oid21_3_1_1_1_2_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.2.0"
            Public Const Oid21_3_1_1_1_3_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.3.0"
            Public Const Oid21_3_1_1_1_4_0 As String = "1.3.6.1.4.1.1552.21.3.1.1.1.4.0"
            Public Const Oid21_3_1_5_1_0 As String = "1.3.6.1.4.1.1552.21.3.1.5.1.0"

        End Class

    End Class

    ''' <summary>
    ''' Oid names spell the arcs after 1.3.6.1.4.1.253.8.53. Ent236_11_5_1_1_1_4_0 lies under arc
    ''' 236 and is also declared in Enterprise253ExtraOids. Most members sit under Oid13_2_1_6 and
    ''' carry three more arcs, as in 13.2.1.6.1.20.34; the first of those three takes 1, 9, 10 or
    ''' 101 in this class.
    ''' </summary>
    Public Class Enterprise253Oids

        Public Const Oid3_2_1_2_1 As String = "1.3.6.1.4.1.253.8.53.3.2.1.2.1"
        Public Const Oid3_2_1_3_1 As String = "1.3.6.1.4.1.253.8.53.3.2.1.3.1"
        Public Const Ent236_11_5_1_1_1_4_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.4.0"
        Public Const Oid13_2_1_6_1_20_1 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.1"
        Public Const Oid13_2_1_6_1_20_7 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.7"
        Public Const Oid13_2_1_6_1_20_29 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.29"
        Public Const Oid13_2_1_6_9_20_3 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.9.20.3"
        Public Const Oid13_2_1_6_9_20_25 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.9.20.25"
        Public Const Oid13_2_1_6_10_20_14 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.10.20.14"
        ''' <summary>
        ''' Oid13_2_1_6_1_20_1Second, Oid13_2_1_6_1_20_29Second, Oid13_2_1_6Second and
        ''' Oid13_2_1_8Second repeat values declared earlier in this class. Oid13_2_1_6 and
        ''' Oid13_2_1_8 are siblings, and only the former is a prefix of other members.
        ''' </summary>
        Public Const Oid13_2_1_6_1_20_1Second As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.1"
        Public Const Oid13_2_1_6_1_20_34 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.34"
        Public Const Oid13_2_1_6_1_20_29Second As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.29"
        Public Const Oid13_2_1_8 As String = "1.3.6.1.4.1.253.8.53.13.2.1.8"
        Public Const Oid13_2_1_6 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6"
        ''' <summary>
        ''' Four members under 13.2.1.6.1.250 with last arcs 5001 to 5004; the middle arc 250
        ''' differs from the 20 used by the other members under 13.2.1.6.
        ''' </summary>
        Public Const Oid13_2_1_6_1_250_5001 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.250.5001"
        Public Const Oid13_2_1_6_1_250_5002 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.250.5002"
        Public Const Oid13_2_1_6_1_250_5003 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.250.5003"
        Public Const Oid13_2_1_6_1_250_5004 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.250.5004"
        Public Const Oid13_2_1_6_101_20_4 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.101.20.4"
        Public Const Oid13_2_1_6_101_20_2 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.101.20.2"
        Public Const Oid13_2_1_6_101_20_1 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.101.20.1"
        Public Const Oid13_2_1_6Second As String = "1.3.6.1.4.1.253.8.53.13.2.1.6"
        Public Const Oid13_2_1_8Second As String = "1.3.6.1.4.1.253.8.53.13.2.1.8"

    End Class

    ''' <summary>
    ''' Oid names spell the arcs after 1.3.6.1.4.1.641. The eight Ent253 members are, value for
    ''' value, the eight 253-arc members of Enterprise253ExtraOids, so a change to one of those
    ''' values must be made in both classes to keep them equal. Ent22163_3_1_1_2_3_7_0 lies under
    ''' arc 22163.
    ''' </summary>
    Public Class Enterprise641Oids

        Public Const Oid2_1_2_1_6_1 As String = "1.3.6.1.4.1.641.2.1.2.1.6.1"
        Public Const Oid1_1_1_0 As String = "1.3.6.1.4.1.641.1.1.1.0"
        Public Const Oid2_1_2_1_4_1 As String = "1.3.6.1.4.1.641.2.1.2.1.4.1"
        ''' <summary>
        ''' Oid2_1_5, the last member of the class, is the parent of these six scalar instances,
        ''' which take arcs 1 to 6 before the .0.
        ''' </summary>
        Public Const Oid2_1_5_1_0 As String = "1.3.6.1.4.1.641.2.1.5.1.0"
        Public Const Oid2_1_5_2_0 As String = "1.3.6.1.4.1.641.2.1.5.2.0"
        Public Const Oid2_1_5_3_0 As String = "1.3.6.1.4.1.641.2.1.5.3.0"
        Public Const Oid2_1_5_4_0 As String = "1.3.6.1.4.1.641.2.1.5.4.0"
        Public Const Oid2_1_5_5_0 As String = "1.3.6.1.4.1.641.2.1.5.5.0"
        Public Const Oid2_1_5_6_0 As String = "1.3.6.1.4.1.641.2.1.5.6.0"
        Public Const Oid2_1_6_1_2_1 As String = "1.3.6.1.4.1.641.2.1.6.1.2.1"
        Public Const Oid2_1_6_1_2_2 As String = "1.3.6.1.4.1.641.2.1.6.1.2.2"
        Public Const Ent253_8_53_13_2_1_6_1_20_1 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.1"
        Public Const Ent253_8_53_13_2_1_6_1_20_34 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.34"
        Public Const Ent253_8_53_13_2_1_6_1_20_33 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.33"
        Public Const Ent253_8_53_13_2_1_6_1_20_7 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.7"
        Public Const Ent253_8_53_13_2_1_6_1_20_29 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.29"
        Public Const Ent253_8_53_13_2_1_6_103_20_3 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.103.20.3"
        Public Const Ent253_8_53_13_2_1_6_103_20_25 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.103.20.25"
        Public Const Ent253_8_53_13_2_1_6_1_20_71 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.71"
        Public Const Ent22163_3_1_1_2_3_7_0 As String = "1.3.6.1.4.1.22163.3.1.1.2.3.7.0"
        Public Const Oid6_2_3_1_5_1 As String = "1.3.6.1.4.1.641.6.2.3.1.5.1"
        Public Const Oid6_4_2_1_1_2_1 As String = "1.3.6.1.4.1.641.6.4.2.1.1.2.1"
        Public Const Oid6_4_2_1_1_3_1 As String = "1.3.6.1.4.1.641.6.4.2.1.1.3.1"
        Public Const Oid6_4_2_1_1_4_1 As String = "1.3.6.1.4.1.641.6.4.2.1.1.4.1"
        Public Const Oid6_4_2_2_1_2 As String = "1.3.6.1.4.1.641.6.4.2.2.1.2"
        Public Const Oid6_4_2_2_1_3 As String = "1.3.6.1.4.1.641.6.4.2.2.1.3"
        Public Const Oid6_4_2_2_1_6 As String = "1.3.6.1.4.1.641.6.4.2.2.1.6"
        Public Const Oid6_4_2_2_1_7 As String = "1.3.6.1.4.1.641.6.4.2.2.1.7"
        Public Const Oid6_4_2_3_1_2 As String = "1.3.6.1.4.1.641.6.4.2.3.1.2"
        Public Const Oid6_4_2_3_1_3 As String = "1.3.6.1.4.1.641.6.4.2.3.1.3"
        Public Const Oid6_4_2_3_1_5 As String = "1.3.6.1.4.1.641.6.4.2.3.1.5"
        Public Const Oid6_4_3_1_1_2 As String = "1.3.6.1.4.1.641.6.4.3.1.1.2"
        Public Const Oid6_4_3_1_1_3 As String = "1.3.6.1.4.1.641.6.4.3.1.1.3"
        Public Const Oid6_4_3_1_1_4 As String = "1.3.6.1.4.1.641.6.4.3.1.1.4"
        Public Const Oid6_4_3_1_1_5 As String = "1.3.6.1.4.1.641.6.4.3.1.1.5"
        Public Const Oid6_3_3_1_6_1 As String = "1.3.6.1.4.1.641.6.3.3.1.6.1"
        Public Const Oid6_3_3_1_7_1 As String = "1.3.6.1.4.1.641.6.3.3.1.7.1"
        ''' <summary>
        ''' The 6.4.4.1.1 members take last arcs 5, 6, 7, 10, 12, 14, 16 and 19; declaration order
        ''' puts 16 before 14.
        ''' </summary>
        Public Const Oid6_4_4_1_1_5 As String = "1.3.6.1.4.1.641.6.4.4.1.1.5"
        Public Const Oid6_4_4_1_1_6 As String = "1.3.6.1.4.1.641.6.4.4.1.1.6"
        Public Const Oid6_4_4_1_1_7 As String = "1.3.6.1.4.1.641.6.4.4.1.1.7"
        Public Const Oid6_4_4_1_1_10 As String = "1.3.6.1.4.1.641.6.4.4.1.1.10"
        Public Const Oid6_4_4_1_1_12 As String = "1.3.6.1.4.1.641.6.4.4.1.1.12"
        Public Const Oid6_4_4_1_1_16 As String = "1.3.6.1.4.1.641.6.4.4.1.1.16"
        Public Const Oid6_4_4_1_1_14 As String = "1.3.6.1.4.1.641.6.4.4.1.1.14"
        Public Const Oid6_4_4_1_1_19 As String = "1.3.6.1.4.1.641.6.4.4.1.1.19"
        Public Const Oid6_5_1_1_1 As String = "1.3.6.1.4.1.641.6.5.1.1.1"
        Public Const Oid6_5_1_1_2 As String = "1.3.6.1.4.1.641.6.5.1.1.2"
        Public Const Oid6_5_1_1_3 As String = "1.3.6.1.4.1.641.6.5.1.1.3"
        Public Const Oid6_5_1_1_4 As String = "1.3.6.1.4.1.641.6.5.1.1.4"
        Public Const Oid6_5_1_1_5 As String = "1.3.6.1.4.1.641.6.5.1.1.5"
        Public Const Oid6_5_1_1_6 As String = "1.3.6.1.4.1.641.6.5.1.1.6"
        Public Const Oid6_5_1_1_7 As String = "1.3.6.1.4.1.641.6.5.1.1.7"
        Public Const Oid6_5_1_1_8 As String = "1.3.6.1.4.1.641.6.5.1.1.8"
        Public Const Oid6_2_3_1_7_1 As String = "1.3.6.1.4.1.641.6.2.3.1.7.1"
        Public Const Oid2_1_5 As String = "1.3.6.1.4.1.641.2.1.5"

    End Class

    ''' <summary>
    ''' Holds one scalar instance under 1.3.6.1.4.1.915.
    ''' </summary>
    Public Class Enterprise915Oids

        Public Const Oid3_1_2_2_1_0 As String = "1.3.6.1.4.1.915.3.1.2.2.1.0"

    End Class

    ''' <summary>
    ''' Oid names spell the arcs after 1.3.6.1.4.1.258. The two Ent253 members equal
    ''' Enterprise253Oids.Oid13_2_1_6_101_20_2 and Oid13_2_1_6_101_20_1.
    ''' </summary>
    Public Class Enterprise258Oids

        ''' <summary>
        ''' Oid405_1_1_1_5_0 is the only scalar instance here. The 402.1.4.2.1.7 pair differs in its
        ''' last arc, 1 or 2, and the 405.1.6.2.1.1 pair in the arc before the final .1.
        ''' </summary>
        Public Const Oid405_1_1_1_5_0 As String = "1.3.6.1.4.1.258.405.1.1.1.5.0"
        Public Const Oid402_1_4_2_1_7_1 As String = "1.3.6.1.4.1.258.402.1.4.2.1.7.1"
        Public Const Oid402_1_4_2_1_7_2 As String = "1.3.6.1.4.1.258.402.1.4.2.1.7.2"
        Public Const Oid405_1_6_2_1_1_2_1 As String = "1.3.6.1.4.1.258.405.1.6.2.1.1.2.1"
        Public Const Oid405_1_6_2_1_1_1_1 As String = "1.3.6.1.4.1.258.405.1.6.2.1.1.1.1"
        Public Const Ent253_8_53_13_2_1_6_101_20_2 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.101.20.2"
        Public Const Ent253_8_53_13_2_1_6_101_20_1 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.101.20.1"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5, so Oid10_0 is that prefix plus
    ''' .10.0. Below the enterprise arc, the path 2.3.9.4.2.1 is the same one that follows arc 11
    ''' for the plain Oid members of Enterprise11Oids, although the two classes share no values.
    ''' </summary>
    Public Class Enterprise2435Oids

        Public Const Oid1_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.1.0"
        Public Const Oid52_21_1_2 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.52.21.1.2"
        Public Const Oid52_21_1_3 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.52.21.1.3"
        Public Const Oid54_2_2_1_2 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.54.2.2.1.2"
        Public Const Oid54_2_2_1_3 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.54.2.2.1.3"
        Public Const Oid10_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.10.0"
        Public Const Oid11_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.11.0"
        Public Const Oid8_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.8.0"
        Public Const Oid20_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.20.0"
        Public Const Oid21_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.21.0"
        Public Const Oid6_0 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.6.0"
        Public Const Oid52_1_1_2 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.52.1.1.2"
        Public Const Oid52_1_1_3 As String = "1.3.6.1.4.1.2435.2.3.9.4.2.1.5.5.52.1.1.3"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.1602.1; for example, Oid11_1_4_1_2 is that prefix
    ''' plus .11.1.4.1.2. Ent2699_1_2_1_2_1_1_2_1 lies under arc 2699 and holds the same string as
    ''' EnterpriseProduct2699Oids.ProductOid2699.
    ''' </summary>
    Public Class Enterprise1602Oids

        Public Const Oid2_1_4_0 As String = "1.3.6.1.4.1.1602.1.2.1.4.0"
        Public Const Oid11_1_3_1_2 As String = "1.3.6.1.4.1.1602.1.11.1.3.1.2"
        Public Const Oid11_1_3_1_4 As String = "1.3.6.1.4.1.1602.1.11.1.3.1.4"
        Public Const Oid11_1_4_1_2 As String = "1.3.6.1.4.1.1602.1.11.1.4.1.2"
        Public Const Oid11_1_4_1_4 As String = "1.3.6.1.4.1.1602.1.11.1.4.1.4"
        Public Const Oid1_1_2_0 As String = "1.3.6.1.4.1.1602.1.1.1.2.0"
        Public Const Oid1_1_4_0 As String = "1.3.6.1.4.1.1602.1.1.1.4.0"
        Public Const Ent2699_1_2_1_2_1_1_2_1 As String = "1.3.6.1.4.1.2699.1.2.1.2.1.1.2.1"
        Public Const Oid3_3_51_1_1_1_1_1 As String = "1.3.6.1.4.1.1602.1.3.3.51.1.1.1.1.1"
        Public Const Oid11_2_1_1_2 As String = "1.3.6.1.4.1.1602.1.11.2.1.1.2"
        Public Const Oid11_2_1_1_3 As String = "1.3.6.1.4.1.1602.1.11.2.1.1.3"

    End Class

    Public Class Enterprise253ExtraOids

        Public Const Oid13_2_1_6_1_20_1 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.1"
        Public Const Oid13_2_1_6_1_20_34 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.34"
        Public Const Oid13_2_1_6_1_20_33 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.33"
        Public Const Oid13_2_1_6_1_20_7 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.7"
        Public Const Oid13_2_1_6_1_20_29 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.29"
        Public Const Oid13_2_1_6_103_20_3 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.103.20.3"
        Public Const Oid13_2_1_6_103_20_25 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.103.20.25"
        Public Const Oid13_2_1_6_1_20_71 As String = "1.3.6.1.4.1.253.8.53.13.2.1.6.1.20.71"
        Public Const Ent236_11_5_1_1_1_4_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.4.0"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.4322. Oid4_1_1_1 to Oid4_1_4_1 differ only in their
    ''' third arc, 1 to 4, and Oid2_3_3_14 to Oid2_3_6_14 differ only in their third arc, 3 to 6.
    ''' </summary>
    Public Class Enterprise4322Oids

        Public Const Oid2_1_1_0 As String = "1.3.6.1.4.1.4322.2.1.1.0"
        Public Const Oid4_1_1_1 As String = "1.3.6.1.4.1.4322.4.1.1.1"
        Public Const Oid4_1_2_1 As String = "1.3.6.1.4.1.4322.4.1.2.1"
        Public Const Oid4_1_3_1 As String = "1.3.6.1.4.1.4322.4.1.3.1"
        Public Const Oid4_1_4_1 As String = "1.3.6.1.4.1.4322.4.1.4.1"
        Public Const Oid5_1 As String = "1.3.6.1.4.1.4322.5.1"
        Public Const Oid2_3_3_14 As String = "1.3.6.1.4.1.4322.2.3.3.14"
        Public Const Oid2_3_4_14 As String = "1.3.6.1.4.1.4322.2.3.4.14"
        Public Const Oid2_3_5_14 As String = "1.3.6.1.4.1.4322.2.3.5.14"
        Public Const Oid2_3_6_14 As String = "1.3.6.1.4.1.4322.2.3.6.14"

    End Class

    ''' <summary>
    ''' Oid names spell the arcs after 1.3.6.1.4.1.236.11.5, so Oid1_1_1_14_0 is that prefix plus
    ''' .1.1.1.14.0. HrSwInstalledName is the one member outside the enterprise arc: it lies under
    ''' mib-2 at 25.6.3.1.2 and has no counterpart in StandardMibOids. Oid1_3_7_9_0 and
    ''' Oid1_3_7_9_0Second hold the same string.
    ''' </summary>
    Public Class Enterprise236Oids

        ''' <summary>
        ''' The 11.53.11.2.1 members take arcs 2 to 7, each followed by .1. The 11.53.61.5.2.1 pair
        ''' at the end of the class takes last arcs 1 and 20.
        ''' </summary>
        Public Const Oid11_53_11_2_1_2_1 As String = "1.3.6.1.4.1.236.11.5.11.53.11.2.1.2.1"
        Public Const Oid11_53_11_2_1_3_1 As String = "1.3.6.1.4.1.236.11.5.11.53.11.2.1.3.1"
        Public Const Oid11_53_11_2_1_4_1 As String = "1.3.6.1.4.1.236.11.5.11.53.11.2.1.4.1"
        Public Const Oid11_53_11_2_1_5_1 As String = "1.3.6.1.4.1.236.11.5.11.53.11.2.1.5.1"
        Public Const Oid11_53_11_2_1_6_1 As String = "1.3.6.1.4.1.236.11.5.11.53.11.2.1.6.1"
        Public Const Oid11_53_11_2_1_7_1 As String = "1.3.6.1.4.1.236.11.5.11.53.11.2.1.7.1"
        ''' <summary>
        ''' The 1.1.1.n.0 scalars cover n of 2, 5, 7 and 11 to 25. The value for n of 4 is declared
        ''' not here but in Enterprise253Oids and Enterprise253ExtraOids as Ent236_11_5_1_1_1_4_0.
        ''' </summary>
        Public Const Oid1_1_1_2_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.2.0"
        Public Const Oid1_1_1_11_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.11.0"
        Public Const Oid1_1_1_12_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.12.0"
        Public Const Oid1_1_1_13_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.13.0"
        Public Const Oid1_1_1_14_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.14.0"
        Public Const Oid1_1_1_15_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.15.0"
        Public Const Oid1_1_1_16_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.16.0"
        Public Const Oid1_1_1_17_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.17.0"
        Public Const Oid1_1_1_18_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.18.0"
        Public Const Oid1_1_1_19_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.19.0"
        Public Const Oid1_1_1_20_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.20.0"
        Public Const Oid1_1_1_21_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.21.0"
        Public Const Oid1_1_1_22_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.22.0"
        Public Const Oid1_1_1_24_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.24.0"
        Public Const Oid1_1_1_5_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.5.0"
        Public Const Oid1_1_1_7_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.7.0"
        Public Const Oid1_1_1_23_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.23.0"
        Public Const Oid1_1_1_25_0 As String = "1.3.6.1.4.1.236.11.5.1.1.1.25.0"
        ''' <summary>
        ''' The 1.1.9.n.0 scalars take n of 2 and 5 to 10. Oid1_1_9_1, declared further down, holds
        ''' the sibling for n of 1 without a trailing .0.
        ''' </summary>
        Public Const Oid1_1_9_2_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.2.0"
        Public Const Oid1_1_9_5_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.5.0"
        Public Const Oid1_1_9_6_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.6.0"
        Public Const Oid1_1_9_7_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.7.0"
        Public Const Oid1_1_9_8_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.8.0"
        Public Const Oid1_1_9_9_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.9.0"
        Public Const Oid1_1_9_10_0 As String = "1.3.6.1.4.1.236.11.5.1.1.9.10.0"
        ''' <summary>
        ''' Under 1.3.7, arcs 1 to 5 and 9 end in .0, while Oid1_3_7_6 and Oid1_3_7_7 further down
        ''' end at the arc itself.
        ''' </summary>
        Public Const Oid1_3_7_1_0 As String = "1.3.6.1.4.1.236.11.5.1.3.7.1.0"
        Public Const Oid1_3_7_2_0 As String = "1.3.6.1.4.1.236.11.5.1.3.7.2.0"
        Public Const Oid1_3_7_3_0 As String = "1.3.6.1.4.1.236.11.5.1.3.7.3.0"
        Public Const Oid1_3_7_4_0 As String = "1.3.6.1.4.1.236.11.5.1.3.7.4.0"
        Public Const Oid1_3_7_5_0 As String = "1.3.6.1.4.1.236.11.5.1.3.7.5.0"
        Public Const Oid1_3_7_9_0 As String = "1.3.6.1.4.1.236.11.5.1.3.7.9.0"
        Public Const Oid1_3_7_9_0Second As String = "1.3.6.1.4.1.236.11.5.1.3.7.9.0"
        ''' <summary>
        ''' The odd arcs 23 to 35 under 1.1.3; none ends in .0.
        ''' </summary>
        Public Const Oid1_1_3_23 As String = "1.3.6.1.4.1.236.11.5.1.1.3.23"
        Public Const Oid1_1_3_25 As String = "1.3.6.1.4.1.236.11.5.1.1.3.25"
        Public Const Oid1_1_3_27 As String = "1.3.6.1.4.1.236.11.5.1.1.3.27"
        Public Const Oid1_1_3_29 As String = "1.3.6.1.4.1.236.11.5.1.1.3.29"
        Public Const Oid1_1_3_31 As String = "1.3.6.1.4.1.236.11.5.1.1.3.31"
        Public Const Oid1_1_3_33 As String = "1.3.6.1.4.1.236.11.5.1.1.3.33"
        Public Const Oid1_1_3_35 As String = "1.3.6.1.4.1.236.11.5.1.1.3.35"
        Public Const Oid1_3_7_6 As String = "1.3.6.1.4.1.236.11.5.1.3.7.6"
        Public Const Oid1_3_7_7 As String = "1.3.6.1.4.1.236.11.5.1.3.7.7"
        Public Const Oid1_1_9_1 As String = "1.3.6.1.4.1.236.11.5.1.1.9.1"
        Public Const Oid11_53_61_5_2_1_1 As String = "1.3.6.1.4.1.236.11.5.11.53.61.5.2.1.1"
        Public Const Oid11_53_61_5_2_1_20 As String = "1.3.6.1.4.1.236.11.5.11.53.61.5.2.1.20"
        Public Const HrSwInstalledName As String = "1.3.6.1.2.1.25.6.3.1.2"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.2001.1; for example, Oid2_1_1_350_0 is that prefix
    ''' plus .2.1.1.350.0. Oid1_1_1_100 is a prefix of every member whose name starts with
    ''' Oid1_1_1_100_. Oid1_1_1_11_1_10_45_0 is also declared as
    ''' Enterprise2385Oids.Ent2001_1_1_1_1_11_1_10_45_0.
    ''' </summary>
    Public Class Enterprise2001Oids

        Public Const Oid1_1_1_2_10_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.2.10.0"
        ''' <summary>
        ''' The 1.1.1.11.1.10.n members vary mainly in n (45, 130 to 147, 170 and 300 to 321), and
        ''' most end in .0. The n of 170 member ends in .1, and the 40 and 150 members carry extra
        ''' arcs before their ending.
        ''' </summary>
        Public Const Oid1_1_1_11_1_10_170_1 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.170.1"
        ''' <summary>
        ''' The 1.4.2.1.a.b.0 members pair an arc a from 1 to 9 with an arc b of 10, 11, 12 or 20,
        ''' and only some pairs exist. For example, Oid1_4_2_1_5_11_0 has a of 5 and b of 11.
        ''' </summary>
        Public Const Oid1_4_2_1_3_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.3.10.0"
        Public Const Oid1_4_2_1_3_20_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.3.20.0"
        Public Const Oid1_1_1_11_1_10_140_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.140.0"
        Public Const Oid1_1_1_11_1_10_130_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.130.0"
        ''' <summary>
        ''' The 1.1.1.100.t.1.1.c members take t of 1 to 6 or 8 and c of 2, 3, 4, 7 or 11. Some end
        ''' at c, and others add .1.0 after it.
        ''' </summary>
        Public Const Oid1_1_1_100_1_1_1_3_1_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.1.1.1.3.1.0"
        Public Const Oid1_4_2_1_2_20_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.2.20.0"
        Public Const Oid1_4_2_1_4_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.4.10.0"
        Public Const Oid1_4_2_1_4_11_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.4.11.0"
        Public Const Oid1_4_2_1_5_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.5.10.0"
        Public Const Oid1_4_2_1_5_11_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.5.11.0"
        Public Const Oid1_4_2_1_6_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.6.10.0"
        Public Const Oid1_4_2_1_6_11_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.6.11.0"
        Public Const Oid1_4_2_1_7_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.7.10.0"
        Public Const Oid1_4_2_1_7_11_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.7.11.0"
        Public Const Oid1_4_2_1_8_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.8.10.0"
        Public Const Oid1_4_2_1_9_10_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.9.10.0"
        Public Const Oid1_1_1_100_3_1_1_3 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.3.1.1.3"
        Public Const Oid1_1_1_100_4_1_1_3 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.4.1.1.3"
        Public Const Oid1_1_1_100_5_1_1_3_1_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.5.1.1.3.1.0"
        Public Const Oid1_1_1_100_6_1_1_3_1_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.6.1.1.3.1.0"
        Public Const Oid1_1_1_100_4_1_1_4 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.4.1.1.4"
        Public Const Oid1_1_1_100_5_1_1_4_1_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.5.1.1.4.1.0"
        Public Const Oid1_1_1_100_6_1_1_4_1_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.6.1.1.4.1.0"
        Public Const Oid1_1_1_100_2_1_1_7 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.2.1.1.7"
        Public Const Oid1_1_1_100_3_1_1_7 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.3.1.1.7"
        Public Const Oid1_1_1_100_3_1_1_11 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.3.1.1.11"
        Public Const Oid1_1_1_100_4_1_1_7 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.4.1.1.7"
        Public Const Oid1_1_1_100_5_1_1_7 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.5.1.1.7"
        Public Const Oid1_1_1_100_6_1_1_7 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.6.1.1.7"
        Public Const Oid1_1_1_100_8_1_1_7 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.8.1.1.7"
        Public Const Oid1_1_1_11_1_10_300_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.300.0"
        Public Const Oid1_1_1_11_1_10_320_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.320.0"
        Public Const Oid1_1_1_1_3160_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3160.0"
        Public Const Oid1_1_1_1_3170_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3170.0"
        Public Const Oid1_1_1_1_3180_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3180.0"
        Public Const Oid1_1_1_1_3190_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3190.0"
        Public Const Oid1_1_1_1_3200_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3200.0"
        Public Const Oid1_1_1_1_3210_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3210.0"
        Public Const Oid1_1_1_1_3212_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3212.0"
        Public Const Oid1_1_1_1_3214_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3214.0"
        Public Const Oid1_1_1_1_3216_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3216.0"
        Public Const Oid1_1_1_1_3220_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3220.0"
        Public Const Oid1_1_1_1_3230_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.1.3230.0"
        Public Const Oid2_1_1_10_0 As String = "1.3.6.1.4.1.2001.1.2.1.1.10.0"
        Public Const Oid1_1_1_11_1_10_311_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.311.0"
        Public Const Oid1_1_1_11_1_10_321_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.321.0"
        Public Const Oid1_4_2_1_1_11_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.1.11.0"
        Public Const Oid1_4_2_1_1_12_0 As String = "1.3.6.1.4.1.2001.1.1.4.2.1.1.12.0"
        Public Const Oid1_1_1_11_1_10_45_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.45.0"
        Public Const Oid1_1_1_100_3_1_1_2 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.3.1.1.2"
        Public Const Oid1_1_1_100_4_1_1_2 As String = "1.3.6.1.4.1.2001.1.1.1.1.100.4.1.1.2"
        Public Const Oid1_1_1_100 As String = "1.3.6.1.4.1.2001.1.1.1.1.100"
        Public Const Oid1_1_1_11_1_10_40_2_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.40.2.0"
        ''' <summary>
        ''' Four members under 1.1.1.11.1.10.150.1 whose arcs 7 to 10 are each followed by the same
        ''' trailing 102.
        ''' </summary>
        Public Const Oid1_1_1_11_1_10_150_1_7_102 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.150.1.7.102"
        Public Const Oid1_1_1_11_1_10_150_1_8_102 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.150.1.8.102"
        Public Const Oid1_1_1_11_1_10_150_1_9_102 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.150.1.9.102"
        Public Const Oid1_1_1_11_1_10_150_1_10_102 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.150.1.10.102"
        Public Const Oid2_1_1_350_0 As String = "1.3.6.1.4.1.2001.1.2.1.1.350.0"
        Public Const Oid1_1_1_11_1_10_135_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.135.0"
        Public Const Oid1_1_1_11_1_10_137_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.137.0"
        Public Const Oid1_1_1_11_1_10_145_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.145.0"
        Public Const Oid1_1_1_11_1_10_147_0 As String = "1.3.6.1.4.1.2001.1.1.1.1.11.1.10.147.0"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.24807.1.2.2. The 3.4.1 members form a two-by-two
    ''' grid, with a second-to-last arc of 2 or 3 and a last arc of 1 or 2. Oid3_1_0 is the only
    ''' member ending in .0.
    ''' </summary>
    Public Class Enterprise24807Oids

        Public Const Oid3_4_1_2_1 As String = "1.3.6.1.4.1.24807.1.2.2.3.4.1.2.1"
        Public Const Oid3_4_1_3_1 As String = "1.3.6.1.4.1.24807.1.2.2.3.4.1.3.1"
        Public Const Oid3_4_1_2_2 As String = "1.3.6.1.4.1.24807.1.2.2.3.4.1.2.2"
        Public Const Oid3_4_1_3_2 As String = "1.3.6.1.4.1.24807.1.2.2.3.4.1.3.2"
        Public Const Oid1_1_2_1_2_1 As String = "1.3.6.1.4.1.24807.1.2.2.1.1.2.1.2.1"
        Public Const Oid3_1_0 As String = "1.3.6.1.4.1.24807.1.2.2.3.1.0"
        Public Const Oid3_2_1_2 As String = "1.3.6.1.4.1.24807.1.2.2.3.2.1.2"
        Public Const Oid2_2_1 As String = "1.3.6.1.4.1.24807.1.2.2.2.2.1"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.1963 and form two small trees. Oid20_10 is a prefix
    ''' of the other 20.10 members, and Oid25 of Oid25_1, Oid25_2 and Oid25_2_2_1. Oid20_10_15_15 is
    ''' the parent of the two members ending in .5.1 and .10.1, and Oid20_10_20 is the parent of
    ''' Oid20_10_20_15.
    ''' </summary>
    Public Class Enterprise1963Oids

        Public Const Oid20_10 As String = "1.3.6.1.4.1.1963.20.10"
        Public Const Oid20_10_5 As String = "1.3.6.1.4.1.1963.20.10.5"
        Public Const Oid20_10_10_10 As String = "1.3.6.1.4.1.1963.20.10.10.10"
        Public Const Oid20_10_15_15 As String = "1.3.6.1.4.1.1963.20.10.15.15"
        Public Const Oid20_10_15_15_5_1 As String = "1.3.6.1.4.1.1963.20.10.15.15.5.1"
        Public Const Oid20_10_15_15_10_1 As String = "1.3.6.1.4.1.1963.20.10.15.15.10.1"
        Public Const Oid20_10_20 As String = "1.3.6.1.4.1.1963.20.10.20"
        Public Const Oid20_10_20_15 As String = "1.3.6.1.4.1.1963.20.10.20.15"
        Public Const Oid20_10_35 As String = "1.3.6.1.4.1.1963.20.10.35"
        Public Const Oid20_10_40 As String = "1.3.6.1.4.1.1963.20.10.40"
        Public Const Oid25 As String = "1.3.6.1.4.1.1963.25"
        Public Const Oid25_1 As String = "1.3.6.1.4.1.1963.25.1"
        Public Const Oid25_2 As String = "1.3.6.1.4.1.1963.25.2"
        Public Const Oid25_2_2_1 As String = "1.3.6.1.4.1.1963.25.2.2.1"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.38191. Oid1_1_3_0 to Oid1_1_5_0 are consecutive
    ''' scalar instances. Oid1_2_2 is a prefix of Oid1_2_2_1_3 and Oid1_2_2_1_7, and the 1.2.5.1.7.1
    ''' members differ only in their last arc, 1 to 3.
    ''' </summary>
    Public Class Enterprise38191Oids

        Public Const Oid1_1_3_0 As String = "1.3.6.1.4.1.38191.1.1.3.0"
        Public Const Oid1_1_4_0 As String = "1.3.6.1.4.1.38191.1.1.4.0"
        Public Const Oid1_1_5_0 As String = "1.3.6.1.4.1.38191.1.1.5.0"
        Public Const Oid1_2_2 As String = "1.3.6.1.4.1.38191.1.2.2"
        Public Const Oid1_2_2_1_7 As String = "1.3.6.1.4.1.38191.1.2.2.1.7"
        Public Const Oid2_1_1_2 As String = "1.3.6.1.4.1.38191.2.1.1.2"
        Public Const Oid1_2_2_1_3 As String = "1.3.6.1.4.1.38191.1.2.2.1.3"
        Public Const Oid1_4_1_1_4 As String = "1.3.6.1.4.1.38191.1.4.1.1.4"
        Public Const Oid1_4_1_1_2 As String = "1.3.6.1.4.1.38191.1.4.1.1.2"
        Public Const Oid1_2_3_1_7_1_1 As String = "1.3.6.1.4.1.38191.1.2.3.1.7.1.1"
        Public Const Oid1_2_5_1_7_1_1 As String = "1.3.6.1.4.1.38191.1.2.5.1.7.1.1"
        Public Const Oid1_2_5_1_7_1_2 As String = "1.3.6.1.4.1.38191.1.2.5.1.7.1.2"
        Public Const Oid1_2_5_1_7_1_3 As String = "1.3.6.1.4.1.38191.1.2.5.1.7.1.3"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.1248.1, so Oid2_2_6_1_1_9_1 is that prefix plus
    ''' .2.2.6.1.1.9.1. The 2.2.6.1.1 members take arcs 2 to 5, 7 to 9 and 15, each followed by .1.
    ''' Oid1_3_1_1_73_0 is the only member ending in .0.
    ''' </summary>
    Public Class Enterprise1248Oids

        Public Const Oid1_3_1_1_73_0 As String = "1.3.6.1.4.1.1248.1.1.3.1.1.73.0"
        Public Const Oid2_2_1_1_1_5 As String = "1.3.6.1.4.1.1248.1.2.2.1.1.1.5"
        Public Const Oid2_2_2_1_1_2_1 As String = "1.3.6.1.4.1.1248.1.2.2.2.1.1.2.1"
        Public Const Oid2_2_2_1_1_3_1 As String = "1.3.6.1.4.1.1248.1.2.2.2.1.1.3.1"
        Public Const Oid2_2_6_1_1_2_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.2.1"
        Public Const Oid2_2_6_1_1_3_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.3.1"
        Public Const Oid2_2_6_1_1_4_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.4.1"
        Public Const Oid2_2_6_1_1_5_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.5.1"
        Public Const Oid2_2_6_1_1_7_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.7.1"
        Public Const Oid2_2_6_1_1_8_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.8.1"
        Public Const Oid2_2_6_1_1_9_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.9.1"
        Public Const Oid2_2_6_1_1_15_1 As String = "1.3.6.1.4.1.1248.1.2.2.6.1.1.15.1"

    End Class

    ''' <summary>
    ''' Names spell the arcs after 1.3.6.1.4.1.40093.1.1; for example, Oid3_17 is that prefix plus
    ''' .3.17. Every member is exactly two arcs below that prefix, in branches 1, 2 and 3, and none
    ''' ends in .0. Branch 3 takes 3 to 8, 12 and 17.
    ''' </summary>
    Public Class Enterprise40093Oids

        Public Const Oid1_5 As String = "1.3.6.1.4.1.40093.1.1.1.5"
        Public Const Oid1_1 As String = "1.3.6.1.4.1.40093.1.1.1.1"
        Public Const Oid1_3 As String = "1.3.6.1.4.1.40093.1.1.1.3"
        Public Const Oid1_11 As String = "1.3.6.1.4.1.40093.1.1.1.11"
        Public Const Oid1_12 As String = "1.3.6.1.4.1.40093.1.1.1.12"
        Public Const Oid2_8 As String = "1.3.6.1.4.1.40093.1.1.2.8"
        Public Const Oid1_8 As String = "1.3.6.1.4.1.40093.1.1.1.8"
        Public Const Oid3_3 As String = "1.3.6.1.4.1.40093.1.1.3.3"
        Public Const Oid3_4 As String = "1.3.6.1.4.1.40093.1.1.3.4"
        Public Const Oid3_5 As String = "1.3.6.1.4.1.40093.1.1.3.5"
        Public Const Oid3_6 As String = "1.3.6.1.4.1.40093.1.1.3.6"
        Public Const Oid3_17 As String = "1.3.6.1.4.1.40093.1.1.3.17"
        Public Const Oid3_7 As String = "1.3.6.1.4.1.40093.1.1.3.7"
        Public Const Oid3_8 As String = "1.3.6.1.4.1.40093.1.1.3.8"
        Public Const Oid3_12 As String = "1.3.6.1.4.1.40093.1.1.3.12"

    End Class

End Class
