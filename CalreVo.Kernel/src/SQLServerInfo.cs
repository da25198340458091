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
	/// <summary>
	/// Reports setup values and service state for the instance named _SQLServerInstanceRef. The
	/// lines are aligned as labels padded to 19 characters followed by ": ".
	/// </summary>
	public class SQLServerInfo
	{
		private static string _SQLServerInstanceRef = "SQLExpress_VSW";

		public static string Controle_v1()
		{
			ClaRegistryBase claRegistryBase = new ClaRegistryBase();
			string text2;
			// The native registry view is tried first. When it has no subkeys, the WOW6432Node
			// view is used, and the flag makes the report show "WOW64 Emulator: True".
			string[] subKeys = claRegistryBase.GetSubKeys(Registry.LocalMachine, text2 = "SOFTWARE\\Microsoft\\Microsoft SQL Server");
			bool flag = false;
			if (subKeys.GetUpperBound(0) == -1)
			{
				string text;
				subKeys = claRegistryBase.GetSubKeys(Registry.LocalMachine, text = "SOFTWARE\\WOW6432NODE\\Microsoft\\Microsoft SQL Server");
				flag = true;
				text2 = text;
			}
			ArrayList arrayList = new ArrayList
			{
				"Edition",
				"Version",
				"PatchLevel",
				"Collation",
				"SqlProgramDir",
				"SQLDataRoot"
			};
			string text3 = "";
			if (subKeys.GetUpperBound(0) > -1)
			{
				int upperBound = subKeys.GetUpperBound(0);
				for (int i = 0; i <= upperBound; i++)
				{
					// Only subkeys starting with "MSSQL." are considered, and there must be at
					// least one character after the prefix.
					if (subKeys[i].Length > 6 && (subKeys[i].Substring(0, 6) == "MSSQL."))
					{
						string text4 = text2 + "\\" + subKeys[i];
						string text5 = "";
						string text6 = "";
						if (string.Compare(claRegistryBase.ReadValue(Registry.LocalMachine, text4, text5, text6), _SQLServerInstanceRef, true) == 0)
						{
							text3 = "ID Instance";
							text3 = text3.PadRight(19) + ": " + subKeys[i];
							if (flag)
							{
								text3 = text3 + Environment.NewLine + "WOW64 Emulator".PadRight(19) + ": " + flag.ToString();
							}
							text4 = text2 + "\\" + subKeys[i] + "\\Setup";
							foreach (string item in arrayList)
							{
								string text7 = "";
								text3 = text3 + Environment.NewLine + item.PadRight(19) + ": " + claRegistryBase.ReadValue(Registry.LocalMachine, text4, item, text7);
							}
							// The service name is "MSSQL$" followed by the instance name.
							text3 = text3 + Environment.NewLine + "Service".PadRight(19) + ": " + SystemTools.GetServiceStatus("MSSQL$" + _SQLServerInstanceRef);
							// Only the first matching instance is reported.
							break;
						}
					}
				}
			}
			return text3;
		}

		public static string Controle_v2()
		{
			bool flag = false;
			string result;
			string text2;
			string sub_key;
			// Column 0 of each row is compared with the instance name, and column 1 is used as the
			// subkey that holds the instance's Setup key.
			string[,] array = new ClaRegistryBase().ReadKey(Registry.LocalMachine, text2 = (sub_key = (result = "SOFTWARE\\Microsoft\\Microsoft SQL Server")) + "\\Instance Names\\SQL");
			if (array.GetUpperBound(0) == -1)
			{
				string text;
				array = new ClaRegistryBase().ReadKey(Registry.LocalMachine, text = (sub_key = (text2 = "SOFTWARE\\WOW6432NODE\\Microsoft\\Microsoft SQL Server")) + "\\Instance Names\\SQL");
				flag = true;
				result = text2;
			}
			ArrayList arrayList = new ArrayList
			{
				"Version",
				"PatchLevel",
				"Edition",
				"Collation",
				"SqlProgramDir",
				"SQLDataRoot"
			};
			string text3 = "";
			if (array.GetUpperBound(0) > -1)
			{
				int upperBound = array.GetUpperBound(0);
				for (int i = 0; i <= upperBound; i++)
				{
					if (string.Compare(array[i, 0], _SQLServerInstanceRef, true) == 0)
					{
						text3 = "ID Instance";
						// Without a second column, only the bare "ID Instance" label and the
						// service line are produced.
						if (array.GetUpperBound(1) > 0)
						{
							text3 = text3.PadRight(19) + ": " + array[i, 1];
							if (flag)
							{
								text3 = text3 + Environment.NewLine + "WOW64 Emulator".PadRight(19) + ": " + flag.ToString();
							}
							sub_key = result + "\\" + array[i, 1] + "\\Setup";
							foreach (string item in arrayList)
							{
								string value = "";
								string text4 = new ClaRegistryBase().ReadValue(Registry.LocalMachine, sub_key, item, value);
								if (item == "Version")
								{
									text4 = Get_Description_From_Version(text4);
								}
								text3 = text3 + Environment.NewLine + item.PadRight(19) + ": " + text4;
							}
						}
						text3 = text3 + Environment.NewLine + "Service".PadRight(19) + ": " + SystemTools.GetServiceStatus("MSSQL$" + _SQLServerInstanceRef);
						break;
					}
				}
			}
			return text3;
		}

		/// <summary>
		/// Maps the major version to a release name, e.g. "12.0.2000.8" gives "2014 (12.0.2000.8)".
		/// An unknown major version is returned unchanged, and an empty version returns "".
		/// </summary>
		public static string Get_Description_From_Version(string p_Version)
		{
			if (p_Version.Length == 0)
			{
				return "";
			}
			string[] array = p_Version.Split('.');
			string result = "";
			switch (array[0])
			{
			case "9":
				result = "2005";
				break;
			case "10":
				result = "2008";
				// A minor version starting with 5 under major 10 is the R2 release.
				if (array.Length > 1 && array[1].StartsWith("5"))
				{
					result += " R2";
				}
				break;
			case "11":
				result = "2012";
				break;
			case "12":
				result = "2014";
				break;
			case "13":
				result = "2016";
				break;
			default:
				return p_Version;
			}
			return result + " (" + p_Version + ")";
		}

		/// <summary>
		/// The Instance Names lookup is tried first and the scan of MSSQL.* keys is the fallback.
		/// Any exception is swallowed, and in that case an empty string is returned.
		/// </summary>
		public static string Controler_Installation()
		{
			string text = "";
			try
			{
				text = Controle_v2();
				if (text.Length > 0)
				{
					return text;
				}
				text = Controle_v1();
				if (text.Length > 0)
				{
					return text;
				}
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				ProjectData.ClearProjectError();
			}
			return text;
		}

		public static bool ServiceIsRunning()
		{
			return SystemTools.ServiceIsRunning("MSSQL$" + _SQLServerInstanceRef);
		}

	}
}
