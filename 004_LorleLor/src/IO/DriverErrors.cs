/*
 * Result codes of the driver layer, kept as int values: the COM-style success and failure codes,
 * port and channel errors, and device protocol errors. Codes with the high bit set are written in
 * hex and cast with unchecked so that they fit the signed int base. Several alias names share a
 * value with a code above. For example, GenericalError and NotHandledError are equal, so they
 * cannot be told apart and cannot both be case labels in one switch.
 */
namespace LorleLor.IO
{
    public enum DriverErrors : int
    {
        S_OK = 0x00000000,
        E_FAIL = unchecked((int)0x80004005),
        E_INVALIDARG = unchecked((int)0x80070057),

        DRIVER_E_PORTBUSY = unchecked((int)0xC0040A00),
        DRIVER_E_PORTERROR = unchecked((int)0xC0040A01),
        DRIVER_E_NOCHANNEL = unchecked((int)0xC0040A02),
        DRIVER_E_PORTNOTOPEN = unchecked((int)0xC0040A03),
        DRIVER_E_CHANNELID = unchecked((int)0xC0040A04),
        DRIVER_E_DRIVERID = unchecked((int)0xC0040A05),
        DRIVER_E_TAPIERROR = unchecked((int)0xC0040A06),
        DRIVER_S_HAYESERROR = unchecked((int)0xC0040A07),
        DRIVER_E_NOTEXISTS = unchecked((int)0xC0040A08),

        DRIVER_E_NORESPONSE = unchecked((int)0xC0040A20),
        DRIVER_E_CRCERROR = unchecked((int)0xC0040A21),
        DRIVER_E_FAILED = unchecked((int)0xC0040A22),
        DRIVER_E_ILLEGALFUNCTION = unchecked((int)0xC0040A23),
        DRIVER_E_ILLEGALDATAVALUE = unchecked((int)0xC0040A24),
        DRIVER_E_ILLEGALDATAADDRESS = unchecked((int)0xC0040A25),
        DRIVER_E_DEVICEBUSY = unchecked((int)0xC0040A26),
        DRIVER_E_SLAVENORESPONSE = unchecked((int)0xC0040A27),

        // 006's names: the same errors, and two it alone raises (read-back differs, flash still protected).
        Ok = S_OK, GenericalError = E_FAIL, NotHandledError = E_FAIL, NoValidDataRead = DRIVER_E_CRCERROR,
        ProtocolError = DRIVER_E_FAILED, WCLOSED = DRIVER_E_PORTNOTOPEN, CommunicationError = DRIVER_E_NORESPONSE,
        DataMismatch = unchecked((int)0xC0040A40), ErrorInFlashProtection = unchecked((int)0xC0040A41),
    }
}
