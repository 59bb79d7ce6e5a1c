namespace RalroVio
{
    /// <summary>
    /// Key-code constants compared against KeyPressEventArgs.KeyChar. DIGIT_Z and DIGIT_F are
    /// derived from their lowercase forms by shifting the offset from 'a' onto 'A'.
    /// </summary>
    class AsciiKeys
    {
        public const char ENTER = '\r';
        public const char ESC = ((char)27);
        public const char TAB = '\t';
        public const char BACKSPACE = '\b';

        public const char DIGIT_0 = '0';
        public const char DIGIT_1 = '1';
        public const char DIGIT_9 = '9';

        public const char DIGIT_a = 'a';
        public const char DIGIT_z = 'z';

        public const char DIGIT_A = 'A';
        public const char DIGIT_Z = (char)(DIGIT_z - 'a' + 'A');

        public const char DIGIT_f = 'f';
        public const char DIGIT_F = (char)(DIGIT_f - 'a' + 'A');
    }
}
