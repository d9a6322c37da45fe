/*
 * Stores a signed, XOR-encoded text record inside a copy of an embedded image, starting at a fixed
 * byte offset, and reads it back. SaveToFile signs the record with CryptedHashHelper, creates the
 * file from the embedded resource if it is missing, writes the encoded signature and serialization
 * at the offset, and restores the file's last-write time. LoadFromFile decodes everything after
 * the offset with the same EncodeDecode routine. Read and write failures are swallowed: a failed
 * load returns an empty string and a failed save writes nothing.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using Telbebex.Hardware.Services;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Hardware.Managers
{
    [StandardModule]
    internal sealed class CryptedFileHelper
    {
        internal const string CacheFileName = "TelbebexBadge.png";
        /// <summary>
        /// Byte offset where the record starts in the cache file; writes and reads must use the
        /// same value or decoding returns garbage.
        /// </summary>
        private const int FileSeekPosition = 4301;

        internal static void SaveToFile(string path, ICryptedFileStorable input)
        {
            // The signature is computed from Serialization before writing, so the stored pair can
            // be checked later with IsHashValid.
            input.Signature = CryptedHashHelper.ComputeHash((ICryptedFileStorable)input);
            bool exists = File.Exists(path);
            if (!exists)
            {
                if (Directory.Exists(Path.GetDirectoryName(path)) == false)
                    Directory.CreateDirectory(Path.GetDirectoryName(path));

                // Extract embedded image badge:
                using (Stream stream = typeof(CryptedFileHelper).Assembly.GetManifestResourceStream(CacheFileName))
                {
                    // Without the embedded resource no file is created, so the method returns and
                    // nothing is saved.
                    if (stream != null)
                    {
                        using (var fs = File.Create(path))
                        {
                            stream.Seek(0, SeekOrigin.Begin);
                            stream.CopyTo(fs);
                        }
                    }
                    else
                    {
                        return;
                    }
                }
            }

            // Captured before the write and restored after it, so writing the record leaves the
            // file's last-write time unchanged.
            DateTime dateTime = File.GetLastWriteTime(path);

            // Signature and serialization are joined by a U+0001 character and encoded together as
            // one string.
            EncodeAndAppendDataToFile(path, string.Join("\x1", new string[]
			{
				input.Signature,
				input.Serialization
			}), FileSeekPosition);

            File.SetLastWriteTime(path, dateTime);
        }

        internal static string LoadFromFile(string path)
        {
            try
            {
                if (!File.Exists(path))
                    return string.Empty;

                // The decoded text still holds the signature, the separator and the serialization
                // together.
                return ReadDataFromFileAndDecode(path, FileSeekPosition).ToString();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                ProjectData.ClearProjectError();
            }
            return string.Empty;
        }

        /// <summary>
        /// Delete File
        /// </summary>
        /// <param name="path">The path</param>
        internal static void DeleteFile(string path)
        {
            // Clearing attributes such as read-only lets File.Delete succeed on such a file.
            if (File.Exists(path))
                File.SetAttributes(path, FileAttributes.Normal);

            // i counts attempts, and the loop runs while i is at most 5, giving up to six tries
            // with a 300 ms pause after each failure; once the file is gone, i is set to 5 and the
            // increment to 6 ends the loop.
            int i = 0;

            // Try To Delete Up To 6 Times:
            do
            {
                try
                {
                    if (File.Exists(path))
                        File.Delete(path);
                    else
                        i = 5;
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    Exception e = ex;
                    Thread.Sleep(300);
                    ProjectData.ClearProjectError();
                }
                i++;
            } while (i <= 5 + 1 - 1);
        }

        private static void EncodeAndAppendDataToFile(string path, object obj, int seekPosition)
        {
            if (path == null)
                throw new ArgumentNullException(nameof(path));

            try
            {
                // FileMode.Open needs the file to exist, which SaveToFile ensures; bytes are
                // written over the file from the offset on.
                using (var fs = new FileStream(path, FileMode.Open))
                {
                    using (var bw = new BinaryWriter(fs))
                    {
                        bw.Seek(seekPosition, SeekOrigin.Begin);
                        // For ASCII input each encoded character stays below 128 because the XOR
                        // key is at most 99, so it takes one byte in UTF-8 and reads back
                        // unchanged through the ASCII decoding in ReadDataFromFileAndDecode.
                        bw.Write(Encoding.UTF8.GetBytes(EncodeDecode(obj.ToString())));
                        bw.Close();
                    }

                    fs.Close();
                }
            }
            catch (Exception ex)
            {
                // Any failure is swallowed, so a failed write leaves the stored record as it was
                // and the caller is not told.
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                ProjectData.ClearProjectError();
            }
        }
        private static object ReadDataFromFileAndDecode(string path, int seekPosition)
        {
            if (path == null)
                throw new ArgumentNullException(nameof(path));

            string val = string.Empty;
            try
            {
                byte[] buffer;
                using (var fs = new FileStream(path, FileMode.Open))
                {
                    using (var br = new BinaryReader(fs))
                    {
                        // Read All File Bytes:
                        buffer = br.ReadBytes(checked((int)fs.Length));
                        br.Close();
                    }

                    fs.Close();
                }

                // Read From Given Seek Position:
                val = EncodeDecode(Encoding.ASCII.GetString(buffer, seekPosition, buffer.Length - seekPosition));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                ProjectData.ClearProjectError();
            }
            return val;
        }

        /// <summary>
        /// Encode/decode a given string
        /// </summary>
        /// <remarks>
        /// The algorithm is as follows
        ///   1. Reseed the random generator with a fixed value
        ///   2. Loop for every Character in the string
        ///   3. Get a random number between 0 and 99
        ///   4. Get the Bitwise XOR value of the character code and the number
        ///   5. Get the character representation of resulting Bitwise XOR value
        ///   6. Append the resulting character to the output string
        /// </remarks>
        /// <param name="Value">The string to encode/decode</param>
        /// <returns>The encoded/decoded string</returns>
        private static string EncodeDecode(string Value)
        {
            int b;
            string retVal = string.Empty;

            // Initialize Random Seed:
            VBMath.Rnd(-6380);

            // Rnd with a negative argument reseeds the shared VB generator to a fixed sequence, so
            // every call draws the same keys in the same order whatever Rnd was used for before;
            // since XOR undoes itself, running the function twice returns the input.
            int n = Strings.Len(Value);
            // Each character code is XORed with Round(Rnd()*99), a key from 0 to 99; for example
            // 'A' (65) with key 5 gives 68 ('D'), and 68 with the same key gives 65 back.
            for (b = 1; b <= n; b = checked(b + 1))
                retVal += (Conversions.ToString(Strings.Chr(Strings.AscW(Strings.Mid(Value, b)) ^ checked((int)Math.Round((double)(VBMath.Rnd() * 99f))))));

            return retVal;
        }
    }
}
