/*
 * Collects machine identifiers at construction: domain name, computer name and the Windows serial
 * number always, and system volume serial, baseboard serial and processor ID only when the flag is
 * true. Each lookup catches its failures and returns an empty string, or "00000000" for the disk,
 * so the constructor does not throw for them. Fields not collected stay empty, and the properties
 * are read-only.
 */
namespace CalreVo.Kernel
{
	using Microsoft.VisualBasic;
	using System;
	using System.Net.NetworkInformation;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;
	using CalreVo.Kernel.My;

	public class claMachineInfo2
	{
		private string _DomainName = "";
		private string _MachineName = "";
		private string _WindowsProductId = "";
		private string _SerialDD = "";
		private string _MotherBoardId = "";
		private string _CPUId = "";

		public claMachineInfo2(bool p_Totalite)
		{
			_DomainName = GetDomainName();
			_MachineName = MyProject.Computer.Name;
			_WindowsProductId = GetWindowsProductId();
			if (p_Totalite)
			{
				_SerialDD = GetSystemDiskSerial();
				_MotherBoardId = GetMotherBoardId();
				_CPUId = GetCPUId();
			}
		}

		~claMachineInfo2()
		{
		}

		public string DomainName
		{
			get
			{
				return _DomainName;
			}
		}

		public string MachineName
		{
			get
			{
				return _MachineName;
			}
		}

		public string WindowsProductId
		{
			get
			{
				return _WindowsProductId;
			}
		}

		public string SerialDD
		{
			get
			{
				return _SerialDD;
			}
		}

		public string MotherBoardId
		{
			get
			{
				return _MotherBoardId;
			}
		}

		public string CPUId
		{
			get
			{
				return _CPUId;
			}
		}

		private string GetDomainName()
		{
			string DomainName = string.Empty;
			try
			{
				DomainName = IPGlobalProperties.GetIPGlobalProperties().DomainName;
			}
			catch (Exception ex)
			{
				return "";
			}
			return DomainName;
		}

		private string GetWindowsProductId()
		{
			string WindowsProductID = string.Empty;
			try
			{
				System.Management.ManagementClass mc = new System.Management.ManagementClass("Win32_OperatingSystem");
				System.Management.ManagementObjectCollection moc = mc.GetInstances();

				// Only the first instance is used; a null property value throws inside the try and
				// yields "".
				foreach (System.Management.ManagementObject mo in moc)
				{
					WindowsProductID = mo.Properties["SerialNumber"].Value.ToString();
					break;
				}
				return WindowsProductID.Trim();
			}
			catch (Exception ex)
			{
				return "";
			}
		}

		private string GetSystemDiskSerial()
		{
			// Takes the first three characters of the system directory, for example "C:\" from
			// "C:\Windows\system32", the root form GetVolumeInformation expects.
			string SystemDiskPath = Strings.Left(Environment.SystemDirectory, 3);
			int SerialDD_Int = GetDiskSerial_v1(ref SystemDiskPath);
			// Pads the hex serial to eight characters: 0x1A2B becomes "00001A2B", and 0 becomes
			// "00000000".
			return Strings.Right(new string('0', 8) + Conversion.Hex(SerialDD_Int), 8);
		}

		private int GetDiskSerial_v1(ref string PathName)
		{
			try
			{
				int SerialNum = 0;
				string VolLabel = null;
				string FSType = null;
				int MaxLEngth = 0;
				int fsFlags = 0;
				VolLabel = Strings.Space(14);
				FSType = Strings.Space(32);
				// The API returns 0 on failure; the label and file-system name buffers are 14 and
				// 32 spaces, with sizes taken from their lengths.
				if (GetVolumeInformation(PathName, VolLabel, Strings.Len(VolLabel), ref SerialNum, ref MaxLEngth, ref fsFlags, FSType, Strings.Len(FSType)) == 0)
				{
					return 0;
				}
				else
				{
					// Negative signed serials are made positive; int.MinValue makes Math.Abs
					// throw, which the catch turns into 0.
					return Math.Abs(SerialNum);
				}
			}
			catch
			{
				return 0;
			}
		}

		private string GetMotherBoardId()
		{
			string MotherBoardId = string.Empty;
			try
			{
				System.Management.ManagementClass mc = new System.Management.ManagementClass("Win32_BaseBoard");
				System.Management.ManagementObjectCollection moc = mc.GetInstances();
				foreach (System.Management.ManagementObject mo in moc)
				{
					// The ID is still empty on the first pass, so the first board sets it and the
					// loop stops.
					if ((MotherBoardId ?? "") == (string.Empty ?? ""))
					{
						MotherBoardId = mo.Properties["SerialNumber"].Value.ToString();
						break;
					}
				}
				return MotherBoardId.Trim();
			}
			catch (Exception ex)
			{
				return "";
			}
		}

		private string GetCPUId()
		{
			string CPU_ID = string.Empty;
			try
			{
				System.Management.ManagementClass mc = new System.Management.ManagementClass("Win32_Processor");
				System.Management.ManagementObjectCollection moc = mc.GetInstances();
				foreach (System.Management.ManagementObject mo in moc)
				{
					if ((CPU_ID ?? "") == (string.Empty ?? ""))
					{
						CPU_ID = mo.Properties["ProcessorId"].Value.ToString();
						break;
					}
				}
				return CPU_ID.Trim();
			}
			catch (Exception ex)
			{
				return "";
			}
		}

		/// <summary>
		/// ANSI entry point; the volume serial comes back through the ref int parameter.
		/// </summary>
		[DllImport("kernel32", EntryPoint = "GetVolumeInformationA")]
		private static extern int GetVolumeInformation(string lpRootPathName, string lpVolumeNameBuffer, int nVolumeNameSize, ref int lpVolumeSerialNumber, ref int lpMaximumComponentLength, ref int lpFileSystemFlags, string lpFileSystemNameBuffer, int nFileSystemNameSize);

	}
}
