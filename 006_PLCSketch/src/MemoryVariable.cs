/*
 * Read-write memory variable with a textual default value, which it turns into the byte buffer
 * used to initialise the variable. Its constructor runs after Variable's, so the INT16 type, short
 * range and writeable flag replace the base defaults, and subclasses such as AlarmVariable
 * override them again. GetDefaultBuffer splits DefaultValue on ';' and encodes each item by the
 * element type into a buffer sized by ByteLen. It reports parse failures through its out flag
 * instead of throwing. Clone copies through a serializer round trip.
 */
using System;
using System.Text;
using System.IO;

using LorleLor.Serialization;

using RalroVio.Controls;

namespace PLCSketch
{
    /// <summary>
    /// Summary description for MemoryVariable.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MemoryVariable : Variable
    {
        public MemoryVariable()
        {
            DefaultValue = "";

            MemoryType = MemoryTypes.VOLATILE;
            Protected = false;
            Writeable = true;
            // Setting Type through the property also recomputes Len for this non-array type, so
            // later code that reads Len sees the INT16 size.
            Type = Pin.Types.INT16;
            // This range matches INT16. A subclass that changes Type keeps these limits unless it
            // sets them again.
            MinValue = short.MinValue;
            MaxValue = short.MaxValue;
        }

        /// <summary>
        /// Valore predefinito da assegnare in avvio
        /// </summary>
        [BinSerializable(100)]
        public string DefaultValue;

        /// <summary>
        /// Override del metodo per la copia del valore da una variabile all'altra
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            MemoryStream s = new MemoryStream();
            BinarySerializer bin = new BinarySerializer();
            bin.Serialize(s, this);
            // Rewind before reading, otherwise Deserialize would start at the end of the freshly
            // written data.
            s.Position = 0;

            MemoryVariable v = (MemoryVariable)bin.Deserialize(s);
            s.Close();
            return v;
        }

        /// <summary>
        /// Calcola e restituisce il buffer da assegnare a questa variabile in fase di inizializzazione.
        /// Il parametro in ingresso restituisce se ci sono stati errori di conversione.        
        /// </summary>
        /// <param name="error">True se ci sono errori di conversione</param>
        /// <returns>Buffer da usare per l'inizializzazione della variabile. Nullo se non ci sono valori predefiniti</returns>
        public byte[] GetDefaultBuffer(out bool error)
        {
            error = false;

            // An empty default means there is nothing to initialise, so the caller gets null with
            // error still false.
            if (DefaultValue == "")
            {
                return null;
            }

            // Only array types that also carry all STRUCT bits are rejected here. A plain STRUCT
            // passes, matches no case below and gets an all-zero buffer.
            if ((this.Type & Pin.Types.ARRAY) != 0)
            {
                // stringa e array non previsti
                if ((this.Type & Pin.Types.STRUCT) == Pin.Types.STRUCT)
                {
                    return null;
                }
            }

            // ByteLen already multiplies by Len for arrays, so the buffer spans every element, and
            // bytes not written stay zero.
            int li_BufferLen = this.ByteLen;
            byte[] lab_Buffer = new byte[li_BufferLen];
            Array.Clear(lab_Buffer, 0, li_BufferLen);

            // Split yields at most Len items. For an INT16 array with Len 3, "1;-2;300" gives
            // three items written at byte offsets 0, 2 and 4.
            string[] ls_Elements = DefaultValue.Split(new char[] { ';' }, this.Len);
            if (ls_Elements != null)
            {
                try
                {
                    // Byte offset of the next element; each case advances it by the width it
                    // wrote.
                    int li_Count = 0;

                    for (int li_j = 0; li_j < ls_Elements.Length; li_j++)
                    {
                        // Masking with STRUCT drops the ARRAY flag, so an array switches on its
                        // element type.
                        switch ( this.Type &  Pin.Types.STRUCT)
                        {
                            case Pin.Types.DIGITAL: 
                            {
                                // A digital default is stored as one unsigned byte, so "1" becomes
                                // 0x01.
                                lab_Buffer[li_Count] = Convert.ToByte(ls_Elements[li_j]);
                                li_Count++;
                            }
                            break;
                            case Pin.Types.INT8 : 
                            {
                                // The signed value is cast so its two's-complement bits are kept:
                                // "-1" becomes 0xFF.
                                lab_Buffer[li_Count] = (byte)Convert.ToSByte(ls_Elements[li_j]);
                                li_Count++;
                            }
                            break;
                            
                            case Pin.Types.UINT8 : 
                            {
                                lab_Buffer[li_Count] = Convert.ToByte(ls_Elements[li_j]);
                                li_Count++;
                            }
                            break;

                            case Pin.Types.INT16 : 
                            {
                                // BitConverter gives the bytes in the machine's byte order, and
                                // both are copied at the current offset.
                                Array.Copy(BitConverter.GetBytes(Convert.ToInt16(ls_Elements[li_j])), 0,
                                    lab_Buffer, li_Count, 2);
                                li_Count += 2;
                            }
                            break;
                            case Pin.Types.UINT16 : 
                            {
                                Array.Copy(BitConverter.GetBytes(Convert.ToUInt16(ls_Elements[li_j])), 0,
                                    lab_Buffer, li_Count, 2);
                                li_Count += 2;
                            }
                            break;

                            case Pin.Types.INT24 : 
                            {
                                // Only the first three of the four bytes from BitConverter are
                                // kept. On a little-endian machine these are the low bytes, so
                                // 70000 is stored as 0x70 0x11 0x01.
                                Array.Copy(BitConverter.GetBytes(Convert.ToInt32(ls_Elements[li_j])), 0,
                                    lab_Buffer, li_Count, 3);
                                li_Count += 3;
                            }
                            break;
                            case Pin.Types.UINT24 : 
                            {
                                Array.Copy(BitConverter.GetBytes(Convert.ToUInt32(ls_Elements[li_j])), 0,
                                    lab_Buffer, li_Count, 3);
                                li_Count += 3;
                            }
                            break;

                            case Pin.Types.INT32 : 
                            {
                                Array.Copy(BitConverter.GetBytes(Convert.ToInt32(ls_Elements[li_j])), 0,
                                    lab_Buffer, li_Count, 4);
                                li_Count += 4;
                            }
                            break;
                            case Pin.Types.UINT32 : 
                            {
                                Array.Copy(BitConverter.GetBytes(Convert.ToUInt32(ls_Elements[li_j])), 0,
                                    lab_Buffer, li_Count, 4);
                                li_Count += 4;
                            }
                            break;

                            case Pin.Types.FLOAT32 : 
                            {
                                // The invariant culture makes "1.5" parse with a dot whatever the
                                // machine's locale.
                                Array.Copy(BitConverter.GetBytes(Convert.ToSingle(ls_Elements[li_j], System.Globalization.NumberFormatInfo.InvariantInfo)), 0,
                                    lab_Buffer, li_Count, 4);
                                li_Count += 4;
                            }
                            break;
                        }
                    }
                }
                catch
                {
                    // Any parse or range failure, such as "300" for UINT8 or an empty item from
                    // ";;", ends the loop. The partly filled buffer is still returned, with error
                    // set.
                    error = true;
                }
            }
            return lab_Buffer;
        }
    }
}
