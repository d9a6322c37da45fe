/*
 * Holds one dongle license record that is read and written both as XML elements and as a
 * pipe-delimited string. The string properties present the typed fields in fixed text forms, and
 * the Serialization setter fills them from a split string. The setter expects a leading signature
 * part that the getter does not write.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using Microsoft.VisualBasic.CompilerServices;


namespace Telbebex.Hardware.Services.Models
{
	public class ProductsByDongleDTO : EncryptedObjectBase
	{
		private short m_ProductID;

		private long m_DongleID;

		private DateTime m_ExpirationDate;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private EDongleVersion _DongleVersion;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _LicensedProductVersion;

		[System.Xml.Serialization.XmlElement("DongleVersion")]
		public EDongleVersion DongleVersion
		{
			get
			{
				return this._DongleVersion;
			}
			set
			{
				this._DongleVersion = value;
			}
		}

		[System.Xml.Serialization.XmlElement("ProductID")]
		public string ProductID
		{
			get
			{
				// Zero-padded to three digits, so 7 becomes "007".
				return this.m_ProductID.ToString("D3");
			}
			set
			{
				// A non-numeric value throws rather than being ignored.
				this.m_ProductID = Conversions.ToShort(value);
			}
		}

		[System.Xml.Serialization.XmlElement("ExpirationDate")]
		public string ExpirationDate
		{
			get
			{
				return this.m_ExpirationDate.ToString("ddMMyyyy");
			}
			set
			{
				DateTime dateTime;
				// The culture-aware parse is tried first; if it fails, the value must match the
				// eight-digit day-month-year form the getter writes.
				if (DateTime.TryParse(value, out dateTime))
				{
					this.m_ExpirationDate = dateTime;
				}
				else
				{
					this.m_ExpirationDate = DateTime.ParseExact(value, "ddMMyyyy", CultureInfo.InvariantCulture);
				}
			}
		}

		[System.Xml.Serialization.XmlElement("LicensedProductVersion")]
		public string LicensedProductVersion
		{
			get
			{
				return this._LicensedProductVersion;
			}
			set
			{
				this._LicensedProductVersion = value;
			}
		}

		[System.Xml.Serialization.XmlElement("DongleID")]
		public string DongleID
		{
			get
			{
				// Zero-padded to eight digits, so 1234 becomes "00001234".
				return this.m_DongleID.ToString("D8");
			}
			set
			{
				this.m_DongleID = Conversions.ToLong(value);
			}
		}

		public override string Serialization
		{
			get
			{
				// Writes seven fields without the signature, in the same order the setter reads
				// them after array[0].
				return string.Format("{0}|{1}|{2}|{3}|{4}|{5}|{6}", new object[]
				{
					this.FileVersion,
					this.FileCreationDate,
					this.DongleVersion,
					this.ProductID,
					this.DongleID,
					this.ExpirationDate,
					this.LicensedProductVersion
				});
			}
			set
			{
				string[] array = value.Split(new char[]
				{
					'\u0001',
					'|'
				});
				// Any other part count leaves every field unchanged, with no error.
				if (array.Length == 8)
				{
					base.Signature = array[0];
					base.FileVersion = array[1];
					base.FileCreationDate = array[2];
					EDongleVersion dongleVersion;
					// An unparsable version leaves the default, V1.
					Enum.TryParse<EDongleVersion>(array[3], out dongleVersion);
					this.DongleVersion = dongleVersion;
					this.ProductID = array[4];
					this.DongleID = array[5];
					this.ExpirationDate = array[6];
					this.LicensedProductVersion = array[7];
				}
			}
		}

		public ProductsByDongleDTO()
		{
		}

		public enum EDongleVersion
		{
			V1 = 0,
			V2 = 1
		}
	}
}
