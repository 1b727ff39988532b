''' <summary>
''' Holds shared constants: eight Long limits, an enabled flag set to True and a default limit of
''' 5000, all fixed at compile time.
''' </summary>
Module Limits
     Public Const PrimaryLimit As Long = 101
     Public Const SecondaryLimit As Long = 108
     Public Const TertiaryLimit As Long = 125

     Public Const QuaternaryLimit As Long = 313
     Public Const QuinaryLimit As Long = 324

     Public Const SenaryLimit As Long = 221
     Public Const SeptenaryLimit As Long = 232

     Public Const OctonaryLimit As Long = 942

     Public Const EnabledFlag As Boolean = True
     Public Const DefaultLimit As Integer = 5000
End Module
