/*
 * Connection states of a communication channel, numbered 0, 1 and 2 in declaration order.
 */
namespace SelriVo.Runtime.ScadaServices
{
    public enum ChannelStatus : int { 
	    CHANNEL_DISCONNECTED = 0,
	    CHANNEL_CONNECTING,
	    CHANNEL_CONNECTED
    }
}
