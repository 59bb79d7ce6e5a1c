/*
 * Driver result codes laid out as HRESULT-style 32-bit values, with S_OK as zero for success.
 * Codes with the high bit set are negative as int.
 */
namespace SelriVo.Runtime.ScadaServices
{
    public enum DriverErrors : int
    {
        S_OK = 0x00000000,
        /// <summary>
        /// unchecked is needed because 0x80004005 is above int.MaxValue. The cast keeps the bit
        /// pattern as a negative int.
        /// </summary>
        E_FAIL = unchecked((int)0x80004005),
        E_INVALIDARG = unchecked((int)0x80070057),

	    /// <summary>
	    /// Port, channel and driver setup codes run from 0xC0040A00 up to 0xC0040A08.
	    /// </summary>
	    DRIVER_E_PORTBUSY = unchecked((int)0xC0040A00),
	    DRIVER_E_PORTERROR = unchecked((int)0xC0040A01),
	    DRIVER_E_NOCHANNEL = unchecked((int)0xC0040A02),
	    DRIVER_E_PORTNOTOPEN = unchecked((int)0xC0040A03),
	    DRIVER_E_CHANNELID = unchecked((int)0xC0040A04),
	    DRIVER_E_DRIVERID = unchecked((int)0xC0040A05),
	    DRIVER_E_TAPIERROR = unchecked((int)0xC0040A06),
	    DRIVER_S_HAYESERROR = unchecked((int)0xC0040A07),
	    DRIVER_E_NOTEXISTS = unchecked((int)0xC0040A08),
        

	    /// <summary>
	    /// Device response codes form a second block starting at 0xC0040A20.
	    /// </summary>
	    DRIVER_E_NORESPONSE = unchecked((int)0xC0040A20),
	    DRIVER_E_CRCERROR = unchecked((int)0xC0040A21),
	    DRIVER_E_FAILED = unchecked((int)0xC0040A22),
	    DRIVER_E_ILLEGALFUNCTION = unchecked((int)0xC0040A23),
	    DRIVER_E_ILLEGALDATAVALUE = unchecked((int)0xC0040A24),
	    DRIVER_E_ILLEGALDATAADDRESS = unchecked((int)0xC0040A25),
	    DRIVER_E_DEVICEBUSY = unchecked((int)0xC0040A26)

    }
}
