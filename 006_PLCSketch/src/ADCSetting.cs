/*
 * Describes one analog input channel: a name, the coefficients a and b of the equation Y=aX+b, the
 * sample unit, the sample range, calibration points, and the input kind that drives the rest.
 * Assigning Type fills in Ca, Cb, the unit and the range. SetDefault separately resets a, b and
 * Samples for that kind, so a full reset means assigning Type and then calling SetDefault. Formula
 * turns a and b into the 16-bit forms abin and bbin and prints them as an equation. Clone copies
 * an instance through the binary serializer, and a small struct of compiler counters with a Reset
 * sits alongside.
 */
using System;
using System.Text;
using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
  public class ADCSetting:ICloneable
  {
    /// <summary>
    /// Flag-style bit values. INPUT_ALL covers only the low 12 bits, so it does not include
    /// INPUT_DIGITAL (0x8000).
    /// </summary>
    /// <summary>
    /// Default sensor (EU ID of Library.CreateEUs) a board sets on its inputs for each input kind:
    /// the voltmeter and 0-10000 ohm meter, else the first sensor compatible with that input.
    /// </summary>
    public enum ADCUMInternalID { V = 100, mA = 60, R1700 = 23, R10000 = 201 }

    /// <summary>
    /// Each member is a single bit. TypeName builds a resource key from the value as four hex
    /// digits, e.g. INPUT_420mA gives ADC_TYPE_0002 and INPUT_DIGITAL gives ADC_TYPE_8000.
    /// </summary>
    public enum ADCChannelType
    {
      INPUT_010V = 0x0001,
      INPUT_420mA = 0x0002,
      INPUT_R100 = 0x0004,
      INPUT_R1600 = 0x0008,
      INPUT_R1700 = 0x0010,
      INPUT_R10000 = 0x0020,
      INPUT_R55000 = 0x0040,
      INPUT_0_65535=0x0080,
      INPUT_RESERVERD3 = 0x0100,
      INPUT_DIGITAL = 0x8000,
      INPUT_ALL = 0xFFF
    }

    public bool TuneCorrect;

    [BinSerializable(0)]
    public string Name;

    [BinSerializable(1)]
    public float a;

    [BinSerializable(2)]
    public float b;

    [BinSerializable(3)]
    public bool AvgRemote;

    [BinSerializable(4)]
    public string UMSample;

    [BinSerializable(5)]
    public float MinSample;

    [BinSerializable(6)]
    public float MaxSample;

    [BinSerializable(7)]
    public float[] Samples;


    /// <summary>
    /// Filled only by the Type setter, and every case there leaves Cb at 0. Both stay 0 until Type
    /// is first assigned.
    /// </summary>
    public float Ca;
    public float Cb;

    /// <summary>
    /// Stays at its default 0, which matches no member, until Type is assigned; the constructor
    /// doesn't set it.
    /// </summary>
    ADCChannelType m_type;
    [BinSerializable(8)]

    public ADCChannelType Type
    {
      get
      {
        return m_type;
      }
      // The value is stored before the switch, so it is kept even for kinds with no case
      // (INPUT_R100, INPUT_RESERVERD3, INPUT_DIGITAL, INPUT_ALL). For those kinds, Ca, Cb,
      // UMSample and the range keep whatever they held before.
      set
      {
        m_type = value;
        switch (m_type)
        {
          case ADCChannelType.INPUT_010V:
            Ca = 6553.5f;
            Cb = 0;
            UMSample = "Volt";
            MinSample = 0;
            MaxSample = 10;
            break;
          case ADCChannelType.INPUT_420mA:
            Ca = 3145.68f;
            Cb = 0;
            UMSample = "mA";
            MinSample = 4;
            MaxSample = 20;
            break;

          case ADCChannelType.INPUT_R1600:
            Ca = 40.222763f;
            Cb = 0;
            UMSample = "Ohm";
            MinSample = 0;
            MaxSample = 1600;
            break;
          case ADCChannelType.INPUT_R1700:
            Ca = 36.896206f;
            Cb = 0;
            UMSample = "Ohm";
            MinSample = 0;
            MaxSample = 1700;
            break;
          case ADCChannelType.INPUT_R10000:
            Ca = 6.45267f;
            Cb = 0;
            UMSample = "Ohm";
            MinSample = 0;
            MaxSample = 10000;
            break;
          case ADCChannelType.INPUT_R55000:
            Ca = 1.1308f;
            Cb = 0;
            UMSample = "Ohm";
            MinSample = 0;
            MaxSample = 55000;
            break;
          case ADCChannelType.INPUT_0_65535:
            // Integer division, so Ca becomes exactly 1.
            Ca = 65535 / 65535;
            Cb = 0;
            UMSample = "";
            MinSample = 0;
            MaxSample = 65535;
            break;


        }
      }
    }

    public string TypeName()
    {
      return App.Resources.GetString("ADC_TYPE_" + String.Format("{0:X4}", (int)Type));
        
    }


    public static string TypeName(ADCChannelType type)
    {
       return App.Resources.GetString("ADC_TYPE_" + String.Format("{0:X4}", (int)type));
      
    }

    /// <summary>
    /// Prints the equation from the rounded 16-bit forms rather than from a and b, so it shows what
    /// survives encoding. Example: a=1.25 and b=-3 give abin 16384, aa 1.25 and "Y=1.2500000X-3";
    /// a=1 and b=0 give "Y=X". A zero offset adds nothing to the string.
    /// </summary>
    public string Formula()
    {
      string result = "Y=";

      float aa = 1f + abin / (65536f);
      float bb = bbin;
      if (aa != 1)
        result += String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:##0.0000000#}X", aa);
      else
        result += "X";

      if (bb > 0)
        result += String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "+{0:##0}", bb);

      if (bb < 0)
        result += String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:##0}", bb);
      return result;
    }

    /// <summary>
    /// Restores a=1, b=0 and a default set of calibration points for the current Type, with two,
    /// three or four points depending on the kind. Kinds without a case keep their a, b and Samples
    /// untouched.
    /// </summary>
    public void SetDefault()
    {
      switch (Type)
      {
        case ADCChannelType.INPUT_010V:
          a = 1;
          b = 0;
          Samples = new float[4];
          Samples[0] = 1;
          Samples[1] = 4.5f;
          Samples[2] = 6.5f;
          Samples[3] = 9;
          break;
        case ADCChannelType.INPUT_420mA:
          a = 1;
          b = 0;
          Samples = new float[2];
          Samples[0] = 5;
          Samples[1] = 12;
          break;

        case ADCChannelType.INPUT_R1600:
          a = 1;
          b = 0;
          Samples = new float[4];
          Samples[0] = 500;
          Samples[1] = 1000;
          Samples[2] = 1200;
          Samples[3] = 1500;
          break;
        case ADCChannelType.INPUT_R1700:
          a = 1;
          b = 0;
          Samples = new float[4];
          Samples[0] = 500;
          Samples[1] = 1000;
          Samples[2] = 1200;
          Samples[3] = 1500;
          break;
        case ADCChannelType.INPUT_R10000:
          a = 1;
          b = 0;
          Samples = new float[3];
          Samples[0] = 3000;
          Samples[1] = 5000;
          Samples[2] = 7000;
          break;
        case ADCChannelType.INPUT_R55000:
          a = 1;
          b = 0;
          Samples = new float[4];
          Samples[0] = 3900;
          Samples[1] = 12000;
          Samples[2] = 33000;
          Samples[3] = 50000;
          break;
        case ADCChannelType.INPUT_0_65535:
          a = 1;
          b = 0;
          Samples = new float[2];
          Samples[0] = 0;
          Samples[1] = 32767;
          break;
      }
    }

    /// <summary>
    /// Encodes a as a signed 16-bit difference from 1 in units of 1/65536: a=1.25 gives 16384 and
    /// a=0.5 gives -32768. Any a outside 0.5 (inclusive) to 1.5 (exclusive) gives 0, which Formula
    /// then shows as a plain X.
    /// </summary>
    public short abin
    {
      get
      {
        if ((a >= 0.5f) && (a < 1.5f))
          return (short)Math.Round(((float)((a - 1) * 65536f)), 0);
        else
          return 0;
      }
    }

    /// <summary>
    /// b is rounded to an integer if it fits a short, otherwise the result is 0. Math.Round rounds
    /// halves to even by default, so 2.5 gives 2.
    /// </summary>
    public short bbin
    {
      get
      {
        if ((b >= -32768) && (b <= 32767))
          return (short)Math.Round(b, 0);
        else
          return 0;
      }
    }


    /// <summary>
    /// Sets a 0 to 10 range with two points and the placeholder unit "UM"; Type is not assigned
    /// here.
    /// </summary>
    public ADCSetting()
      : base()
    {
      a = 1;
      b = 0;
      Samples = new float[2];
      Samples[0] = 0;
      MinSample = 0;
      Samples[1] = 10;
      MaxSample = 10;
      UMSample = "UM";
      Name = "";

    }

    #region ICloneable Members

    /// <summary>
    /// The stream must be rewound to 0 after writing so that Deserialize reads from the start.
    /// </summary>
    public object Clone()
    {
      MemoryStream MS = new MemoryStream();
      BinarySerializer CP = new BinarySerializer();
      CP.Serialize(MS, this);
      MS.Position = 0;
      ADCSetting res = (ADCSetting)CP.Deserialize(MS);
      MS.Close();
      return res;
    }

    #endregion
  }
  
  /// <summary>
  /// Counters filled elsewhere; Reset zeroes all seven fields. Because this is a struct, calling
  /// Reset on a copy leaves the original's counts unchanged.
  /// </summary>
  public struct CompilerDiagnostic
  {
    public int TotalScheduledModules;
    public int MaxScheduledModules;
    public int TotalScheduledModuleTypes;
    public int MaxScheduledModuleTypes;
    public int TotalWorkingBufferFilled;
    public int TotalBackupWorkingBufferFilled;
    public int TotalSetpointBufferFilled;

    public void Reset()
    { 
      TotalScheduledModules = 0;
      TotalScheduledModuleTypes = 0;
      TotalBackupWorkingBufferFilled = 0;
      TotalWorkingBufferFilled = 0;
      TotalSetpointBufferFilled = 0;
      MaxScheduledModules = 0;
      MaxScheduledModuleTypes = 0;
    }
  }
}
