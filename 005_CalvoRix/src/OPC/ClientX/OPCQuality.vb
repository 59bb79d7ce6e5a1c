Namespace OPC.ClientX
    ''' <summary>
    ''' OPCQuality enumeration
    ''' </summary>
    Public Enum OPCQuality
        ''' <summary>
        ''' The OPC quality bits of a good value (&amp;HC0); a bad value has none of them.
        ''' </summary>
        OPCQualityGood = &HC0
    End Enum
End Namespace
