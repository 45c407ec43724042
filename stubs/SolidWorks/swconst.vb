' Stand-in for SolidWorks.Interop.swconst: the enumerations TeldaNor and the other stand-ins use.
' The values are this stand-in's own.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocNONE
        swDocPART
        swDocASSEMBLY
        swDocDRAWING
    End Enum

    Public Enum swUserPreferenceIntegerValue_e
        swUnitSystem
    End Enum

    Public Enum swUserPreferenceOption_e
        swDetailingNoOptionSpecified
    End Enum

    Public Enum swUserPreferenceToggle_e
        swInputDimValOnCreate
    End Enum

    ''' <summary>
    ''' Here swUnitSystem_MMGS is 3, while in SolidWorks it is 5.
    ''' </summary>
    Public Enum swUnitSystem_e
        swUnitSystem_CGS
        swUnitSystem_MKS
        swUnitSystem_IPS
        swUnitSystem_MMGS
    End Enum

    Public Enum swSketchSegments_e
        swSketchLINE
        swSketchARC
        swSketchSPLINE
    End Enum

    Public Enum swSelectType_e
        swSelDATUMPLANES
        swSelSKETCHES
        swSelSKETCHSEGS
        swSelSKETCHPOINTS
        swSelEXTSKETCHPOINTS
    End Enum

End Namespace
