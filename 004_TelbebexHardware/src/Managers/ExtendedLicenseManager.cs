/*
 * Decides whether the program may run under remote-desktop sessions or on a virtual machine, using
 * an extended license record read once from an encrypted cache file. Each check passes when its
 * condition is absent, before a fixed cutoff date, or when no license id is given. Otherwise the
 * id and product id must match the record before session counts or per-flag VM permissions are
 * compared.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Telbebex.Hardware.Services.Models;

namespace Telbebex.Hardware.Managers
{
    public class ExtendedLicenseManager
    {
        /// <summary>
        /// Parsed with Conversions.ToInteger, so a non-numeric product id throws in the
        /// constructor.
        /// </summary>
        private readonly int m_ProductID;
        private readonly string m_CachePath;
        private ExtendedLicenseDTO m_ExtendedLicense;
        /// <summary>
        /// Replaced by the 32 flags returned on each CheckVM call; the constructor's all-false
        /// array is only a placeholder.
        /// </summary>
        private bool[] VMCheckResult;

        private ExtendedLicenseManager()
        {
            VMCheckResult = new bool[32];
        }

        public ExtendedLicenseManager(string productId, string cachePath)
        {
            VMCheckResult = new bool[32];
            if (productId == null || productId == string.Empty)
                throw new ArgumentNullException("productId");

            if (cachePath == null || productId == string.Empty)
                throw new ArgumentNullException("cachePath");

            m_ProductID = Conversions.ToInteger(productId);
            m_CachePath = cachePath;
        }

        /// <summary>
        /// Built on first access from the text CryptedFileHelper.LoadFromFile returns, parsed by
        /// the DTO's Serialization setter, then reused for the manager's lifetime.
        /// </summary>
        private ExtendedLicenseDTO ExtendedLicense
        {
            get
            {
                if (m_ExtendedLicense == null)
                {
                    m_ExtendedLicense = new ExtendedLicenseDTO()
                    {
                        Serialization = CryptedFileHelper.LoadFromFile(m_CachePath)
                    };
                }

                return m_ExtendedLicense;
            }
        }

        public bool CheckRDP(string licenseId)
        {
            // The executable name comes from the first command-line argument; a count of zero
            // skips every license check.
            int rdpSessionsCount = TerminalServerHelper.GetCountProccess(System.IO.Path.GetFileName(Environment.GetCommandLineArgs()[0]));
            if (rdpSessionsCount > 0)
            {
                // The difference is non-negative from the cutoff day on, so before that day the
                // check passes without touching the license.
                if (DateAndTime.DateDiff(DateInterval.Day, new DateTime(2023, 6, 28), DateAndTime.Today) >= 0L)
                {
                    if (licenseId != null && licenseId != string.Empty)
                    {
                        if (ExtendedLicense.LicenseNumber == licenseId && m_ProductID == ExtendedLicense.ProductId)
                        {
                            // Strictly greater: with two allowed sessions a count of 1 passes and
                            // a count of 2 fails.
                            if (ExtendedLicense.AllowedRDPSessions > rdpSessionsCount)
                                return true;
                        }
                    }
                    else
                    {
                        return true;
                    }

                    return false;
                }

                return true;
            }

            return true;
        }

        public bool CheckVM(string licenseId)
        {
            bool isVM = false;
            VMCheckResult = WMIHelper.CheckVM();
            // More than three detected flags mean a VM; with exactly three the check passes
            // without a license lookup.
            isVM = VMCheckResult.Where(v=>v).ToList().Count > 3;

            if (isVM)
            {
                if (DateAndTime.DateDiff(DateInterval.Day, new DateTime(2023, 6, 28), DateAndTime.Today) >= 0L)
                {
                    if (licenseId != null && licenseId != string.Empty)
                    {
                        if (ExtendedLicense.LicenseNumber == licenseId && m_ProductID == ExtendedLicense.ProductId)
                        {
                            // Any other length fails the check; the DTO keeps its default 32
                            // entries unless the stored list has exactly 32.
                            if (ExtendedLicense.AllowedVMFlags.Length == 32)
                            {
                                // Each detected flag must also be allowed at the same index; flags
                                // not detected are not checked.
                                for (int i = 0; i <= VMCheckResult.Length - 1; i++)
                                {
                                    if (VMCheckResult[i])
                                    {
                                        if (ExtendedLicense.AllowedVMFlags[i])
                                            continue;
                                        return false;
                                    }
                                }

                                return true;
                            }
                        }
                    }
                    else
                    {
                        return true;
                    }

                    return false;
                }

                return true;
            }

            return true;
        }
    }
}
