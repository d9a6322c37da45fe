/*
 * Decides the license state of the connected USB dongle for one product and checks allowed
 * versions against a license web service. CheckRegistrationMiniDongle polls the dongle through
 * USBDongleHelper and refreshes the local cache via RegenerateCache, which queries the service
 * through RequestService and saves with CryptedFileHelper. It then reloads the cache and checks
 * its signature, expiry, version, age, product and dongle ID. A static semaphore makes checks from
 * different instances take turns. The web query runs only after TestInternetConnection gets an OK
 * ping; otherwise the last saved cache is used.
 */
using Telbebex.Hardware.Dongles;
using Telbebex.Hardware.Services;
using Telbebex.Hardware.Services.Models;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Net;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Xml;

namespace Telbebex.Hardware.Managers
{
    public class RegistrationManager
    {
        private readonly string m_ProductID;
        private readonly string m_CachePath;
        private System.Version m_ExternalVersion;

        /// <summary>
        /// Shared by all instances; it holds the semaphore of the most recent dongle check, so a
        /// new check can wait for it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private static Semaphore _m_Semaphore;

        private static Semaphore m_Semaphore
        {
            get => _m_Semaphore;
            set => _m_Semaphore = value;
        }

        /// <summary>
        /// Set after the first signature failure; a second failure in the same call ends with
        /// DongleAbsent.
        /// </summary>
        private bool m_SecondAttempt;

        /// <summary>
        /// Counts re-reads after an invalid dongle; reset at the start of each check.
        /// </summary>
        private int m_RetryCount;

        /// <summary>
        /// Kept across calls on the same instance; a read whose ID differs from it forces one more
        /// read before the license is evaluated.
        /// </summary>
        private string m_LastDongleID;

        private RegistrationManager()
        {
        }

        public RegistrationManager(string productID, string cachePath)
        {
            if (productID == null | (string)productID == string.Empty)
                throw (new ArgumentNullException(nameof(productID)));

            if (cachePath == null | (string)cachePath == string.Empty)
                throw (new ArgumentNullException(nameof(cachePath)));

            // A path that does not end in the cache file name (compared case-insensitively) is
            // treated as a folder, so "cache" becomes "cache" combined with "TelbebexBadge.png".
            if (!cachePath.ToLower().EndsWith(CryptedFileHelper.CacheFileName.ToLower()))
                cachePath = Path.Combine(cachePath, CryptedFileHelper.CacheFileName);

            m_ProductID = productID;
            m_CachePath = cachePath;
        }

        public RegistrationManager(string productID, string cachePath, string externalVersion) : this(productID, cachePath)
        {
            if (externalVersion == null | (string)externalVersion == string.Empty)
                throw (new ArgumentNullException(nameof(externalVersion)));
            // A version that fails to parse leaves m_ExternalVersion null, and the check then
            // falls back to the entry assembly's version.
            System.Version.TryParse(externalVersion, out m_ExternalVersion);
        }

        /// <summary>
        /// No cache path is set here, so CheckRegistrationMiniDongle throws ArgumentNullException
        /// on an instance built this way, while CheckAllowedVersionAtClub still works.
        /// </summary>
        public RegistrationManager(string productID)
        {
            if (productID == null | (string)productID == string.Empty)
                throw (new ArgumentNullException(nameof(productID)));

            m_ProductID = productID;
        }

        public Tuple<EDongleCheckResult, string, string> CheckRegistrationMiniDongle()
        {
            var result = Tuple.Create(EDongleCheckResult.DongleNotFound, string.Empty, string.Empty);

            if (m_CachePath == null | (string)m_CachePath == string.Empty)
                throw (new ArgumentNullException(nameof(m_CachePath)));

            // The earlier call's semaphore, created with count 0 and maximum 1, keeps count 0
            // while that call runs and goes to 1 once it releases, so WaitOne blocks only while an
            // earlier check is still in progress.
            if (m_Semaphore != null)
                m_Semaphore.WaitOne();

            m_Semaphore = new Semaphore(0, 1);
            m_RetryCount = 0;
            m_SecondAttempt = false;

            ProductsByDongleDTO model;

            // A break inside the switch only leaves the switch, and the break after it ends the
            // loop, so only continue statements repeat the check with a fresh dongle poll.
            while (true)
            {
                // Check For Connected Dongle:
                switch (USBDongleHelper.CheckDongle())
                {
                    case Status.NotFound:
                        {
                            result = Tuple.Create(EDongleCheckResult.DongleNotFound, string.Empty, string.Empty);
                            break;
                        }

                    case Status.Connected:
                        {
                            // Read Dongle And Get Dongle ID:
                            USBDongleHelper.ReadDongle();

                            if (!USBDongleHelper.DongleIsValid())
                            {
                                USBDongleHelper.ClearDongle();
                                // Waits 1200 to 1350 ms before retrying; with the counter going 0,
                                // 1, 2 there are at most three reads, after which the code goes on
                                // to the cache check with the invalid result.
                                Thread.Sleep((int)Math.Ceiling(VBMath.Rnd() * 150f) + 1200);

                                if (m_RetryCount < 2)
                                {
                                    m_RetryCount++;
                                    continue;
                                }
                            }

                            // The license is evaluated only when two successive valid reads give
                            // the same ID; a new ID is stored and the dongle is read again after
                            // 800 to 1150 ms.
                            if (USBDongleHelper.DongleIsValid() && m_LastDongleID != USBDongleHelper.DongleID)
                            {
                                m_LastDongleID = USBDongleHelper.DongleID;
                                USBDongleHelper.ClearDongle();
                                Console.WriteLine("Retry");
                                Thread.Sleep((int)Math.Ceiling(VBMath.Rnd() * 350f) + 800);
                                continue;
                            }

                            // The model is reloaded from the cache file, so it reflects the server
                            // response when one was saved, and the last saved cache otherwise.
                            model = RegenerateCache();
                            if (CryptedHashHelper.IsHashValid(model, model.Signature))
                            {
                                var licenseDate = DateTime.ParseExact(model.ExpirationDate, @"ddMMyyyy", CultureInfo.InvariantCulture);
                                result = Tuple.Create(EDongleCheckResult.Licensed, model.DongleID, licenseDate.ToString(@"yyyy-MM-dd"));

                                // When the expiration equals the fixed date in the code, no expiry
                                // status is set. Otherwise an expiry 3 days ahead gives 3 < 5 and
                                // ExpiresIn5Days; one day past gives Expired, which overrides it;
                                // an expiry of today gives 0 and stays ExpiresIn5Days.
                                if (!licenseDate.Equals(new DateTime(2050, 12, 31)))
                                {
                                    // License will expire in ...
                                    if (DateAndTime.DateDiff(DateInterval.Day, DateAndTime.Now.Date, licenseDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 5)
                                        result = Tuple.Create(EDongleCheckResult.ExpiresIn5Days, model.DongleID, licenseDate.ToString(@"yyyy-MM-dd"));

                                    // License expired ...
                                    if (DateAndTime.DateDiff(DateInterval.Day, licenseDate, DateAndTime.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > 0)
                                        result = Tuple.Create(EDongleCheckResult.Expired, model.DongleID, licenseDate.ToString(@"yyyy-MM-dd"));
                                }

                                if (m_ExternalVersion == null)
                                {
                                    var assLibname = Assembly.GetEntryAssembly().GetName();
                                    m_ExternalVersion = assLibname.Version;
                                }

                                if (System.Version.Parse(m_ExternalVersion.Major + "." + m_ExternalVersion.Minor.ToString("00") + "." + m_ExternalVersion.Build.ToString("000")).CompareTo(System.Version.Parse(model.LicensedProductVersion)) > 0)
                                    result = Tuple.Create(EDongleCheckResult.UnsupportedVersion, model.DongleID, model.LicensedProductVersion);

                                // FileCreationDate is stamped only on a successful fetch, so a
                                // cache dated seven or more days ago means no refresh in that time
                                // and reports NoInternetConnection.
                                if (!(DateAndTime.DateDiff(DateInterval.Day, DateTime.ParseExact(model.FileCreationDate, @"ddMMyyyy", CultureInfo.InvariantCulture), DateAndTime.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 7))
                                    result = Tuple.Create(EDongleCheckResult.NoInternetConnection, model.DongleID, string.Empty);

                                // Conversion.Val reads the leading number, so "0012" and "12"
                                // match; later checks overwrite earlier results, so a product or
                                // dongle mismatch takes precedence over every status above.
                                if (Conversion.Val(model.ProductID) != Conversion.Val(m_ProductID))
                                    result = Tuple.Create(EDongleCheckResult.DongleAbsent, string.Empty, string.Empty);

                                if (Conversion.Val(model.DongleID) != Conversion.Val(USBDongleHelper.DongleID))
                                    result = Tuple.Create(EDongleCheckResult.DongleAbsent, string.Empty, string.Empty);
                            }
                            else
                            {
                                if (m_SecondAttempt)
                                {
                                    // This is second attempt => the dongle is not registered at the license server
                                    result = Tuple.Create(EDongleCheckResult.DongleAbsent, model.DongleID, string.Empty);
                                    break;
                                }
                                // Deleting the cache makes the next pass rely only on a fresh
                                // server response, because RegenerateCache reloads from this path.
                                m_SecondAttempt = true;
                                CryptedFileHelper.DeleteFile(m_CachePath);
                                continue;
                            }

                            break;
                        }

                    case Status.Disconnected:
                        {
                            result = Tuple.Create(EDongleCheckResult.DongleAbsent, string.Empty, string.Empty);
                            break;
                        }

                    default:
                        {
                            break;
                        }
                }

                break;
            }

            // Releases the device and lets a waiting check go ahead; this runs for every result
            // that leaves the loop.
            USBDongleHelper.ClearDongle();

            if (m_Semaphore != null)
                m_Semaphore.Release();

            return result;
        }

        public Tuple<bool, string> CheckAllowedVersionAtClub(string licenseNumber, System.Version v)
        {
            bool success = false;
            var model = RequestService(licenseNumber, ref success);
            // Before the fixed day in the code, any version is allowed and v is returned. After
            // it, a model without a licensed version returns false, a v above the licensed version
            // returns true with the licensed version, and any other v returns true with v.
            if (!(DateAndTime.DateDiff(DateInterval.Day, new DateTime(2023, 6, 28), DateTime.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 0))
            {
                if (model.LicensedProductVersion == null)
                    return Tuple.Create(false, string.Empty);
                if (v.CompareTo(System.Version.Parse(model.LicensedProductVersion)) > 0)
                    return Tuple.Create(true, model.LicensedProductVersion);
            }
            else
                return Tuple.Create(true, v.ToString());
            return Tuple.Create(true, v.ToString());
        }

        private ProductsByDongleDTO RegenerateCache()
        {
            bool success = false;
            // Queries the service with the dongle's ID; on success it stamps the ID and today's
            // date (ddMMyyyy, read by the seven-day age check) and saves the model.
            var model = RequestService(USBDongleHelper.DongleID, ref success);
            if (success)
            {
                model.DongleID = USBDongleHelper.DongleID;
                model.FileCreationDate = DateAndTime.Now.Date.ToString(@"ddMMyyyy");
                CryptedFileHelper.SaveToFile(m_CachePath, model);
            }

            // The returned model carries only the Serialization read back from the file, which is
            // empty if the file is missing or unreadable.
            model = new ProductsByDongleDTO()
            {
                Serialization = CryptedFileHelper.LoadFromFile(m_CachePath)
            };

            return model;
        }

        private ProductsByDongleDTO RequestService(string licenseid, ref bool success)
        {
            var result = new ProductsByDongleDTO();
            // Without an OK ping no request is made, and the default DTO is returned with success
            // left false.
            if (TestInternetConnection())
            {
                using (var proxy = new RegisterProxyClient())
                {
                    proxy.QueryParameters = new Dictionary<string, string>()
                    {
                        { "dongle", licenseid },
                        { "productid", m_ProductID }
                    };

                    // Any status other than OK leaves the default DTO and success false; NotFound
                    // and BadRequest get no different handling.
                    var response = proxy.Send(string.Empty, false);

                    switch (response.StatusCode)
                    {
                        case HttpStatusCode.OK:
                            {
                                result = XMLDeserialize<ProductsByDongleDTO>(response.Content.ToString());
                                success = true;
                                break;
                            }

                        default:
                            {
                                switch (response.StatusCode)
                                {
                                    case HttpStatusCode.NotFound:
                                        {
                                            break;
                                        }

                                    case HttpStatusCode.BadRequest:
                                        {
                                            break;
                                        }
                                }

                                break;
                            }
                    }
                }
            }
            return result;
        }

        [DebuggerStepThrough]
        private T XMLDeserialize<T>(string toDeserialize) where T : new()
        {
            try
            {
                var _xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(T));
                using (var _stringReader = new StringReader(toDeserialize))
                {
                    // DTDs are rejected and no resolver is set, so such input fails and, like any
                    // other parse error, returns new T().
                    var _readerSettings = new XmlReaderSettings() { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                    using (var _xmlReader = XmlReader.Create(_stringReader, _readerSettings))
                    {
                        return (T)_xmlSerializer.Deserialize(_xmlReader);
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                ProjectData.ClearProjectError();
            }
            return new T();
        }

        private bool TestInternetConnection()
        {
            try
            {
                using (var proxy = new RegisterProxyClient())
                {
                    var response = proxy.Ping();
                    // Any exception from the ping counts as no connection.
                    return response.StatusCode == HttpStatusCode.OK;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                ProjectData.ClearProjectError();
            }
            return false;
        }
    }
}
