/*
 * Modem line events. The first four are single bits. The disconnect reasons add 1 to 6 onto the
 * 0x10 bit.
 */
namespace SelriVo.Runtime.ScadaServices
{
    public enum ModemEvents : int {

	    MODEM_LINEDIALING = 0x00000001,
	    MODEM_LINEPROCEEDING = 0x00000002,
	    MODEM_LINECONNECTED = 0x00000004,
	    MODEM_LINEIDLE = 0x00000008,
        /// <summary>
        /// Example: NODIALTONE is 0x12, so (e &amp; MASK) != 0 marks it as a disconnect. Test the
        /// mask first, because the low bits overlap LINEDIALING and LINEPROCEEDING.
        /// </summary>
        MODEM_LINEDISCONNECTED_BUSY           = 0x00000010 + 0x00000001,
	    MODEM_LINEDISCONNECTED_NODIALTONE     = 0x00000010 + 0x00000002,
        MODEM_LINEDISCONNECTED_NOANSWER       = 0x00000010 + 0x00000003,
        MODEM_LINEDISCONNECTED_NORMAL         = 0x00000010 + 0x00000004,
        MODEM_LINEDISCONNECTED_REJECT         = 0x00000010 + 0x00000005,
	    MODEM_LINEDISCONNECTED_PORTERROR      = 0x00000010 + 0x00000006,
        MODEM_LINEDISCONNECTED_MASK           = 0x00000010
    }
}
