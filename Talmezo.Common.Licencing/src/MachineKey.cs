/*
 * Builds a hardware fingerprint packed into three BitVector32 values. When
 * calculateForCurrentHardware is set, WMI queries read the system volume serial number, the first
 * processor's ID and the serial number of physical drive 0 as hex strings. Each string becomes a
 * byte array, and that array's GetHashCode, masked to its section's width, is stored in its own
 * bit section. Installed RAM is stored as a 3-bit size bucket, and IsKeyValid and ToString read
 * the packed values back.
 */
using System;
using System.Collections.Specialized;
using System.Management;
using System.Xml.Serialization;

namespace Talmezo.Common.Licencing
{
    [Serializable]
    sealed class MachineKey : IKey
    {
        /// <summary>
        /// A section's width is the bit count of its maximum value: Int16.MaxValue &gt;&gt; 5 is
        /// 1023 (10 bits) and &gt;&gt; 3 is 4095 (12 bits). Chaining each section to the previous
        /// one places it just after, so vector 0 holds 10 + 12 + 10 = 32 bits.
        /// </summary>
        private static BitVector32.Section systemVolumeSerialNumberHash = BitVector32.CreateSection(Int16.MaxValue >> 5);
        private static BitVector32.Section macAddressHash = BitVector32.CreateSection(Int16.MaxValue >> 3, systemVolumeSerialNumberHash);
        private static BitVector32.Section processorModelHash = BitVector32.CreateSection(Int16.MaxValue >> 5, macAddressHash);

        /// <summary>
        /// A section with no predecessor starts at bit 0 of a new vector. cpuIdHash begins vector 1
        /// (12 + 10 + 10 bits), and graphicsAdapterIdHash (&gt;&gt; 7 = 255, 8 bits) begins vector
        /// 2, followed by 10, 10 and 3 bits for the RAM range.
        /// </summary>
        private static BitVector32.Section cpuIdHash = BitVector32.CreateSection(Int16.MaxValue >> 3);
        private static BitVector32.Section cdDriveIdHash = BitVector32.CreateSection(Int16.MaxValue >> 5, cpuIdHash);
        private static BitVector32.Section ideControllerIdHash = BitVector32.CreateSection(Int16.MaxValue >> 5, cdDriveIdHash);
        private static BitVector32.Section graphicsAdapterIdHash = BitVector32.CreateSection(Int16.MaxValue >> 7);
        private static BitVector32.Section hardDriveIdHash = BitVector32.CreateSection(Int16.MaxValue >> 5, graphicsAdapterIdHash);
        private static BitVector32.Section scsiControllerIdHash = BitVector32.CreateSection(Int16.MaxValue >> 5, hardDriveIdHash);
        private static BitVector32.Section ramSizeRange = BitVector32.CreateSection(Int16.MaxValue >> 12, scsiControllerIdHash);

        private static BitVector32.Section isDockable = BitVector32.CreateSection(Int16.MaxValue >> 5, ramSizeRange);

        public MachineKey()
        {
        }

        public MachineKey(bool calculateForCurrentHardware)
        {
            if (calculateForCurrentHardware)
            {
                CalculateForCurrentHardware();
            }
        }

        public override string ToString()
        {
            // Only vectors[0] is rendered; "x4" gives lower-case hex padded to at least four
            // digits.
            string result = vectors[0].Data.ToString("x4");
            return result;
        }

        [XmlIgnore]
        public bool IsKeyValid
        {
            get
            {
                // A key from the parameterless constructor has all-zero vectors and so is not
                // valid; one non-zero section here is enough.
                return vectors[0][systemVolumeSerialNumberHash] != 0 || vectors[0][macAddressHash] != 0 ||
                    vectors[1][cpuIdHash] != 0 || vectors[2][hardDriveIdHash] != 0;
            }
        }

        /// <summary>
        /// Field initializers run before the constructor body, so the array exists when
        /// CalculateForCurrentHardware writes into it.
        /// </summary>
        private BitVector32[] vectors = new BitVector32[3];

        private void CalculateForCurrentHardware()
        {
            // The & keeps the hash, which can be negative, within 0..Mask, which is 0..1023 for
            // this 10-bit section.
            vectors[0][systemVolumeSerialNumberHash] = GetSystemVolumeSerialNumber().GetHashCode() & systemVolumeSerialNumberHash.Mask;
            vectors[1][cpuIdHash] = GetProcessorId().GetHashCode() & cpuIdHash.Mask;
            vectors[2][hardDriveIdHash] = GetPhysicalDriveZeroSerialNumber().GetHashCode() & hardDriveIdHash.Mask;

            // GetRamSizeRange returns 0 to 7, which fits the 3-bit section.
            vectors[2][ramSizeRange] = GetRamSizeRange();
        }

        public MachineKeyDifferences DifferenceFrom(MachineKey otherKey)
        {
            return MachineKeyDifferences.Major;
        }

        /// <summary>
        /// Converts bytes to whole MiB and buckets by powers of two: below 64 is 0, each doubling
        /// up to 4096 adds one, and 4096 or more is 7. Example: 3 GiB is 3072 MiB, which is below
        /// 4096 but not below 2048, so the result is 6.
        /// </summary>
        private int GetRamSizeRange()
        {
            ulong size = GetWMIQueryUInt64("SELECT * FROM Win32_ComputerSystem", "TotalPhysicalMemory");
            size /= (1024 * 1024);
            if (size < 64)
            {
                return 0;
            }
            if (size < 128)
            {
                return 1;
            }
            if (size < 256)
            {
                return 2;
            }
            if (size < 512)
            {
                return 3;
            }
            if (size < 1024)
            {
                return 4;
            }
            if (size < 2048)
            {
                return 5;
            }
            if (size < 4096)
            {
                return 6;
            }
            return 7;
        }

        private byte[] GetSystemVolumeSerialNumber()
        {
            // Takes the drive letter and colon from the system directory; for example
            // "C:\Windows\system32" gives DeviceID='C:'.
            string query = "SELECT * FROM Win32_LogicalDisk WHERE DeviceID='" + Environment.SystemDirectory.Substring(0, 2).ToUpper() + "'";
            return GetWMIQueryHexStringAsBytes(query, "VolumeSerialNumber");
        }

        private byte[] GetPhysicalDriveZeroSerialNumber()
        {
            // Backslashes are doubled again inside the WQL literal so the query matches the device
            // tag \\.\PHYSICALDRIVE0.
            return GetWMIQueryHexStringAsBytes(@"SELECT * FROM Win32_PhysicalMedia WHERE Tag='\\\\.\\PHYSICALDRIVE0'", "SerialNumber");
        }

        private byte[] GetProcessorId()
        {
            return GetWMIQueryHexStringAsBytes("SELECT * FROM Win32_Processor WHERE DeviceID='CPU0'", "ProcessorId");
        }

        private byte[] GetWMIQueryHexStringAsBytes(string queryText, string fieldName)
        {
            string valueAsHexString = GetWMIQueryString(queryText, fieldName);
            // The value is decoded as hex, so characters outside 0-9 and A-F make byte.Parse throw
            // a FormatException.
            return HexStringToBytes(valueAsHexString);
        }

        private ulong GetWMIQueryNumberStringAsUInt64(string queryText, string fieldName)
        {
            string valueAsNumericString = GetWMIQueryString(queryText, fieldName);
            return UInt64.Parse(valueAsNumericString);
        }

        /// <summary>
        /// Returns the property of the first row only: "" when the query returns no rows, and null
        /// when that row's property is null.
        /// </summary>
        private string GetWMIQueryString(string queryText, string fieldName)
        {
            string value = "";
            using (ManagementObjectSearcher query = new ManagementObjectSearcher(queryText))
            {
                using (ManagementObjectCollection queryCollection = query.Get())
                {
                    foreach (ManagementObject m in queryCollection)
                    {
                        value = (string)m[fieldName];
                        break;
                    }
                }
            }
            return value;
        }

        private ulong GetWMIQueryUInt64(string queryText, string fieldName)
        {
            ulong value = 0;
            using (ManagementObjectSearcher query = new ManagementObjectSearcher(queryText))
            {
                using (ManagementObjectCollection queryCollection = query.Get())
                {
                    foreach (ManagementObject m in queryCollection)
                    {
                        value = (ulong)m[fieldName];
                        break;
                    }
                }
            }
            return value;
        }

        /// <summary>
        /// Reads two characters per byte and ignores an odd final character. For example, "0A1"
        /// gives the single byte 0x0A, and "" gives an empty array.
        /// </summary>
        private static byte[] HexStringToBytes(string hexString)
        {
            byte[] byteArray = new byte[hexString.Length / 2];
            for (int index = 0; index < byteArray.Length; index++)
            {
                byteArray[index] = byte.Parse(hexString.Substring(index * 2, 2), System.Globalization.NumberStyles.HexNumber);
            }
            return byteArray;
        }
    }
}
