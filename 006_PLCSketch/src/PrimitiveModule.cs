/*
 * Holds one module's binary-serializable configuration: a configuration byte buffer, default
 * setpoints, and the addresses, lengths and references of its configuration, setpoint, working and
 * backup working buffers. Each tagged field carries a numeric BinSerializable id under the CFG_V01
 * file version. Reset clears the address, length and reference fields while keeping the buffers,
 * status, execution order and reserved values.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
  //===================================================================================

  [FileVersion("CFG_V01")]
  public class PrimitiveModule
  {
    [BinSerializable(200)]
    public Byte ISC;    //status
    [BinSerializable(202)]
    public int WBBufferAddressRef;    //reference
    [BinSerializable(203)]
    public int NVWBBufferAddressRef;  //reference
    [BinSerializable(204)]
    public int ExecutionOrder;
    [BinSerializable(205)]
    public bool boolReserved1;
    [BinSerializable(206)]
    public bool boolReserved2;
    [BinSerializable(207)]
    public bool boolReserved3;
    [BinSerializable(208)]
    public int intReserved4;
    //----------------------
    [BinSerializable(210)]
    public Byte[] ConfigurationBuffer;
    [BinSerializable(212)]
    public int SetpointsBufferAddressRef;
    [BinSerializable(213)]
    public int ConfigurationBufferAddress;
    [BinSerializable(214)]
    public int SetpointsBufferAddress;
    [BinSerializable(215)]
    public int WorkingBufferAddress;
    [BinSerializable(216)]
    public int BackupWorkingBufferAddress;
    [BinSerializable(217)]
    public int ConfigurationBufferLen;
    [BinSerializable(219)]
    public int WorkingBufferLen;
    [BinSerializable(220)]
    public int BackupWorkingBufferLen;
    [BinSerializable(221)]
    public int SetpointsBufferReference;
    [BinSerializable(222)]
    public int WorkingBufferReference;
    [BinSerializable(223)]
    public int BackupWorkingReference;
    //----------------------
    [BinSerializable(224)]
    public Byte[] DefaultSetpointBuffer;
    /// <summary>
    /// Carries no BinSerializable tag, unlike the fields above it.
    /// </summary>
    public Byte[] FieldSetpointBuffer;
    //----------------------
    public int SetpointsBufferLen { get { return DefaultSetpointBuffer != null ? DefaultSetpointBuffer.Length : 0; } }
    //========================================================
    public void Reset()
    {
      // Zeroes only address, length and reference fields; ISC, ExecutionOrder, the reserved
      // values, WBBufferAddressRef, NVWBBufferAddressRef and all byte buffers keep their values.
      SetpointsBufferReference = 0;
      SetpointsBufferAddressRef = 0;
      WorkingBufferReference = 0;
      BackupWorkingReference = 0;
      WorkingBufferAddress = 0;
      ConfigurationBufferAddress = 0;
      SetpointsBufferAddress = 0;
      BackupWorkingBufferAddress = 0;
      // No setpoint length is cleared here, because SetpointsBufferLen is computed from
      // DefaultSetpointBuffer (0 when it is null) and follows that buffer.
      ConfigurationBufferLen = 0;
      BackupWorkingBufferLen = 0;
      WorkingBufferLen = 0;
    }
    //========================================================
  }
}
