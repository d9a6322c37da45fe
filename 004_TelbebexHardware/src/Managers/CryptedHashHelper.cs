/*
 * Derives a signature string from a record's Serialization by hashing it with MD5, hashing a
 * selection of that digest's hex characters again, and Base64-encoding the result; IsHashValid
 * checks a stored signature by recomputing it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using Telbebex.Hardware.Services;
using Microsoft.VisualBasic;

namespace Telbebex.Hardware.Managers
{
    [global::Microsoft.VisualBasic.CompilerServices.StandardModule]
    internal sealed class CryptedHashHelper
    {
        internal static string ComputeHash(ICryptedFileStorable input)
        {
            string result;
            MD5 mD = new MD5CryptoServiceProvider();
            byte[] array = mD.ComputeHash(Encoding.ASCII.GetBytes(input.Serialization));
            result = string.Empty;
            // Formats all 16 digest bytes as two-digit lowercase hex, giving 32 characters.
            int num = 0;
            do
            {
                result += string.Format("{0:x2}", (array[num]));
                num++;
            }
            while (num <= 16 - 1);
            // Takes every fourth hex character (positions 4, 8, … 32, counted from 1) to form an
            // 8-character string, which is hashed again.
            array = mD.ComputeHash(Encoding.ASCII.GetBytes(Strings.Mid(result, 4, 1) + Strings.Mid(result, 8, 1) + Strings.Mid(result, 12, 1) + Strings.Mid(result, 16, 1) + Strings.Mid(result, 20, 1) + Strings.Mid(result, 24, 1) + Strings.Mid(result, 28, 1) + Strings.Mid(result, 32, 1)));
            result = string.Empty;
            int num2 = 0;
            do
            {
                result += string.Format("{0:x2}", (array[num2]));
                num2++;
            }
            while (num2 <= 16 - 1);
            // The second 32-character hex string is Base64-encoded from its ASCII bytes, giving 44
            // characters.
            return Convert.ToBase64String(Encoding.ASCII.GetBytes(result));
        }
        internal static bool IsHashValid(ICryptedFileStorable input, string hash)
        {
            // Exact, case-sensitive comparison against the freshly computed value.
            return ComputeHash(input).Equals(hash);
        }
    }
}
