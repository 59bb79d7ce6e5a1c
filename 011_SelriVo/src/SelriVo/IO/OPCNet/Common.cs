using System;
using System.ServiceModel;
using System.Runtime.Serialization;

namespace SelriVo.IO.OPCNet
{
    /// <summary>
    /// The numeric values are part of the wire contract and are repeated in the service client's
    /// OPCNetTypeCode, so a change must be made in both places.
    /// </summary>
    [DataContract()]
    public enum OPCNetTypeCode {
        [EnumMember()]Empty = 0,
        [EnumMember()]Boolean = 3,
        [EnumMember()]SByte = 5,
        [EnumMember()]Byte = 6,
        [EnumMember()]Int16 = 7,
        [EnumMember()]UInt16 = 8,
        [EnumMember()]Int32 = 9,
        [EnumMember()]UInt32 = 10,
        [EnumMember()]Int64 = 11,
        [EnumMember()]UInt64 = 12,
        [EnumMember()]Single = 13,
        [EnumMember()]Double = 14,
        [EnumMember()]DateTime = 16,
        [EnumMember()]String = 18,
        /// <summary>
        /// The 24-bit integers and the byte array have codes of 100 and above, apart from the
        /// standard type codes below them.
        /// </summary>
        [EnumMember()]Int24 = 100,
        [EnumMember()]UInt24 = 101,
        [EnumMember()]ByteArray = 200,
        // Names of the same codes used by other versions of the callers (not part of the contract).
        EMPTY = Empty, BYTE = Byte, UNSIGNED_INT8 = Byte, SBYTE = SByte, SHORT = Int16, INT16 = Int16, Integer2 = Int16,
        SWORD = UInt16, UINT = UInt16, UNSIGNED_INT16 = UInt16, Unsigned2 = UInt16, INT24 = Int24, UINT24 = UInt24,
        INT32 = Int32, UINT32 = UInt32, UNSIGNED_INT32 = UInt32, INT64 = Int64, UNSIGNED_INT64 = UInt64,
        REAL = Single, SINGLE = Single, DOUBLE = Double, OPCNetBytes = ByteArray,
        VTFloat = Double, VTBoolean = Boolean,
        VT_BOOL = Boolean, VT_BSTR = String, VT_UI1 = Byte, VT_I1 = SByte, VT_I2 = Int16, VT_UI2 = UInt16, VT_IL = Int24,
        VT_UIL = UInt24, VT_I4 = Int32, VT_UI4 = UInt32, VT_I8 = Int64, VT_UI8 = UInt64, VT_R4 = Single, VT_BUFFER = ByteArray, ANYTYPE = Empty
    }

    public enum OPCNetCreateResults
    {
        Success,
        Failed,
        UnknownItemID,
        None = Success,
        AllDone = Success
    }

    /// <summary>
    /// Readable is zero, so a HasFlag or bitwise test for it always succeeds.
    /// </summary>
    public enum AccessRights
    {
        Readable = 0,
        Writeable = 1
    }

    /// <summary>
    /// Values are serialized by member name and order, and the client copy numbers them 0 to 8, so
    /// new members go at the end.
    /// </summary>
    [DataContract()]
    public enum OPCNetWriteResult
    {
        [EnumMember()]Success,
        [EnumMember()]Failed,
        [EnumMember()]UnknownItemID,
        [EnumMember()]BadRights,
        [EnumMember()]TimeoutError,
        [EnumMember()]BadCRC,
        [EnumMember()]BadData,
        [EnumMember()]DataOutOfLimits,
        [EnumMember()]BadChannel,
        Ok = Success,
        Write = Failed
    }

    public enum OPCNetReadResult
    {
        Success,
        Failed,
        UnknownItemID,
        TimeoutError,
        BadCRC,
        BadChannel,
        Good = Success,
        OPCNetSuccess = Success,
        OPCNetErrNotFound = UnknownItemID,
        Timeout = TimeoutError,
        Crc = BadCRC,
        Read = Failed
    }

    /// <summary>
    /// Good is 0xC0 and Uncertain is 0x40, so test quality through Qualitymask and compare the
    /// result instead of testing single flags. For example, 0xD4 &amp; Qualitymask gives Good and
    /// 0xD4 &amp; SubStatusMask gives 0x14, EGUExceeded.
    /// </summary>
    [Flags]
    public enum Quality : short
    {
        /// <summary>
        /// 0xC0: Quality bit mask -- Good
        /// </summary>
        Good = 192,
        /// <summary>
        /// 0x00: Quality bit mask -- Bad
        /// </summary>
        Bad = 0,
        /// <summary>
        /// 0x40: Quality bit mask -- Uncertain
        /// </summary>
        Uncertain = 64,
        /// <summary>
        /// 0x20: Quality bit mask -- initial data not received
        /// </summary>
        WaitingForInitialData = 32,
        /// <summary>
        /// 0x14: Alarm mask -- Engineering limit exceeded
        /// </summary>
        EGUExceeded = 20,
        /// <summary>
        /// 0x0C: Alarm mask -- Device failure alarm
        /// </summary>
        DeviceFailure = 12,
        /// <summary>
        /// 0x18: Alarm mask -- out of communication
        /// </summary>
        COMFailure = 24,
        /// <summary>
        /// 0x04: Alarm mask -- Configuration error
        /// </summary>
        ConfigError = 4,
        /// <summary>
        /// 0x1C: Alarm mask -- out of service
        /// </summary>
        OutOfService = 28,
        /// <summary>
        /// 0x50: Quality bit mask -- Sensor calibration error
        /// </summary>
        SensorCal = 80,
        /// <summary>
        /// 0x10: Quality bit mask -- Sensor failure alarm
        /// </summary>
        SensorFailure = 16,
        /// <summary>
        /// 0xC0: Quality bit mask
        /// </summary>
        Qualitymask = Good,
        /// <summary>
        /// 0x3C: SUB Status bit mask
        /// </summary>
        SubStatusMask = 60,
        /// <summary>
        /// 0x3F: LIMIT Status bit mask
        /// </summary>
        SubStatusLimMask = 63,
        /// <summary>
        /// 0x08: Quality bit mask -- Remote object is NOT logged in
        /// </summary>
        NotConnected = 8,
        /// <summary>
        /// 0x01: Limit bit mask -- Low limited
        /// </summary>
        OPCLimitLow = 1,
        /// <summary>
        /// 0x02: Limit bit mask -- High limited
        /// </summary>
        OPCLimitHigh = 2,
        GoodNonSpecific = Good,
        BadConfigurationError = ConfigError,
        QualityAccessDenied = Bad,
        GOOD = Good, BAD = Bad
    }
}
