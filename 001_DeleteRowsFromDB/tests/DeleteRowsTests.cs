/*
 * Runs the built program end to end as a separate dotnet process against a throwaway directory,
 * then checks the database it leaves behind. MakeBase copies the build output into a fresh temp
 * folder and writes a Config.ini that names one manufacturer. Each test then creates Technology
 * Table.mdb in the base folder with Microsoft.Data.Sqlite, runs the program through RunProgram,
 * and reopens the file to read the remaining MachineManufacturer values in ID order. Each setup
 * connection sits in its own using block, so it is closed before the program runs.
 */
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Data.Sqlite;
using Xunit;

namespace DeleteRowsFromDB.Tests
{
    public class DeleteRowsTests
    {
        // Lays out <base>/DeleteRowsFromDB/ (a copy of the built program) and <base>/Config/Config.ini.
        private static string MakeBase(string manufacturer)
        {
            // Each call gets its own uniquely named temp folder, so tests never see each other's
            // files.
            string baseDir = Directory.CreateTempSubdirectory("DeleteRowsFromDB").FullName;
            // The build output folder comes from an assembly metadata entry keyed ProgramOutput,
            // and Single throws if that entry is missing or repeated.
            string from = typeof(DeleteRowsTests).Assembly.GetCustomAttributes<AssemblyMetadataAttribute>()
                .Single(a => a.Key == "ProgramOutput").Value;
            foreach (string file in Directory.GetFiles(from, "*", SearchOption.AllDirectories))
            {
                // Files keep their path relative to the build output, so <out>/runtimes/x.dll
                // lands at <base>/DeleteRowsFromDB/runtimes/x.dll.
                string to = Path.Combine(baseDir, "DeleteRowsFromDB", Path.GetRelativePath(from, file));
                Directory.CreateDirectory(Path.GetDirectoryName(to));
                File.Copy(file, to);
            }
            Directory.CreateDirectory(Path.Combine(baseDir, "Config"));
            // The manufacturer is written after the key unescaped, so MakeBase("") yields an empty
            // Manufacturer= line, which the no-manufacturer test relies on.
            File.WriteAllText(Path.Combine(baseDir, "Config", "Config.ini"), "[MANUFACTURER]\r\nManufacturer=" + manufacturer + "\r\n");
            return baseDir;
        }

        private static (int, string) RunProgram(string baseDir)
        {
            var start = new ProcessStartInfo("dotnet") { RedirectStandardOutput = true, RedirectStandardError = true };
            start.ArgumentList.Add(Path.Combine(baseDir, "DeleteRowsFromDB", "DeleteRowsFromDB.dll"));
            using var process = Process.Start(start);
            // The program's output and error text are joined and serve as the assert message when
            // the exit code is not zero.
            string output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
            process.WaitForExit();
            return (process.ExitCode, output);
        }

        private static SqliteConnection Open(string db)
        {
            // Pooling=False makes disposing the connection release the file, so the program can
            // open it and Directory.Delete can remove it afterwards.
            var con = new SqliteConnection("Data Source=" + db + ";Pooling=False");
            con.Open();
            return con;
        }

        private static string[] Column(SqliteConnection con, string sql)
        {
            using var reader = new SqliteCommand(sql, con).ExecuteReader();
            var values = new System.Collections.Generic.List<string>();
            while (reader.Read()) values.Add(reader.GetString(0));
            return values.ToArray();
        }

        [Fact]
        public void KeepsOnlyTheConfiguredManufacturerInBothTables()
        {
            // The configured name is lower case and contains an apostrophe, yet both the
            // mixed-case and the upper-case rows are expected to survive, so matching must ignore
            // case and treat the quote as data.
            string baseDir = MakeBase("o'neil plasma");
            string db = Path.Combine(baseDir, "Technology Table.mdb");
            using (var con = Open(db))
            {
                // This seeds three manufacturers. Only IDs 2 and 4 of TechnologyTable and ID 2 of
                // MachineFeatures should remain afterwards.
                new SqliteCommand(@"
                    CREATE TABLE TechnologyTable (ID INTEGER PRIMARY KEY, MachineManufacturer TEXT, PlasmaGenerator TEXT, Material INTEGER, Thickness REAL);
                    CREATE TABLE MachineFeatures (ID INTEGER PRIMARY KEY, MachineManufacturer TEXT, TableLength REAL);
                    INSERT INTO TechnologyTable (MachineManufacturer, PlasmaGenerator, Material, Thickness) VALUES
                        ('Acme Cutting', 'PG-45', 1, 3), ('O''Neil Plasma', 'ON-65', 1, 3),
                        ('Nordic Torch', 'NT-105', 2, 12), ('O''NEIL PLASMA', 'ON-65', 2, 6);
                    INSERT INTO MachineFeatures (MachineManufacturer, TableLength) VALUES
                        ('Acme Cutting', 3000), ('O''Neil Plasma', 6000), ('Nordic Torch', 4000);", con).ExecuteNonQuery();
            }

            var (exitCode, output) = RunProgram(baseDir);

            Assert.True(exitCode == 0, output);
            using (var con = Open(db))
            {
                Assert.Equal(new[] { "O'Neil Plasma", "O'NEIL PLASMA" }, Column(con, "SELECT MachineManufacturer FROM TechnologyTable ORDER BY ID"));
                Assert.Equal(new[] { "O'Neil Plasma" }, Column(con, "SELECT MachineManufacturer FROM MachineFeatures ORDER BY ID"));
            }
            Directory.Delete(baseDir, true);
        }

        [Fact]
        public void NoManufacturerConfiguredDeletesNothing()
        {
            // An empty Manufacturer value must leave both tables untouched and still exit with
            // code 0.
            string baseDir = MakeBase("");
            string db = Path.Combine(baseDir, "Technology Table.mdb");
            using (var con = Open(db))
            {
                new SqliteCommand(@"
                    CREATE TABLE TechnologyTable (ID INTEGER PRIMARY KEY, MachineManufacturer TEXT);
                    CREATE TABLE MachineFeatures (ID INTEGER PRIMARY KEY, MachineManufacturer TEXT);
                    INSERT INTO TechnologyTable (MachineManufacturer) VALUES ('Acme Cutting'), ('Nordic Torch');
                    INSERT INTO MachineFeatures (MachineManufacturer) VALUES ('Acme Cutting');", con).ExecuteNonQuery();
            }

            var (exitCode, output) = RunProgram(baseDir);

            Assert.True(exitCode == 0, output);
            using (var con = Open(db))
            {
                Assert.Equal(new[] { "Acme Cutting", "Nordic Torch" }, Column(con, "SELECT MachineManufacturer FROM TechnologyTable ORDER BY ID"));
                Assert.Equal(new[] { "Acme Cutting" }, Column(con, "SELECT MachineManufacturer FROM MachineFeatures ORDER BY ID"));
            }
            Directory.Delete(baseDir, true);
        }

        [Fact]
        public void MissingDatabaseFailsAndCreatesNoFile()
        {
            // No database file is created here, so the program must exit with a non-zero code and
            // must not create the file by trying to open it.
            string baseDir = MakeBase("Acme Cutting");

            var (exitCode, _) = RunProgram(baseDir);

            Assert.NotEqual(0, exitCode);
            Assert.False(File.Exists(Path.Combine(baseDir, "Technology Table.mdb")));
            Directory.Delete(baseDir, true);
        }
    }
}
