/*
 * Gathers four identifiers of the running computer once, in the constructor, and exposes them
 * through read-only properties. They are the system volume serial as eight hex digits, the first
 * processor's ProcessorId and the first baseboard's SerialNumber from WMI, and the computer name.
 * Each lookup catches its own errors and falls back to 0 or an empty string, so a failed query
 * yields a blank value rather than an exception.
 */
using System;
using System.Management;
using Microsoft.VisualBasic;

namespace CalreVo.Kernel
{
    public class claMachineInfo1
    {
        /// <summary>
        /// This is the ANSI entry point. It returns 0 on failure, and of its outputs only the
        /// serial written into lpVolumeSerialNumber is used here.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("kernel32", EntryPoint="GetVolumeInformationA")]
        private static extern int GetVolumeInformation(
            string lpRootPathName, 
            string lpVolumeNameBuffer,
            int nVolumeNameSize, 
            ref int lpVolumeSerialNumber, 
            ref int lpMaximumComponentLength,
            ref int lpFileSystemFlags, 
            string lpFileSystemNameBuffer,
            int nFileSystemNameSize);
        private string _SerialDD = "";
        private string _CPUId = "";
        private string _MotherBoardId = "";
        private string _MachineName = "";
        public claMachineInfo1()
        {
            this._SerialDD = GetSystemDiskSerial();
            this._CPUId = GetCPUId();
            this._MotherBoardId = GetMotherBoardId();
            this._MachineName = CalreVo.Kernel.My.MyProject.Computer.Name;
        }
        ~claMachineInfo1()
        {
        }
        public string SerialDD
        {
            get
            {
                return this._SerialDD;
            }
        }
        public string CPUId
        {
            get
            {
                return this._CPUId;
            }
        }
        public string MotherBoardId
        {
            get
            {
                return this._MotherBoardId;
            }
        }
        public string MachineName
        {
            get
            {
                return this._MachineName;
            }
        }
        private string GetSystemDiskSerial()
        {
            int lltemp;
            // The first three characters of the system directory give the root, for example "C:\"
            // from "C:\Windows\system32".
            string driveletter = Strings.Left(Environment.SystemDirectory, 3);
            lltemp = this.GetDiskSerial_v1(ref driveletter);
            // The serial is padded on the left and cut to its last 8 characters: a value of 0x1A2B
            // becomes "00001A2B", and a failed lookup gives "00000000".
            return Strings.Right(new string('0', 8) + Conversion.Hex(lltemp), 8);
        }
        private int GetDiskSerial_v1(ref string PathName)
        {
            try
            {
                int lltemp = 0;
                string tSerial, tNom;
                int MaxLen = 0;
                int lFlag = 0;
                // Both buffers are filled with spaces so the API has room of the stated sizes to
                // write the volume and file system names, which are then ignored.
                tSerial = Strings.Space(14);
                tNom = Strings.Space(32);
                if (GetVolumeInformation(PathName, tSerial, Strings.Len(tSerial), ref lltemp, ref MaxLen, ref lFlag, tNom, Strings.Len(tNom)) == 0)
                {
                    return 0;
                }
                // Math.Abs of int.MinValue throws an OverflowException, which the catch turns into
                // 0.
                return Math.Abs(lltemp);
            }
            catch
            {
                return 0;
            }
        }
        private string GetDiskSerial_v2(string strDriveLetter)
        {
            try
            {
                // An empty drive letter falls back to "C". The letter is expected without a colon,
                // because the colon is appended in the WMI path.
                if (string.IsNullOrEmpty(strDriveLetter) || strDriveLetter == null)
                {
                    strDriveLetter = "C";
                }
                ManagementObject mo = new ManagementObject("win32_logicaldisk.deviceid=\"" + strDriveLetter + ":\"");
                mo.Get();
                return mo["VolumeSerialNumber"].ToString();
            }
            catch
            {
                return string.Empty;
            }
        }
        private string GetCPUId()
        {
            try
            {
                string cpuInfo = string.Empty;
                ManagementClass mc = new ManagementClass("Win32_Processor");
                foreach (ManagementObject mo in mc.GetInstances())
                {
                    if (cpuInfo == string.Empty)
                    {
                        cpuInfo = mo.Properties["ProcessorId"].Value.ToString();
                        // Only the first processor instance is read. A null ProcessorId makes
                        // ToString throw, and the method then returns an empty string.
                        break;
                    }
                }
                return cpuInfo.Trim();
            }
            catch
            {
                return string.Empty;
            }
        }
        private string GetMotherBoardId()
        {
            try
            {
                string mbInfo = string.Empty;
                ManagementClass mc = new ManagementClass("Win32_BaseBoard");
                foreach (ManagementObject mo in mc.GetInstances())
                {
                    if (mbInfo == string.Empty)
                    {
                        // As with the processor, only the first baseboard is read, and a missing
                        // SerialNumber yields an empty string.
                        mbInfo = mo.Properties["SerialNumber"].Value.ToString();
                        break;
                    }
                }
                return mbInfo.Trim();
            }
            catch
            {
                return string.Empty;
            }
        }
    }
}
