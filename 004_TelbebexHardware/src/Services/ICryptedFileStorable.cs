namespace Telbebex.Hardware.Services
{
    /// <summary>
    /// An object that CryptedFileHelper keeps in the licence cache, checked by CryptedHashHelper.
    /// </summary>
    public interface ICryptedFileStorable
    {
        /// <summary>
        /// The hash of Serialization, as CryptedHashHelper.ComputeHash gives it.
        /// </summary>
        string Signature { get; set; }

        /// <summary>
        /// The object's fields joined with "|".
        /// </summary>
        string Serialization { get; }
    }
}
