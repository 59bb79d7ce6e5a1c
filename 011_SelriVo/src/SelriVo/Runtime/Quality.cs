using System;
using System.Runtime.CompilerServices;

namespace SelriVo.Runtime
{

    #region Quality constants

    /// <summary>
    /// Follows the OPC DA quality byte: bits 0xC0 give Good, Uncertain or Bad, the middle bits a
    /// substatus and the low two bits the limit. Test the main status through Qualitymask, e.g.
    /// 0x55 &amp; 0xC0 = 0x40, Uncertain.
    /// </summary>
    [Flags]
    public enum Quality : short
    {
        /** Quality Constants */
        Good = 0xC0,
        /// <summary>
        /// Zero, so HasFlag(Bad) is always true. Compare the masked value instead.
        /// </summary>
        Bad = 0x00,
        Uncertain = 0x40,
        /// <summary>
        /// Masks to 0x00, so it counts as Bad.
        /// </summary>
        WaitingForInitialData = 0x20,

        /* Value is derived from sensor that is operating out of
         *  desired range, which has not failed. Value is output clamped.
         * Permissable Limit Status */
        EGUExceeded = Uncertain | SensorFailure | ConfigError,

        /* Value is derived from sensor that is operating without
        * required periodic adjustment, but which is within permissable time interval
        * for operation without periodic adjustment.
        * Calibration Status subject to Method Status of 01 - Good manual or 10 - good Local override*/
        SensorCal = Uncertain | SensorFailure,

        /** Device Status */
        DeviceFailure = 0x0C,
        /* Communications have failed. However, last known value is available. Note that the
        * 'age' of the value may be determined from the associated ItemTimestamp*/
        COMFailure = 0x18,
        ConfigError = 0x04,
        /* Block has not been initialized e.g. context block output.*
        * Block is off scan, is locked, has alarms disabled, has bad configuration. See LSB bits */

        OutOfService = 0x1C,
        SensorFailure = 0x10,
        /// <summary>
        /// Same value as Good.
        /// </summary>
        Qualitymask = 0xC0,
        NotConnected = 0x08,

        /* LSB Low Limited */
        OPCLimitLow = 0x01,
        /* LSB High Limited */
        OPCLimitHigh = 0x02
    }
    #endregion
}
