/*
 * Loads and changes data in Access .mdb files through one shared OLE DB connection. A caller first
 * calls ConectarBD, then any query method. Each query builds a new adapter and a new DataTable in
 * the shared fields, and lets Fill open and close the connection. Read errors are caught and
 * become a null result. ActualizarBaseDeDatos disposes the connection, so ConectarBD must be
 * called again before the next query.
 */
using Microsoft.VisualBasic;
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Runtime.CompilerServices;

namespace DeleteRowsFromDB
{
    internal static class DBConnection
    {
        /// <summary>
        /// Every method shares this connection; only ConectarBD sets it, and ActualizarBaseDeDatos
        /// disposes it.
        /// </summary>
        private static OleDbConnection con;
        private static OleDbDataAdapter da = new OleDbDataAdapter();
        private static DataTable dt = new DataTable();

        public static void ConectarBD(string nombreBaseDatos)
        {
            // The file name is wrapped in double quotes so that a path with spaces stays one Data
            // Source value.
            string connectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=\"" + nombreBaseDatos + "\"";
            try
            {
                // Building the connection does not open it; if construction throws, con keeps
                // whatever it held before.
                DBConnection.con = new OleDbConnection(connectionString);
            }
            catch (Exception)
            {
            }
        }

        public static DataTable ConectarTablaTextBox()
        {
            string commandString = "SELECT * FROM MachineFeatures";
            DBConnection.da = new OleDbDataAdapter(commandString, DBConnection.con);
            try
            {
                DBConnection.dt = new DataTable();
                // Fill opens the closed connection for the query and closes it again afterwards,
                // so no explicit Open is needed.
                DBConnection.da.Fill(DBConnection.dt);
                return DBConnection.dt;
            }
            catch (Exception)
            {
            }
            return null;
        }

        public static DataTable ConectarTablaDataGridView(string MachineManufacturer, string PlasmaGenerator, string MaterialIndex)
        {
            string commandString = "";
            object[] parameters = new object[0];
            // The "-1" arguments pick one of three queries. All three "-1" lists the
            // manufacturers. A manufacturer alone, e.g. ("X","-1","-1"), lists the distinct
            // generators of X. Any other mix reads the full cutting rows.
            if (MachineManufacturer == "-1" && PlasmaGenerator == "-1" && MaterialIndex == "-1")
            {
                commandString = "SELECT DISTINCT MachineManufacturer FROM TechnologyTable ORDER BY MachineManufacturer";
            }
            else if (MachineManufacturer != "-1" && PlasmaGenerator == "-1" && MaterialIndex == "-1")
            {
                commandString = "SELECT DISTINCT PlasmaGenerator FROM TechnologyTable WHERE MachineManufacturer=? ORDER BY PlasmaGenerator";
                parameters = new object[] { MachineManufacturer ?? "" };
            }
            else
            {
                commandString = "Select PlasmaGenerator,Material,Thickness,InicialPierceHeight,TorchWorkDistance,Amperage,CutSpeedBest,VoltageBest,CutSpeedProduction,VoltageProduction,PierceDelayTime FROM TechnologyTable WHERE MachineManufacturer=? AND PlasmaGenerator=? AND Material=? ORDER BY Material,Thickness";
                // OLE DB binds ? placeholders by position, so this array must keep the order of
                // the WHERE clause; Conversion.Val turns "3" into 3.0, and text with no leading
                // number into 0.
                parameters = new object[] { MachineManufacturer ?? "", PlasmaGenerator ?? "", Conversion.Val(MaterialIndex) };
            }
            DBConnection.da = new OleDbDataAdapter(commandString, DBConnection.con);
            foreach (object parameter in parameters)
            {
                DBConnection.da.SelectCommand.Parameters.AddWithValue("?", parameter);
            }
            try
            {
                DBConnection.dt = new DataTable();
                DBConnection.da.Fill(DBConnection.dt);
                return DBConnection.dt;
            }
            catch (Exception)
            {
            }
            return null;
        }

        public static DataTable ConectarTablaDataGridViewCostos()
        {
            string commandString = "SELECT AlPrice,SteelPrice,StainlessPrice,AlDensity,SteelDensity,StainlessDensity,MachinePrice,EngineeringPrice,EngineeringTime,ProgrammingPrice,ProgrammingTime,SetUpPrice,SetUpTime,GasType1m3,GasType2m3,GasType3m3,GasType4m3,GasType5m3,GasType6m3,GasType7m3,GasType8m3,DefaultGasType,BendingPrice,BendingTime,GrindingPrice,GrindingTime,DrillingPrice,DrillingTime,TappingPrice,TappingTime,CostPerPierce,ElectricityPrice FROM Costs";
            DBConnection.da = new OleDbDataAdapter(commandString, DBConnection.con);
            try
            {
                DBConnection.dt = new DataTable();
                DBConnection.da.Fill(DBConnection.dt);
                return DBConnection.dt;
            }
            catch (Exception)
            {
            }
            return null;
        }

        /// <summary>
        /// Runs any SELECT text the caller gives; the returned rows belong to a new table, so a
        /// later query that replaces dt leaves them unchanged.
        /// </summary>
        public static DataRowCollection DevolverFilasDataTable(string commandString)
        {
            DBConnection.da = new OleDbDataAdapter(commandString, DBConnection.con);
            try
            {
                DBConnection.dt = new DataTable();
                DBConnection.da.Fill(DBConnection.dt);
                return DBConnection.dt.Rows;
            }
            catch (Exception)
            {
            }
            return null;
        }

        /// <summary>
        /// Runs a statement that returns no rows through Fill, so dataSet stays empty; unlike the
        /// read methods, errors here are not caught and reach the caller.
        /// </summary>
        public static void ActualizarBaseDeDatos(string queryString)
        {
            DataSet dataSet = new DataSet();
            // Leaving this block disposes the shared connection, which is why callers reconnect
            // before each statement.
            using (DBConnection.con)
            {
                new OleDbDataAdapter
                {
                    SelectCommand = new OleDbCommand(queryString, DBConnection.con)
                }.Fill(dataSet);
            }
        }

        public static void CerrarBD()
        {
            DBConnection.con.Close();
        }
    }
}
