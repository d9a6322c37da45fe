using System;
using System.Security.Cryptography;

namespace Telbebex.Hardware.USB.Classes.Messaging
{
    /// <summary>
    /// One query to the dongle: a function and its random 8-byte parameter, and for the computing
    /// functions the 8 bytes the dongle must answer. The reply's value is copied into Parameter and
    /// its version into Version.
    /// </summary>
    internal class DongleQuery
    {
        private const int ValueLength = 8;
        private static readonly RNGCryptoServiceProvider m_Rng = new RNGCryptoServiceProvider();

        public DongleQuery(DongleValues dongleFunction)
        {
            DongleFunction = dongleFunction;
            Parameter = new byte[ValueLength];
            Version = new byte[2];
            lock (m_Rng)
                m_Rng.GetBytes(Parameter);

            // The query is the function code followed by the parameter.
            Query = new byte[ValueLength + 1];
            Query[0] = (byte)dongleFunction;
            Array.Copy(Parameter, 0, Query, 1, ValueLength);
            ResultAfterFunc = ComputeResult(dongleFunction, Parameter);
        }

        public DongleValues DongleFunction { get; }

        public byte[] Query { get; }

        public byte[] Parameter { get; }

        /// <summary>
        /// The answer the dongle must give, or null for the functions whose answer is not computed
        /// from the parameter.
        /// </summary>
        public byte[] ResultAfterFunc { get; }

        public byte[] Version { get; }

        /// <summary>
        /// Works the function out on the parameter. The 8 bytes are read as one unsigned number,
        /// most significant byte first.
        /// </summary>
        private static byte[] ComputeResult(DongleValues dongleFunction, byte[] parameter)
        {
            var result = new byte[ValueLength];
            ulong number = 0;
            for (int i = 0; i <= ValueLength - 1; i++)
                number = (number << 8) | parameter[i];

            switch (dongleFunction)
            {
                case DongleValues.RotateLeft:
                    for (int i = 0; i <= ValueLength - 1; i++)
                        result[i] = parameter[(i + 1) % ValueLength];
                    return result;

                case DongleValues.RotateRight:
                    for (int i = 0; i <= ValueLength - 1; i++)
                        result[i] = parameter[(i + ValueLength - 1) % ValueLength];
                    return result;

                case DongleValues.DigitDouble:
                    for (int i = 0; i <= ValueLength - 1; i++)
                        result[i] = (byte)(parameter[i] << 1);
                    return result;

                case DongleValues.IncreaseWithParameter:
                    number = number + 1;
                    break;

                case DongleValues.DecreaseWithParameter:
                    number = number - 1;
                    break;

                case DongleValues.Negative:
                    number = ~number + 1;
                    break;

                default:
                    return null;
            }

            for (int i = ValueLength - 1; i >= 0; i--)
            {
                result[i] = (byte)number;
                number >>= 8;
            }
            return result;
        }
    }
}
