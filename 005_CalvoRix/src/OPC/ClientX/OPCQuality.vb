Namespace OPC.ClientX
    ''' <summary>
    ''' OPCQuality enumeration
    ''' </summary>
    Public Enum OPCQuality
        ''' <summary>
        ''' This is the only defined quality, so zero is also the default.
        ''' </summary>
        OPCQualityGood = 0
    End Enum
End Namespace
