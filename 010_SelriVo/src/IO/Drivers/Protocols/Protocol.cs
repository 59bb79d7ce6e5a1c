/*
 * Static helpers sit between generic I/O code and the per-protocol classes. A semicolon-separated
 * configuration string is parsed into per-node frame limits and optimisation settings, with fixed
 * per-protocol defaults when no entry applies. Requests to read, write, erase or set bits are
 * routed by the Protocols value to eZ80Protocol, ModbusRTUProtocol, ModbusTCPProtocol,
 * SelriVoOverIPProtocol, SelriVoSerialProtocol or ModuloProtocol, and null comes back when a
 * protocol has no case. Built messages of an action can then be stamped with fresh IDs from two
 * protocol classes' static counters, the only shared state touched here. Incoming slave requests
 * and their responses are routed by protocol in the same way.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SelriVo.IO.Drivers.Protocols
{
    internal class Protocol
    {
        /// <summary>
        /// For MODBUS_RTU and MODBUS_TCP, an address from 300000 to 465535 inclusive yields 2 and
        /// any other address yields 1. Every other protocol yields 1. For example, 400001 gives 2
        /// and 299999 gives 1.
        /// </summary>
        public static int ProtocolDataLen(Protocols protocol, int address)
        {
            switch (protocol)
            {
                case Protocols.MODBUS_RTU:
                    if ((address >= 300000) && (address <= 465535))
                    { return 2; }
                    { return 1; }
                case Protocols.MODBUS_TCP:
                    if ((address >= 300000) && (address <= 465535))
                    { return 2; }
                    { return 1; }
                default:
                    return 1;
            }
        }

        /// <summary>
        /// The rule is the same, but addr is parsed as hexadecimal before the range test. So
        /// "61A80" (400000) gives 2, while "400001" (0x400001, over four million) gives 1. Text
        /// that is not valid hex makes Convert.ToInt32 throw for the two Modbus protocols. Other
        /// protocols never parse the string.
        /// </summary>
        public static int ProtocolDataLen(Protocols protocol, string addr)
        {
            int address = 0;
            switch (protocol)
            {
                case Protocols.MODBUS_RTU:
                    address = Convert.ToInt32(addr,16);
                    if ((address >= 300000) && (address <= 465535))
                    { return 2; }
                    { return 1; }
                case Protocols.MODBUS_TCP:
                    address = Convert.ToInt32(addr,16);
                    if ((address >= 300000) && (address <= 465535))
                    { return 2; }
                    { return 1; }
                default:
                    return 1;
            }
        }
      

        /// <summary>
        /// Reads the decimal digits of n as hexadecimal digits, so 25 becomes 0x25, which is 37. A
        /// negative n, or one whose digits overflow an int when read as hex (such as 2147483647),
        /// throws inside the try and yields 0. An n of 0 also gives 0.
        /// </summary>
        internal static int ConvertBCD(int n)
        {
            int v = 0;
            try
            {
                v = Convert.ToInt32(n.ToString(), 16);
            }
            catch
            {

            }
            return v;
        }



        /// <summary>
        /// Selects which field of a matched configuration entry GetProtocolParameter reads. READMAX
        /// uses field 2 and WRITEMAX field 3, while MAXOPTIMIZEDDISTANCE and OPTIMIZEMULTIBUFFER
        /// both use field 4.
        /// </summary>
        internal enum ProtocolParameters
        {
            READMAX,
            WRITEMAX,
            MAXOPTIMIZEDDISTANCE,
            OPTIMIZEMULTIBUFFER
        }



        /// <summary>
        /// Looks up one setting for a protocol and node in a string of ';'-separated entries, each
        /// shaped like PROTOCOL,NODES,READ,WRITE,DISTANCE, optionally followed by more fields. The
        /// string is upper-cased first, so names match regardless of case. The first entry whose
        /// name and NODES fit is used. If none fits or it is too short, the protocol's default
        /// applies. For example, with "modbus_tcp,1-5,100,50,4" and node 3, READMAX gives 209,
        /// WRITEMAX 112, MAXOPTIMIZEDDISTANCE 4 and OPTIMIZEMULTIBUFFER 4.
        /// </summary>
        internal static int GetProtocolParameter(ProtocolParameters parameter, Protocols protocol, int node, string parameters)
        {
            bool parameterIsNull = false;
            string[] strarr = null;
            // readmax is the parse target for every parameter, not only the read limit.
            int readmax = 0;

            // When the protocol name appears nowhere in the string, no entry can match, so
            // defaults are used without splitting. Passing this test does not mean a match,
            // because a name can appear inside a longer one.
            if ((parameters == null) || (parameters == "") || (parameters.ToUpper().Contains(protocol.ToString().ToUpper()) == false))
            {
                parameterIsNull = true;
            }
            else
            {
                // Entries are compared as written, so a space after a ';' keeps the next entry
                // from matching. Empty entries fail the length test below and are skipped.
                string[] sa = parameters.ToUpper().Split(new char[] { ';' });
                bool found = false;
                string protstr = protocol.ToString().ToUpper();
                for (int i = 0; i < sa.Length; ++i)
                {
                    // An entry must be longer than the protocol name and start with it. The
                    // name must be followed directly by a comma.
                    if (sa[i].Length > protstr.Length)
                    {
                        // The comma test stops a shorter name from matching a longer one that
                        // starts with it. A SELRIVO_SERIAL lookup skips an entry beginning
                        // SELRIVO_SERIAL_FLASH, because '_' follows the name there.
                        if ((sa[i].Substring(0, protstr.Length) == protstr) && (sa[i][protstr.Length] == ','))
                        {
                            strarr = sa[i].Split(new char[] { ',' });
                            // '*' matches every node. Because the loop stops at the first match, a
                            // '*' entry placed before a node-specific entry for the same protocol
                            // hides it.
                            if (strarr[1] == "*")
                            {
                                found = true;
                                break;//string for all device
                            }
                            else
                            {
                                // NODES is either a single number that must equal node, or a range
                                // such as 2-7. A number that fails to parse, a reversed range like
                                // 7-2, or more than one '-' leaves the entry unmatched, and the
                                // loop moves on.
                                string[] nodes = strarr[1].Split(new char[] { '-' });
                                int node1;
                                if ((nodes.Length == 1) && (Int32.TryParse(nodes[0], out node1)) && (node1 == node))
                                {
                                    found = true;
                                    break;
                                }

                                int node2;

                                // Both ends are inclusive: with 2-7, nodes 2 and 7 match and node
                                // 8 does not.
                                if ((nodes.Length == 2) && (Int32.TryParse(nodes[0], out node1)) && (Int32.TryParse(nodes[1], out node2)) && (node >= node1) && (node <= node2))
                                {
                                    found = true;
                                    break;
                                }

                            }
                        }
                    }
                }
                // Each protocol needs a minimum number of fields: six for SELRIVO_OVERIP and five
                // for the others listed. With fewer fields, or for an unlisted protocol, every
                // parameter falls back to its default.
                if (found)//there 's a match with current node
                {
                    // These length checks ensure fields 2 to 4 exist before the switch below
                    // indexes them. A matched entry with fewer fields is treated as unconfigured
                    // instead of throwing.
                    if (protocol == Protocols.EZ80_MODBUS)
                    {
                        parameterIsNull = (strarr.Length < 5);
                    }
                    else if (protocol == Protocols.EZ80_MODBUS_PLUS)
                    {
                        parameterIsNull = (strarr.Length < 5);
                    }
                    else if (protocol == Protocols.MODBUS_RTU)
                    {
                        parameterIsNull = (strarr.Length < 5);
                    }
                    else if (protocol == Protocols.MODBUS_TCP)
                    {
                        parameterIsNull = (strarr.Length < 5);
                    }
                    else if (protocol == Protocols.SELRIVO_OVERIP)
                    {
                        parameterIsNull = (strarr.Length < 6);
                    }
                    else if (protocol == Protocols.SELRIVO_SERIAL)
                    {
                        parameterIsNull = (strarr.Length < 5);
                    }
                    else
                    {
                        // A protocol found in the string but not listed above, such as
                        // SELRIVO_SERIAL_FLASH or MODULO_DRIVER, always uses its defaults.
                        parameterIsNull = true;
                    }
                }
                else
                {
                    // The name appeared in the string but no entry fitted this node, so defaults
                    // apply.
                    parameterIsNull = true;
                }
            }
            // Every branch returns. When parameterIsNull is set, the protocol's default supplies
            // the value instead of the entry.
            switch (parameter)
            {
                case ProtocolParameters.READMAX:
                    if (parameterIsNull)
                    {
                        return GetDefaultReadMaxProtocol(protocol);
                    }
                    else
                    {
                        // The value returned is a frame size in bytes, not an item count. It is
                        // the configured count plus the protocol's overhead. For example, a
                        // configured 100 gives 209 for MODBUS_TCP (100*2+9), 205 for MODBUS_RTU,
                        // 105 for the EZ80 and SELRIVO_SERIAL protocols, and 109 for
                        // SELRIVO_OVERIP. A zero, negative or non-numeric value uses the default.
                        if (Int32.TryParse(strarr[2],out readmax) && (readmax > 0))
                        {
                            if (protocol == Protocols.EZ80_MODBUS)
                            {
                                return readmax + 5;
                            }
                            if (protocol == Protocols.EZ80_MODBUS_PLUS)
                            {
                                return readmax + 5;
                            }
                            else if (protocol == Protocols.MODBUS_TCP)
                            {
                                return readmax*2 + 9;
                            }
                            else if (protocol == Protocols.MODBUS_RTU)
                            {
                                return (readmax * 2) + 5;
                            }
                            else if (protocol == Protocols.SELRIVO_OVERIP)
                            {
                                return readmax + 3 + 6;
                            }
                            else if (protocol == Protocols.SELRIVO_SERIAL)
                            {
                                return readmax + 5;
                            }
                            else
                            {
                                return GetDefaultReadMaxProtocol(protocol);
                            }
                        }
                        else { return GetDefaultReadMaxProtocol(protocol); }
                    }
                case ProtocolParameters.WRITEMAX:
                    if (parameterIsNull)
                    {
                        return (GetDefaultWriteMaxProtocol(protocol));
                    }
                    else
                    {
                        // The write limit follows the same rule, using field 3. For example, 100
                        // gives 212 for MODBUS_TCP, 208 for MODBUS_RTU, 105 for EZ80 and
                        // SELRIVO_SERIAL, and 109 for SELRIVO_OVERIP.
                        if (Int32.TryParse(strarr[3], out readmax) && (readmax > 0))
                        {
                            if (protocol == Protocols.EZ80_MODBUS)
                            {
                                return (readmax + 5);
                            }
                            if (protocol == Protocols.EZ80_MODBUS_PLUS)
                            {
                                return (readmax + 5);
                            }
                            else if (protocol == Protocols.MODBUS_RTU)
                            {
                                return (readmax * 2 + 8);
                            }
                            else if (protocol == Protocols.MODBUS_TCP)
                            {
                                return (readmax*2 + 12);
                            }
                            else if (protocol == Protocols.SELRIVO_OVERIP)
                            {
                                return (readmax + 6 + 3);
                            }
                            else if (protocol == Protocols.SELRIVO_SERIAL)
                            {
                                return (readmax + 5);
                            }
                            else
                            {
                                return GetDefaultWriteMaxProtocol(protocol);
                            }
                        }
                        else { return GetDefaultWriteMaxProtocol(protocol); }
                    }
                case ProtocolParameters.MAXOPTIMIZEDDISTANCE:
                    if (parameterIsNull)
                    {
                        return (GetDefaultMaxOptimizedDistance(protocol));
                    }
                    else
                    {
                        // Unlike the read and write limits, the distance is returned exactly as
                        // configured. No overhead is added, and 0 or a negative number is
                        // accepted. Only non-numeric text falls back to the default.
                        if (Int32.TryParse(strarr[4], out readmax))
                        {
                            return readmax;
                        }
                        else { return GetDefaultMaxOptimizedDistance(protocol); }
                    }
                case ProtocolParameters.OPTIMIZEMULTIBUFFER:
                    if (parameterIsNull)
                    {
                        return 1;
                    }
                    else 
                    {
                        // An entry with six or more fields always yields 1 here. SELRIVO_OVERIP
                        // entries need at least six fields to be used at all, so a configured
                        // SELRIVO_OVERIP entry always gives 1.
                        if (strarr.Length > 5)
                        {
                            return 1;
                        }
                        // For a five-field entry the value comes from field 4, the same field
                        // MAXOPTIMIZEDDISTANCE reads, so both settings share one number.
                        // Non-numeric text gives 1.
                        if (Int32.TryParse(strarr[4], out readmax))
                        {
                            return readmax;
                        }
                        else { return 1; }
                    }
            }
            // Reached only for a parameter value outside the four named members.
            return 0;
        }

        /// <summary>
        /// Read defaults are returned as is, without the overhead that the configured path adds.
        /// Most protocols get 253, SELRIVO_OVERIP gets 250, SELRIVO_SERIAL_FLASH gets 64, and any
        /// protocol not listed gets 0.
        /// </summary>
        internal static int GetDefaultReadMaxProtocol(Protocols protocol)
        {
            if (protocol == Protocols.MODBUS_RTU)
            {
                return 253;
            }
            else if (protocol == Protocols.MODBUS_TCP)
            {
                return 253;
            }
            else if (protocol == Protocols.EZ80_MODBUS_PLUS)
            {
                return 253;
            }
            else if (protocol == Protocols.EZ80_MODBUS)
            {
                return 253;
            }
            else if (protocol == Protocols.SELRIVO_OVERIP)
            {
                return 250;
            }
            else if (protocol == Protocols.SELRIVO_SERIAL)
            {
                return 253;
            }
            else if (protocol == Protocols.SELRIVO_SERIAL_FLASH)
            {
                return 64;
            }
            else if (protocol == Protocols.MODULO_DRIVER)
            {
                return 253;
            }
            else { return 0; }
        }
        /// <summary>
        /// Defaults are returned without overhead. EZ80 and SELRIVO_SERIAL use 245, SELRIVO_OVERIP
        /// uses 248, and unlisted protocols get 0.
        /// </summary>
        internal static int GetDefaultWriteMaxProtocol(Protocols protocol)
        {
            // MODBUS_RTU, MODBUS_TCP and MODULO_DRIVER default to 253 for writes, the same as for
            // reads. SELRIVO_SERIAL_FLASH stays at 64.
            if (protocol == Protocols.MODBUS_RTU)
            {
                return 253;
            }
            else if (protocol == Protocols.MODBUS_TCP)
            {
                return 253;
            }
            else if (protocol == Protocols.EZ80_MODBUS_PLUS)
            {
                return 245;
            }
            else if (protocol == Protocols.EZ80_MODBUS)
            {
                return 245;
            }
            else if (protocol == Protocols.SELRIVO_OVERIP)
            {
                return 248;
            }
            else if (protocol == Protocols.SELRIVO_SERIAL)
            {
                return 245;
            }
            else if (protocol == Protocols.SELRIVO_SERIAL_FLASH)
            {
                return 64;
            }
            else if (protocol == Protocols.MODULO_DRIVER)
            {
                return 253;
            }
            else { return 0; }
        }
        /// <summary>
        /// The EZ80 protocols, MODBUS_TCP, SELRIVO_OVERIP and SELRIVO_SERIAL get 8. MODBUS_RTU and
        /// every unlisted protocol, including SELRIVO_SERIAL_FLASH and MODULO_DRIVER, get 0.
        /// </summary>
        internal static int GetDefaultMaxOptimizedDistance(Protocols protocol)
        {
            if (protocol == Protocols.MODBUS_RTU)
            {
                return 0;
            }
            else if (protocol == Protocols.MODBUS_TCP)
            {
                return 8;
            }
            else if (protocol == Protocols.EZ80_MODBUS_PLUS)
            {
                return 8;
            }
            else if (protocol == Protocols.EZ80_MODBUS)
            {
                return 8;
            }
            else if (protocol == Protocols.SELRIVO_OVERIP)
            {
                return 8;
            }
            else if (protocol == Protocols.SELRIVO_SERIAL)
            {
                return 8;
            }
            else { return 0; }
        }

        /// <summary>
        /// Shorthand for GetProtocolParameter with MAXOPTIMIZEDDISTANCE, so it follows the same
        /// entry matching and fallback.
        /// </summary>
        internal static int GetMaxOptimizedDistance(Protocols protocol, int node, string protocolparameters)
        {
            return GetProtocolParameter(ProtocolParameters.MAXOPTIMIZEDDISTANCE,protocol, node, protocolparameters);
        }






        public static List<ProtocolMessage> GetReadMessage(int node, int address, int len, string protocolparameters)
        {
            return null;
        }

        /// <summary>
        /// Returns null for protocols with no case here. For the EZ80 protocols and both SELRIVO
        /// protocols, a single address uses the single-read overload. MODULO_DRIVER reads only the
        /// first address and length. Both arrays must be non-empty for the protocols that index
        /// them.
        /// </summary>
        public static List<ProtocolMessage> GetReadMessage(Protocols protocol, int node, int[] addresses, int[] lens, string protocolparameters)
        {
            List<ProtocolMessage> messages = null;
            switch (protocol)
            {

                case Protocols.EZ80_MODBUS:
                    if (addresses.Length == 1)
                    {
                        messages = eZ80Protocol.GetReadMessage(node, addresses[0], lens[0], protocolparameters);
                    }
                    else
                    {
                        // EZ80_MODBUS passes several addresses to eZ80Protocol's array overload of
                        // GetReadMessage, whereas EZ80_MODBUS_PLUS below uses GetReadMultiMessage.
                        messages = eZ80Protocol.GetReadMessage(node, addresses, lens, protocolparameters);
                    }
                    break;
                case Protocols.EZ80_MODBUS_PLUS:
                    if (addresses.Length == 1)
                    {
                        messages = eZ80Protocol.GetReadMessage(node, addresses[0], lens[0], protocolparameters);
                    }
                    else
                    {
                        messages = eZ80Protocol.GetReadMultiMessage(node, addresses, lens, protocolparameters);
                    }
                    break;
                // Both Modbus protocols always use the array overload, even for a single address.
                case Protocols.MODBUS_RTU:
                    messages = ModbusRTUProtocol.GetReadMessage(node, addresses, lens, protocolparameters);
                    break;
                case Protocols.MODBUS_TCP:
                    messages = ModbusTCPProtocol.GetReadMessage(node, addresses, lens, protocolparameters);
                    break;
                case Protocols.SELRIVO_OVERIP:
                    if (addresses.Length == 1)
                    {
                        messages = SelriVoOverIPProtocol.GetReadMessage(node, addresses[0], lens[0], protocolparameters);
                    }
                    else
                    {
                        messages = SelriVoOverIPProtocol.GetReadMessage(node, addresses, lens, protocolparameters);
                    }
                    break;
                case Protocols.SELRIVO_SERIAL:
                    if (addresses.Length == 1)
                    {
                        messages = SelriVoSerialProtocol.GetReadMessage(node, addresses[0], lens[0], protocolparameters);
                    }
                    else
                    {
                        messages = SelriVoSerialProtocol.GetReadMultiMessage(node, addresses, lens, protocolparameters);
                    }
                    break;
                case Protocols.MODULO_DRIVER:
                    messages = ModuloProtocol.GetReadMessage(node, addresses[0], lens[0], protocolparameters);
                    break;
            }
            return messages;
        }

        /// <summary>
        /// Returns null for protocols with no case here, including SELRIVO_SERIAL_FLASH.
        /// </summary>
        public static List<ProtocolMessage> GetWriteMessage(Protocols protocol, int node, int address, byte[] data, string protocolparameters)
        {
            List<ProtocolMessage> messages = null;
            switch (protocol)
            {

                case Protocols.EZ80_MODBUS:
                    messages = eZ80Protocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
                // EZ80_MODBUS_PLUS shares eZ80Protocol's write builder with EZ80_MODBUS.
                case Protocols.EZ80_MODBUS_PLUS:
                    messages = eZ80Protocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.MODBUS_RTU:
                    messages = ModbusRTUProtocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.MODBUS_TCP:
                    messages = ModbusTCPProtocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.SELRIVO_OVERIP:
                    messages = SelriVoOverIPProtocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.SELRIVO_SERIAL:
                    messages = SelriVoSerialProtocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.MODULO_DRIVER:
                    messages = ModuloProtocol.GetWriteMessage(node, address, data, protocolparameters);
                    break;
            }
            return messages;
        }

        /// <summary>
        /// Returns null for MODBUS_RTU, MODBUS_TCP and any other protocol with no case here.
        /// SELRIVO_SERIAL_FLASH goes to its own compact-memory builder.
        /// </summary>
        public static List<ProtocolMessage> GetWriteConstantMemoryMessage(Protocols protocol, int node, int address, byte[] data, string protocolparameters)
        {
            List<ProtocolMessage> messages = null;
            switch (protocol)
            {

                case Protocols.EZ80_MODBUS:
                    messages = eZ80Protocol.GetWriteConstantMemoryMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.EZ80_MODBUS_PLUS:
                    messages = eZ80Protocol.GetWriteConstantMemoryMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.SELRIVO_OVERIP:
                    messages = SelriVoOverIPProtocol.GetWriteConstantMemoryMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.SELRIVO_SERIAL:
                    messages = SelriVoSerialProtocol.GetWriteConstantMemoryMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.SELRIVO_SERIAL_FLASH:
                    messages = SelriVoSerialProtocol.GetWriteConstantDDCCompactMemoryMessage(node, address, data, protocolparameters);
                    break;
                case Protocols.MODULO_DRIVER:
                    messages = ModuloProtocol.GetWriteConstantMemoryMessage(node, address, data, protocolparameters);
                    break;
            }
            return messages;
        }
        /// <summary>
        /// All five listed protocols, Modbus and EZ80 alike, use ModuloProtocol's register-write
        /// builder, with register and offset passed through unchanged. Both SELRIVO protocols and
        /// any other protocol get null.
        /// </summary>
        public static List<ProtocolMessage> GetWriteRegisterMessage(Protocols protocol, int node, int register, int offset, byte[] data, string protocolparameters)
        {
            if (protocol == Protocols.MODBUS_RTU || protocol == Protocols.MODBUS_TCP || protocol == Protocols.EZ80_MODBUS || protocol == Protocols.MODULO_DRIVER || protocol == Protocols.EZ80_MODBUS_PLUS)
            {
                return ModuloProtocol.GetWriteRegisterMessage(node, register, offset, data, protocolparameters);
            }
            return null;
        }


        /// <summary>
        /// Only MODULO_DRIVER and SELRIVO_SERIAL_FLASH are handled, and only the first address and
        /// length are used. Other protocols get null.
        /// </summary>
        public static List<ProtocolMessage> GetReadConstantMemoryMessage(Protocols protocol, int node, int[] addresses, int[] lens, string protocolparameters)
        {
            List<ProtocolMessage> messages = null;
            switch (protocol)
            {
                case Protocols.MODULO_DRIVER:
                    messages = ModuloProtocol.GetReadConstantMemoryMessage(node, addresses[0], lens[0], protocolparameters);
                    break;
                case Protocols.SELRIVO_SERIAL_FLASH:
                    messages = SelriVoSerialProtocol.GetReadFlashDDCompactMessage(node, addresses[0], lens[0], protocolparameters);
                    break;
            }
            return messages;
        }

        /// <summary>
        /// Mirrors GetWriteRegisterMessage: the same five protocols go to ModuloProtocol's
        /// register-read builder, and every other protocol gets null.
        /// </summary>
        public static List<ProtocolMessage> GetReadRegisterMessage(Protocols protocol, int node, int register, int offset, int len, string protocolparameters)
        {
            if (protocol == Protocols.MODBUS_RTU || protocol == Protocols.MODBUS_TCP || protocol == Protocols.EZ80_MODBUS || protocol == Protocols.MODULO_DRIVER || protocol == Protocols.EZ80_MODBUS_PLUS)
            {
                return ModuloProtocol.GetReadRegisterMessage(node, register, offset, len, protocolparameters);
            }
            return null;
        }


        /// <summary>
        /// Only the EZ80 and SELRIVO protocols build erase messages. Others get null.
        /// </summary>
        public static List<ProtocolMessage> GetEraseConstantMemoryMessage(Protocols protocol, int node, int address, int len, string protocolparameters)
        {
            List<ProtocolMessage> messages = null;
            switch (protocol)
            {

                case Protocols.EZ80_MODBUS:
                    messages = eZ80Protocol.GetEraseConstantMemoryMessage(node, address, len, protocolparameters);
                    break;
                case Protocols.EZ80_MODBUS_PLUS:
                    messages = eZ80Protocol.GetEraseConstantMemoryMessage(node, address, len, protocolparameters);
                    break;
                case Protocols.SELRIVO_OVERIP:
                    messages = SelriVoOverIPProtocol.GetEraseConstantMemoryMessage(node, address, len, protocolparameters);
                    break;
                case Protocols.SELRIVO_SERIAL:
                    messages = SelriVoSerialProtocol.GetEraseConstantMemoryMessage(node, address, len, protocolparameters);
                    break;
            }
            return messages;
        }




        /// <summary>
        /// Returns null for MODULO_DRIVER, SELRIVO_SERIAL_FLASH and any other protocol with no case
        /// here.
        /// </summary>
        public static List<ProtocolMessage> GetWriteBitMessage(Protocols protocol, int node, int address, int bit, bool bitstatus, string protocolparameters)
        {
            List<ProtocolMessage> messages = null;
            switch (protocol)
            {

                case Protocols.EZ80_MODBUS:
                    messages = eZ80Protocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
                    break;
                case Protocols.EZ80_MODBUS_PLUS:
                    messages = eZ80Protocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
                    break;
                case Protocols.MODBUS_RTU:
                    messages = ModbusRTUProtocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
                    break;
                case Protocols.MODBUS_TCP:
                    messages = ModbusTCPProtocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
                    break;
                case Protocols.SELRIVO_OVERIP:
                    messages = SelriVoOverIPProtocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
                    break;
                case Protocols.SELRIVO_SERIAL:
                    messages = SelriVoSerialProtocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
                    break;
            }
            return messages;
        }



        /// <summary>
        /// Aggiorna ogni messaggio, assegnando id diversi per ogni messaggio
        /// </summary>
        internal static void UpdateAction(IOAction action)
        {
            switch (action.Protocol)
            {
                case Protocols.MODBUS_TCP:
                    foreach (ProtocolMessage message in action.Messages)
                    {
                        // The ID's low two bytes go into SendBuffer[0] and [1], low byte first on
                        // a little-endian machine. For example, ID 0x00012345 writes 0x45 then
                        // 0x23, and higher bits are dropped. Each SendBuffer needs at least two
                        // bytes.
                        uint ID = ModbusTCPProtocol.ID++;
                        byte[] datatemp = BitConverter.GetBytes(ID);
                        message.SendBuffer[0] = datatemp[0];
                        message.SendBuffer[1] = datatemp[1];
                    }
                    break;
                case Protocols.SELRIVO_OVERIP:
                    foreach (ProtocolMessage message in action.Messages)
                    {
                        // SELRIVO_OVERIP has its own counter, written into the same two bytes in
                        // the same way.
                        uint ID = SelriVoOverIPProtocol.ID++;
                        byte[] datatemp = BitConverter.GetBytes(ID);
                        message.SendBuffer[0] = datatemp[0];
                        message.SendBuffer[1] = datatemp[1];
                    }
                    break;
            }
        }




        /// <summary>
        /// Only the builder for the given protocol is asked, and its result, which may be null, is
        /// returned. EZ80_MODBUS_PLUS, MODULO_DRIVER, SELRIVO_SERIAL_FLASH and any protocol without
        /// a branch always get null.
        /// </summary>
        internal static ProtocolSlaveOperation MatchProtocolMessage(Protocols protocol, byte[] buffer, int len)
        {
            ProtocolSlaveOperation process = null;
            if ((process == null) && (protocol == Protocols.MODBUS_RTU))
            {
                process = ModbusRTUProtocol.MatchSlaveMessage(buffer, len);
            }
            if ((process == null) && (protocol == Protocols.MODBUS_TCP))
            {
                process = ModbusTCPProtocol.MatchSlaveMessage(buffer, len);
            }
            if ((process == null) && (protocol == Protocols.EZ80_MODBUS))
            {
                process = eZ80Protocol.MatchSlaveMessage(buffer, len);
            }
            else if ((process == null) && (protocol == Protocols.SELRIVO_OVERIP))
            {
                process = SelriVoOverIPProtocol.MatchSlaveMessage(buffer, len);
            }
            else if ((process == null) && (protocol == Protocols.SELRIVO_SERIAL))
            {
                process = SelriVoSerialProtocol.MatchSlaveMessage(buffer, len);
            }

            return process;
        }





        /// <summary>
        /// Instanzia un messaggio del protocollo di risposta
        /// </summary>
        /// <param name="request">Richiesta a cui rispondere</param>
        /// <param name="error">Errore da riportare nella risposta</param>
        internal static ProtocolSlaveResponse CreateProtocolSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            // Returns null when the protocol has no branch here.
            ProtocolSlaveResponse response = null;
            if ((response == null) && (request.Protocol == Protocols.MODBUS_RTU))
            {
                response = ModbusRTUProtocol.CreateSlaveResponse(request, error);
            }
            if ((response == null) && (request.Protocol == Protocols.MODBUS_TCP))
            {
                response = ModbusTCPProtocol.CreateSlaveResponse(request, error);
            }
            // Both EZ80 protocols share eZ80Protocol's response builder here, although
            // MatchProtocolMessage matches only EZ80_MODBUS requests.
            if ((response == null) && ((request.Protocol == Protocols.EZ80_MODBUS) || (request.Protocol == Protocols.EZ80_MODBUS_PLUS)))
            {
                response = eZ80Protocol.CreateSlaveResponse(request, error);
            }
            else if ((response == null) && (request.Protocol == Protocols.SELRIVO_OVERIP))
            {
                response = SelriVoOverIPProtocol.CreateSlaveResponse(request, error);
            }
            else if ((response == null) && (request.Protocol == Protocols.SELRIVO_SERIAL))
            {
                response = SelriVoSerialProtocol.CreateSlaveResponse(request, error);
            }
            
            return response;
        }


    }
}
