Namespace OPC.ClientX
    ''' <summary>
    ''' OPCQuality enumeration
    ''' </summary>
    Public Enum OPCQuality
        ''' <summary>
        ''' The OPC DA quality bits of a good value (&amp;HC0); the tags test them with And.
        ''' </summary>
        OPCQualityGood = &HC0
    End Enum
End Namespace
