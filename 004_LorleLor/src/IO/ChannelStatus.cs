/*
 * Connection states of a channel, from disconnected through connecting to connected.
 */
namespace LorleLor.IO
{
    public enum ChannelStatus
    {
        CHANNEL_DISCONNECTED = 0x00,
        CHANNEL_CONNECTING = 0x01,
        CHANNEL_CONNECTED = 0x02
    }
}
