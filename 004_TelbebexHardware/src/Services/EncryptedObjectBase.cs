/*
 * Base for records stored in encrypted files, exposing version, creation date and signature as
 * fixed-format strings, plus a Serialization member that subclasses override.
 */
using System;
using System.Globalization;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Hardware.Services
{
    public abstract class EncryptedObjectBase : ICryptedFileStorable
    {
        private short m_FileVersion;
        private DateTime m_FileCreationDate;
        protected EncryptedObjectBase()
        {
            m_FileVersion = 1;
        }

        public string FileVersion
        {
            // Zero-padded to two digits, so version 1 reads as "01".
            get { return m_FileVersion.ToString("D2"); }

            set { m_FileVersion = Conversions.ToShort(value); }
        }

        public string FileCreationDate
        {
            get { return m_FileCreationDate.ToString("ddMMyyyy"); }

            // Throws FormatException unless given exactly the getter's eight-digit day, month,
            // year form.
            set { m_FileCreationDate = DateTime.ParseExact(value, "ddMMyyyy", CultureInfo.InvariantCulture); }
        }

        public string Signature
        {
            get; set;
        }

        public virtual string Serialization
        {
            get { return String.Empty; }

            set { }
        }
    }
}
