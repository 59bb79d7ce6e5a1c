/*
 * Modem line events as int codes. Each disconnect reason from 0x11 to 0x16 carries the 0x10 bit of
 * MODEM_LINEDISCONNECTED_MASK, and the other events lack that bit.
 */
namespace LorleLor.IO
{
    public enum ModemEvents : int
    {
        MODEM_LINEDIALING = 0x00000001,
        MODEM_LINEPROCEEDING = 0x00000002,
        MODEM_LINECONNECTED = 0x00000004,
        MODEM_LINEIDLE = 0x00000008,
        MODEM_LINEDISCONNECTED_MASK = 0x00000010,
        MODEM_LINEDISCONNECTED_BUSY = 0x00000011,
        MODEM_LINEDISCONNECTED_NODIALTONE = 0x00000012,
        MODEM_LINEDISCONNECTED_NOANSWER = 0x00000013,
        MODEM_LINEDISCONNECTED_NORMAL = 0x00000014,
        MODEM_LINEDISCONNECTED_REJECT = 0x00000015,
        MODEM_LINEDISCONNECTED_PORTERROR = 0x00000016,
    }
}
