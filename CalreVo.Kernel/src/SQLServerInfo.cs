/*
 * Reads the Windows registry under HKEY_LOCAL_MACHINE to report the setup details of one named SQL
 * Server instance. It tries the native view first and falls back to WOW6432Node when that view has
 * nothing. Two readers build the same "label : value" text: one looks the instance up in the
 * "Instance Names\SQL" key, the other scans subkeys whose names begin with "MSSQL.".
 * Controler_Installation tries the lookup first and the scan second, and both readers end with the
 * status of the "MSSQL$" service that ServiceIsRunning also queries.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using System.Management;
using CalreVo.Kernel;

namespace CalreVo.Kernel
{
	public class SQLServerInfo
	{
		/// <summary>
		/// Instance name used by every method here: it is compared case-insensitively with registry
		/// data and added after "MSSQL$" to form the Windows service name.
		/// </summary>
		private static string _SQLServerInstanceRef = "SQLExpress_VSW";

		/// <summary>
		/// Returns an empty string when no "MSSQL." subkey has a default value equal to the
		/// instance name, and stops at the first one that does.
		/// </summary>
		public static string Controle_v1()
		{
			ClaRegistryBase l_Reg = new ClaRegistryBase();
			string l_SubKey_SQLServer_Instance;
			string[] l_Keys = l_Reg.GetSubKeys(Registry.LocalMachine, l_SubKey_SQLServer_Instance = "SOFTWARE\\Microsoft\\Microsoft SQL Server");
			bool l_Is_Wow6432_Node = false;
			// An upper bound of -1 means an empty array, so the native view has no SQL Server key;
			// the 32-bit view is tried instead and the flag adds a WOW64 line to the output.
			if (l_Keys.GetUpperBound(0) == -1)
			{
				l_Keys = l_Reg.GetSubKeys(Registry.LocalMachine, l_SubKey_SQLServer_Instance = "SOFTWARE\\WOW6432NODE\\Microsoft\\Microsoft SQL Server");
				l_Is_Wow6432_Node = true;
			}
			ArrayList l_ValueNames_To_Read = new ArrayList
			{
				"Edition",
				"Version",
				"PatchLevel",
				"Collation",
				"SqlProgramDir",
				"SQLDataRoot"
			};
			string l_Return = "";
			if (l_Keys.GetUpperBound(0) > -1)
			{
				int l_LastIndex = l_Keys.GetUpperBound(0);
				for (int i = 0; i <= l_LastIndex; i++)
				{
					if (l_Keys[i].Length > 6 && (l_Keys[i].Substring(0, 6) == "MSSQL."))
					{
						string l_SubKey = l_SubKey_SQLServer_Instance + "\\" + l_Keys[i];
						// An empty value name reads the key's default value, which is compared
						// with the instance name.
						if (string.Compare(l_Reg.ReadValue(Registry.LocalMachine, l_SubKey, "", ""), _SQLServerInstanceRef, true) == 0)
						{
							l_Return = "ID Instance";
							// Each label is padded to 19 characters before ": " so the values line
							// up in one column.
							l_Return = l_Return.PadRight(19) + ": " + l_Keys[i];
							if (l_Is_Wow6432_Node)
							{
								l_Return = l_Return + Environment.NewLine + "WOW64 Emulator".PadRight(19) + ": " + l_Is_Wow6432_Node.ToString();
							}
							l_SubKey = l_SubKey_SQLServer_Instance + "\\" + l_Keys[i] + "\\Setup";
							foreach (string l_ValueName in l_ValueNames_To_Read)
							{
								l_Return = l_Return + Environment.NewLine + l_ValueName.PadRight(19) + ": " + l_Reg.ReadValue(Registry.LocalMachine, l_SubKey, l_ValueName, "");
							}
							l_Return = l_Return + Environment.NewLine + "Service".PadRight(19) + ": " + SystemTools.GetServiceStatus("MSSQL$" + _SQLServerInstanceRef);
							break;
						}
					}
				}
			}
			return l_Return;
		}

		/// <summary>
		/// Column 0 of each row read from "Instance Names\SQL" is compared with the instance name,
		/// and column 1 names the subkey whose Setup values are listed.
		/// </summary>
		public static string Controle_v2()
		{
			bool l_Is_Wow6432_Node = false;
			string l_SubKey_SQLServer_Instance;
			string[,] l_Data = new ClaRegistryBase().ReadKey(Registry.LocalMachine, (l_SubKey_SQLServer_Instance = "SOFTWARE\\Microsoft\\Microsoft SQL Server") + "\\Instance Names\\SQL");
			if (l_Data.GetUpperBound(0) == -1)
			{
				l_Data = new ClaRegistryBase().ReadKey(Registry.LocalMachine, (l_SubKey_SQLServer_Instance = "SOFTWARE\\WOW6432NODE\\Microsoft\\Microsoft SQL Server") + "\\Instance Names\\SQL");
				l_Is_Wow6432_Node = true;
			}
			ArrayList l_ValueNames_To_Read = new ArrayList
			{
				"Version",
				"PatchLevel",
				"Edition",
				"Collation",
				"SqlProgramDir",
				"SQLDataRoot"
			};
			string l_Return = "";
			if (l_Data.GetUpperBound(0) > -1)
			{
				int l_LastIndex = l_Data.GetUpperBound(0);
				for (int i = 0; i <= l_LastIndex; i++)
				{
					if (string.Compare(l_Data[i, 0], _SQLServerInstanceRef, true) == 0)
					{
						l_Return = "ID Instance";
						// With only one column, the result is the unpadded "ID Instance" label
						// followed by the service line.
						if (l_Data.GetUpperBound(1) > 0)
						{
							l_Return = l_Return.PadRight(19) + ": " + l_Data[i, 1];
							if (l_Is_Wow6432_Node)
							{
								l_Return = l_Return + Environment.NewLine + "WOW64 Emulator".PadRight(19) + ": " + l_Is_Wow6432_Node.ToString();
							}
							string l_SubKey = l_SubKey_SQLServer_Instance + "\\" + l_Data[i, 1] + "\\Setup";
							foreach (string l_ValueName in l_ValueNames_To_Read)
							{
								string l_Value = new ClaRegistryBase().ReadValue(Registry.LocalMachine, l_SubKey, l_ValueName, "");
								if (l_ValueName == "Version")
								{
									l_Value = Get_Description_From_Version(l_Value);
								}
								l_Return = l_Return + Environment.NewLine + l_ValueName.PadRight(19) + ": " + l_Value;
							}
						}
						l_Return = l_Return + Environment.NewLine + "Service".PadRight(19) + ": " + SystemTools.GetServiceStatus("MSSQL$" + _SQLServerInstanceRef);
						break;
					}
				}
			}
			return l_Return;
		}

		/// <summary>
		/// Maps the text before the first dot to a release year and keeps the raw string in
		/// parentheses. For example, "10.50.1600.1" splits into "10" and "50" and gives "2008 R2
		/// (10.50.1600.1)". An empty input gives "", and an unlisted major such as "14" is returned
		/// unchanged.
		/// </summary>
		public static string Get_Description_From_Version(string p_Version)
		{
			if (p_Version.Length == 0)
			{
				return "";
			}
			string[] l_Split = p_Version.Split('.');
			string l_Return = "";
			switch (l_Split[0])
			{
			case "9":
				l_Return = "2005";
				break;
			case "10":
				l_Return = "2008";
				if (l_Split.Length > 1 && l_Split[1].StartsWith("5"))
				{
					l_Return += " R2";
				}
				break;
			case "11":
				l_Return = "2012";
				break;
			case "12":
				l_Return = "2014";
				break;
			case "13":
				l_Return = "2016";
				break;
			default:
				return p_Version;
			}
			return l_Return + " (" + p_Version + ")";
		}

		/// <summary>
		/// Any exception is recorded and then cleared in the Visual Basic error state. The result
		/// then stays an empty string, because that is its value before either reader has produced
		/// a report.
		/// </summary>
		public static string Controler_Installation()
		{
			string l_Return = "";
			try
			{
				l_Return = Controle_v2();
				if (l_Return.Length > 0)
				{
					return l_Return;
				}
				l_Return = Controle_v1();
				if (l_Return.Length > 0)
				{
					return l_Return;
				}
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				ProjectData.ClearProjectError();
			}
			return l_Return;
		}

		public static bool ServiceIsRunning()
		{
			return SystemTools.ServiceIsRunning("MSSQL$" + _SQLServerInstanceRef);
		}

	}
}
