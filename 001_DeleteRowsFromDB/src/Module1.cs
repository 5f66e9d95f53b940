/*
 * Derives the install root, sets the INI path under it, then prunes the database.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using Microsoft.VisualBasic;

namespace DeleteRowsFromDB
{
	internal static class Module1
	{
        public static string sMain = "0";

        [STAThread]
        public static void Main()
        {
            // Drops the last 17 characters of the base directory; e.g. a 40-character path keeps
            // its first 23.
            Module1.sMain = Strings.Mid(AppDomain.CurrentDomain.BaseDirectory, 1, checked(Strings.Len(AppDomain.CurrentDomain.BaseDirectory) - 17));
            Ini.IniFile(Module1.sMain + "Config\\Config.ini");
            Ini.DeleteRows();
        }
    }
}
