/*
 * Converts unsigned 32- and 64-bit integers to and from base-64 text, most significant digit
 * first, with digits 0-9, A-Z, a-z, then '_' and '@' for the values 0 to 63. Encoding drops
 * leading zero digits and decoding shifts in six bits per character, so strings made by ToBase64
 * decode back to the same number.
 */
namespace Evdavik.DropZone
{
    public static class Base64Converter
    {
        private static string alphabet = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_@";


        private static uint IndexOf(char c)
        {
            // Picks the character's 16-code block: 48 holds the digits, 64 holds '@' and A-O, 80
            // holds P-Z and '_', and the rest count as lowercase letters.
            switch (c & 0xF0)
            {
                case 48:
                    return (uint)(c - 48);
                case 64:
                    if (c == '@') return 63;
                    return (uint)(10 + (c - 65));
                case 80:
                    if (c == '_') return 62;
                    return (uint)(10 + (c - 65));
                default:
                    return (uint)(36 + (c - 97));
            }
        }

        public static string ToBase64(uint n)
        {
            char[] array = new char[6];
            // Fills the buffer from the end; six characters hold 36 bits, enough for any uint.
            // Example: 100 gives 'a' (100 & 63 = 36), then '1' (100 >> 6), so "1a"; zero yields an
            // empty string.
            int num = 6;
            while (n > 0)
            {
                num--;
                array[num] = alphabet[(int)(n & 63u)];
                n >>= 6;
            }

            return new string(array, num, 6 - num);
        }

        public static string ToBase64(ulong n)
        {
            char[] array = new char[11];
            int num = 11;
            while (n > 0)
            {
                num--;
                array[num] = alphabet[(int)(n & 63u)];
                n >>= 6;
            }

            return new string(array, num, 11 - num);
        }

        public static uint FromBase64ToUInt(string s)
        {
            uint num = 0;
            // Example: "1a" gives (1 << 6) | 36 = 100; an empty string gives 0, and characters
            // past the sixth push earlier bits out of the result.
            for (int i = 0; i < s.Length; i++)
            {
                num <<= 6;
                num |= IndexOf(s[i]);
            }

            return num;
        }

        public static uint FromBase64ToUInt(char c1, char c2)
        {
            return (IndexOf(c1) << 6) | IndexOf(c2);
        }

        public static uint FromBase64ToUInt(char c)
        {
            return IndexOf(c);
        }

        public static ulong FromBase64ToUInt64(string s)
        {
            ulong num = 0;
            for (int i = 0; i < s.Length; i++)
            {
                num <<= 6;
                num |= IndexOf(s[i]);
            }

            return num;
        }
    }
}
