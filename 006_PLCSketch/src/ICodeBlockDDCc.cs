/*
 * ReturnFromAction carries a single ChannelOpen flag. ICodeBlockDDCc exposes three int properties
 * that all read and write bytes 0 to 3 of the configuration buffer as one four-byte BitConverter
 * value.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// A plain result holder. Nothing shown sets or reads ChannelOpen.
    /// </summary>
    public class ReturnFromAction
    {
        public bool ChannelOpen { get; set; }
    }
    [FileVersion("CFG_V01")]
    public class ICodeBlockDDCc : CodeBlock
    {
        /// <summary>
        /// The getter rebuilds an int from bytes 0 to 3, and the setter writes all four bytes of
        /// value back.
        /// </summary>
        public override int SetpointAddress { get { int ip = 0; return BitConverter.ToInt32(new byte[] { this.PrimitiveModule.ConfigurationBuffer[ip+0], this.PrimitiveModule.ConfigurationBuffer[ip+1], this.PrimitiveModule.ConfigurationBuffer[ip+2], this.PrimitiveModule.ConfigurationBuffer[ip+3] }, 0); } set { Byte[] data = BitConverter.GetBytes(value); int ip = 0; this.PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; this.PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; this.PrimitiveModule.ConfigurationBuffer[ip + 2] = data[2]; this.PrimitiveModule.ConfigurationBuffer[ip + 3] = data[3]; } }
        /// <summary>
        /// Uses the same offset 0 as SetpointAddress and NVWorkBufferAddress, so writing any of the
        /// three changes what the other two read.
        /// </summary>
        public int WorkBufferAddress { get { int ip = 0; return BitConverter.ToInt32(new byte[] { this.PrimitiveModule.ConfigurationBuffer[ip + 0], this.PrimitiveModule.ConfigurationBuffer[ip + 1], this.PrimitiveModule.ConfigurationBuffer[ip + 2], this.PrimitiveModule.ConfigurationBuffer[ip + 3] }, 0); } set { Byte[] data = BitConverter.GetBytes(value); int ip = 0; this.PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; this.PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; this.PrimitiveModule.ConfigurationBuffer[ip + 2] = data[2]; this.PrimitiveModule.ConfigurationBuffer[ip + 3] = data[3]; } }
        public int NVWorkBufferAddress { get { int ip = 0; return BitConverter.ToInt32(new byte[] { this.PrimitiveModule.ConfigurationBuffer[ip + 0], this.PrimitiveModule.ConfigurationBuffer[ip + 1], this.PrimitiveModule.ConfigurationBuffer[ip + 2], this.PrimitiveModule.ConfigurationBuffer[ip + 3] }, 0); } set { Byte[] data = BitConverter.GetBytes(value); int ip = 0; this.PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; this.PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1]; this.PrimitiveModule.ConfigurationBuffer[ip + 2] = data[2]; this.PrimitiveModule.ConfigurationBuffer[ip + 3] = data[3]; } }
    }
}
