namespace LorleLor.IO
{
    /// <summary>
    /// The driver codes under the names callers test IOException.ErrorCode with.
    /// </summary>
    public static class IOErrors
    {
        public const DriverErrors CannotOpenHWND = DriverErrors.DRIVER_E_PORTBUSY;
        public const DriverErrors NoCommunicationWithBoard = DriverErrors.DRIVER_E_PORTERROR;
        public const DriverErrors CannotOpenChannel = DriverErrors.DRIVER_E_NORESPONSE;
    }
}
