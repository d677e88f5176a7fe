/*
 * Reads length-prefixed strings and IPv4 addresses from raw byte arrays at a given offset.
 */
using System;
using System.Net;
using System.Text;

namespace AlleVia.Common.Extensions
{
    public static class ByteExtension
    {
        public static string ReadStringWithLength32(this byte[] bytes, int startIndex, Encoding encoding)
        {
            if (bytes == null)
                throw new ArgumentNullException(nameof(bytes));

            // The bounds check covers only the 4-byte prefix. A declared length that runs past the
            // array makes GetString throw.
            if (startIndex < 0 || startIndex > bytes.Length - 4)
                throw new ArgumentException("Start index cannot be less than zero or greater than size of bytes minus 4 (for the always present lenght of string", nameof(startIndex));

            // BitConverter uses machine byte order. On little-endian hardware, {3,0,0,0,x,y,z} at
            // index 0 gives length 3, and bytes 4 to 6 are decoded.
            int lenght = BitConverter.ToInt32(bytes, startIndex);
            return encoding.GetString(bytes, startIndex += 4, lenght);
        }

        public static IPAddress ReadIPAddressIPv4(this byte[] bytes, int startIndex)
        {
            if (bytes == null)
                throw new ArgumentNullException(nameof(bytes));

            if (startIndex < 0 || startIndex > bytes.Length - 4)
                throw new ArgumentException("Start index cannot be less than zero or greater than size of bytes minus 4 (for the lenght of IPAddress)", nameof(startIndex));

            return IPAddress.Parse(
                $"{bytes[startIndex]}.{bytes[startIndex + 1]}.{bytes[startIndex + 2]}.{bytes[startIndex + 3]}");
        }

    }
}
