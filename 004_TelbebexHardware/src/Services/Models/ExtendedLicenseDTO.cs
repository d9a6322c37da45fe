/*
 * Holds an extended license's RDP session allowance, 32 VM flags, license number and product id,
 * and converts them to and from a delimited string.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Hardware.Services.Models
{
    public class ExtendedLicenseDTO : EncryptedObjectBase
    {
        public ExtendedLicenseDTO(EncryptedObjectBase outer)
        {
            AllowedVMFlags = new bool[32];
            // A null source leaves all 32 flags false and the header fields unset.
            if (outer == null)
                return;

            FileCreationDate = outer.FileCreationDate;
            FileVersion = outer.FileVersion;
            Signature = outer.Signature;
            base.Serialization = outer.Serialization;
        }

        public ExtendedLicenseDTO()
        {
            AllowedVMFlags = new bool[32];
        }

        public int AllowedRDPSessions { get; set; }

        public bool[] AllowedVMFlags { get; set; }

        public string LicenseNumber { get; set; }

        public int ProductId { get; set; }

        public override string Serialization
        {
            // Fields are joined with '|' and flags with ','; each flag is written as "True" or
            // "False", which the setter's bool.Parse reads back.
            get => $"{FileVersion}|{FileCreationDate}|{AllowedRDPSessions}|{string.Join(",", AllowedVMFlags)}|{LicenseNumber}|{ProductId}";
            set
            {
                // Any conversion failure is swallowed, keeping fields already assigned and leaving
                // later ones unchanged.
                try
                {
                    string[] data = value.Split('\u0001', '|');
                    if (data.Length >= 7)
                    {
                        Signature = data[0];
                        FileVersion = data[1];
                        FileCreationDate = data[2];
                        AllowedRDPSessions = Conversions.ToInteger(data[3]);
                        string[] splitAllowedVM = data[4].Split(',');
                        // A flag list of any other length keeps the current flags.
                        if (splitAllowedVM.Length == 32)
                        {
                            AllowedVMFlags = splitAllowedVM.ToList().ConvertAll((str) => bool.Parse(str)).ToArray();
                        }
                        LicenseNumber = data[5];
                        ProductId = Conversions.ToInteger(data[6]);
                    }
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
