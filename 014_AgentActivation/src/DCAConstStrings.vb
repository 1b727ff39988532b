Imports DalmeBex.DCA

''' <summary>
''' Fixed names the remote commands use: the keys they read from a scan dictionary
''' (cls_ScanController.CreateScanDict), the files beside the settings, the walk log and the
''' separators of the text they log and report.
''' </summary>
Friend Module DCAConstStrings
    ' The profile whose SNMPv3 settings the remote commands use.
    Public Const CONST_AUTHENTICATION_ENTRY As String = "Default"

    Public Const CONST_KEY_FIRMWARE_VERSION As String = "DEVICEINFO_FIRMWARE_VERSION"
    Public Const CONST_KEY_MODEL_NAME As String = "DEVICEINFO_MODELNAME"
    Public Const CONST_MODEL As String = "DEVICEINFO_MODEL"
    Public Const CONST_KEY_SERIAL_NO As String = "DEVICEINFO_SERIALNUMBER"
    ' Keys starting so are the vendor details a firmware update is given.
    Public Const CONST_GET_VENDOR_DETAILS As String = "DEVICEINFO_FIRMWARE_"

    ' The service's name, also the application name the update server knows.
    Public Const CONST_DCAREGISTRYENTRY As String = "Printer DCA"
    Public Const CONST_UNINITALLCALL As String = "Uninstall.exe /S"

    ' Files beside the settings, appended to AppPaths.GetDataDirectory().
    Public Const DCA_SETTINGSFILENAME As String = "\" & DCASettings.ConfigFileName
    Public Const CONST_TEMPSETTINGS_FILE_NAME As String = DCA_SETTINGSFILENAME & ".bak"
    Public Const CONST_UPDATES_FILE As String = "\DCAService.ini"

    ' MIB walk log: <program folder>MAL\<address>_<time>.txt
    Public Const CONST_MAL As String = "MAL\"
    Public Const CONST_TXTFILE As String = "_"
    Public Const CONST_DATEFORMAT As String = "yyyyMMdd_HHmmss"
    Public Const CONST_TXTFILE_EXTENTION As String = ".txt"
    Public Const CONST_SNMPWALK As String = "SNMPWALK"
    Public Const CONST_ENDSNMPWALK As String = "ENDSNMPWALK"
    Public Const WALKSEPARATOR As String = vbTab
    Public Const ELEMENT_SEPARATOR As String = vbCrLf

    Public Const CLASS_NAME As String = "SemaphoreCommandHandler."
End Module
