/*
 * Reads and writes an INI file through the Windows profile-string API, and uses its configured
 * manufacturer to prune two database tables. IniFile must set the path before any read or write.
 */
using Microsoft.VisualBasic;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace DeleteRowsFromDB
{
	internal static class Ini
	{
		public static string INIpath;

		[DllImport("kernel32", EntryPoint = "WritePrivateProfileString")]
		private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

		[DllImport("kernel32", EntryPoint = "GetPrivateProfileString")]
		private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

		public static void IniFile(string INIPath1)
		{
			INIpath = INIPath1;
		}

		public static void EscribirIni(string Section, string Key, string Value)
		{
			// Every comma becomes a dot, so "1,5" is stored as "1.5".
			Value = Strings.Replace(Value, ",", ".", 1, -1, CompareMethod.Binary);
			Ini.WritePrivateProfileString(Section, Key, Value, INIpath);
		}

		public static string LeerIni(string Section, string Key)
		{
			// The buffer holds 255 characters plus the terminator, so a longer value comes back
			// cut short; a missing key yields the empty default.
			StringBuilder stringBuilder = new StringBuilder(256);
			int capacity = stringBuilder.Capacity;
			Ini.GetPrivateProfileString(Section, Key, "", stringBuilder, capacity, INIpath);
			return stringBuilder.ToString();
		}

        public static void DeleteRows()
        {
            string Mfr = LeerIni("MANUFACTURER", "Manufacturer");
            // With no manufacturer configured every row would go, so nothing is deleted.
            if (Mfr.Length == 0)
            {
                return;
            }
            // The name is uppercased and each single quote doubled, so "ab'c" becomes "AB''C" and
            // stays one SQL string literal.
            string safeMfr = Strings.Replace(Strings.UCase(Mfr), "'", "''", 1, -1, CompareMethod.Binary);
            DBConnection.ConectarBD(Module1.sMain + "Technology Table.mdb");
            DBConnection.ActualizarBaseDeDatos("DELETE FROM TechnologyTable WHERE NOT MachineManufacturer='" + safeMfr + "'");
            // The previous delete disposed the connection, so it is rebuilt before the second
            // table.
            DBConnection.ConectarBD(Module1.sMain + "Technology Table.mdb");
            DBConnection.ActualizarBaseDeDatos("DELETE FROM MachineFeatures WHERE NOT MachineManufacturer='" + safeMfr + "'");
            DBConnection.CerrarBD();
        }
    }
}
