/*
 * Holds the connection settings for a Hazus SQL Server and uses them to read study regions, FIPS
 * codes, return periods and view definitions. HazusSQLServerInfo carries the instance name,
 * credentials and authentication mode. It can copy, clone, compare and round-trip them through an
 * IDictionary. HazusSQLServer inherits those settings, builds connection strings from them and
 * keeps one long-lived connection in _sqlInstance. GetStudyAreaFips and GetReturnPeriods open that
 * connection on demand and switch it to the study area's database, but GetViewDefinition and the
 * Execute methods expect it to be open already. GetStudyRegions uses its own short-lived
 * connection, and the static FindSQLInstances lists candidate server names from network browsing
 * or from running local services.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Sql;
using System.Data.SqlClient;
using System.ServiceProcess;

namespace RenmeLix.HazusRiskAssessment
{
    public class HazusSQLServerInfo : ICloneable
    {
        protected string _instanceName;
        protected string _userID;
        protected string _userPW;
        protected ecv_RA_SQLAuthenticationMode _authMode;

        /// <summary>
        /// Used as the Initial Catalog in GetStudyRegions. Only Clone carries it to another object;
        /// ApplySettings, Load, Save and Equals all ignore it.
        /// </summary>
        protected string _sysCatName = "syHazus";
        protected string _provider = "SQLOLEDB.1";

        /// <summary>
        /// With these defaults GetServerConnectionString yields "Data Source=;Integrated
        /// Security=SSPI" until InstanceName is set.
        /// </summary>
        public HazusSQLServerInfo()
        {
            _instanceName = "";
            _userID = "";
            _userPW = "";
            _authMode = ecv_RA_SQLAuthenticationMode.Windows;
        }
        
        public HazusSQLServerInfo(string instanceName, string userID, string password,
            ecv_RA_SQLAuthenticationMode mode)
        {
            _instanceName = instanceName;
            _userID = userID;
            _userPW = password;
            _authMode = mode;
        }

        public string InstanceName { get { return _instanceName; } set { _instanceName = value; } }

        public string UserID { get { return _userID; } set { _userID = value; } }

        public string Password { get { return _userPW; } set { _userPW = value; } }

        public ecv_RA_SQLAuthenticationMode AuthenticationMode { get { return _authMode; } set { _authMode = value; } }

        /// <summary>
        /// Write-only and internal, so only code in this assembly, such as Clone, can change the
        /// catalog name.
        /// </summary>
        internal string SystemCatalogName { set { _sysCatName = value; } }

        internal string Provider { set { _provider = value; } }

        /// <summary>
        /// Copies only the four public settings, so this object's catalog name and provider stay as
        /// they were.
        /// </summary>
        public void ApplySettings( HazusSQLServerInfo hazusSQLObj )
        {
            _authMode = hazusSQLObj.AuthenticationMode;
            _instanceName = hazusSQLObj.InstanceName;
            _userID = hazusSQLObj.UserID;
            _userPW = hazusSQLObj.Password;
        }

        /// <summary>
        /// Goes through the internal setters so the clone keeps the catalog name and provider,
        /// which the four-argument constructor alone would reset to their defaults.
        /// </summary>
        public object Clone()
        {
            HazusSQLServerInfo cloneObj = new HazusSQLServerInfo( this._instanceName, this._userID, 
                this._userPW, this._authMode );
            cloneObj.SystemCatalogName = this._sysCatName;
            cloneObj.Provider = this._provider;
            return cloneObj;
        }

        /// <summary>
        /// Every key is optional, and a missing or null entry leaves the current value. Save writes
        /// AuthenticationMode as an int and the cast below unboxes it directly, so a stored value
        /// of another boxed type, such as a string, throws InvalidCastException.
        /// </summary>
        public void Load( IDictionary settings )
        {
            if ( settings[ "InstanceName" ] != null )
                _instanceName = Convert.ToString( settings[ "InstanceName" ] );
            if ( settings[ "UserID" ] != null )
                _userID = Convert.ToString( settings[ "UserID" ] );
            if ( settings[ "UserPassword" ] != null )
                _userPW = Convert.ToString( settings[ "UserPassword" ] );
            if ( settings[ "AuthenticationMode" ] != null )
                _authMode = (ecv_RA_SQLAuthenticationMode)settings[ "AuthenticationMode" ];
        }

        /// <summary>
        /// Overwrites all four keys every time, storing the mode as an Int32 so that Load can cast
        /// it back.
        /// </summary>
        public void Save( IDictionary settings )
        {
            settings[ "InstanceName" ] = _instanceName;
            settings[ "UserID" ] = _userID;
            settings[ "UserPassword" ] = _userPW;
            settings[ "AuthenticationMode" ] = Convert.ToInt32( _authMode );
        }

        /// <summary>
        /// An overload with an extra flag, not an override of object.Equals. Instance name and user
        /// ID match case-insensitively, so "SRV\HAZUS" equals "srv\hazus", but the password must
        /// match case-sensitively. With compareAuth false, Windows and SQLServer modes with the
        /// same strings compare equal. Catalog name and provider are never compared.
        /// </summary>
        public bool Equals( object obj, bool compareAuth )
        {
            HazusSQLServerInfo sqlObj = obj as HazusSQLServerInfo;
            if (sqlObj == null) { return false; }

            if (compareAuth && (AuthenticationMode != sqlObj.AuthenticationMode)) { return false; }

            if ((string.Compare(InstanceName, sqlObj.InstanceName, true) != 0) ||
                (string.Compare(UserID, sqlObj.UserID, true) != 0) ||
                (string.Compare(Password, sqlObj.Password) != 0))
                { return false; }

            return true;
        }
    }

    public class HazusSQLServer : HazusSQLServerInfo, IDisposable
    {
        /// <summary>
        /// Null until Connect runs. Its current database moves to whichever study area was last
        /// selected, so later calls such as GetViewDefinition run against that database.
        /// </summary>
        private SqlConnection _sqlInstance;

        /// <summary>
        /// Table and column names in the system catalog that GetStudyRegions reads.
        /// </summary>
        private string _tblStudyRegions = "syStudyRegion";
        private string _fldRegionID = "RegionID";
        private string _fldRegionName = "RegionName";
        private string _fldHasEq = "HasEqHazard";
        private string _fldHasFl = "HasFlHazard";
        private string _fldHasHu = "HasHuHazard";
        private string _fldDesc = "Description";
        private string _fldDate = "LastAccess";

        /// <summary>
        /// Tract-level FIPS source in a study area database, used for every boundary type except
        /// County.
        /// </summary>
        private string _tblTracts = "hzTract";
        private string _fldTractFips = "Tract";

        private string _tblRegions = "hzCounty";
        private string _fldRegionFips = "CountyFips";

        public HazusSQLServer()
        {
            _sqlInstance = null;
        }

        /// <summary>
        /// Takes only the four public settings, so the catalog name and provider come from the
        /// field defaults, not from sqlSettings.
        /// </summary>
        public HazusSQLServer( HazusSQLServerInfo sqlSettings )
            : this( sqlSettings.InstanceName, sqlSettings.UserID, sqlSettings.Password, sqlSettings.AuthenticationMode )
        {
        }

        public HazusSQLServer( string instance, string userID, string password, ecv_RA_SQLAuthenticationMode mode)
            : base( instance, userID, password, mode )
        {
        }

        /// <summary>
        /// No Initial Catalog is given, so the connection starts in the login's default database
        /// and callers switch with SetDatabase. If Open throws, _sqlInstance is still assigned but
        /// not open, and IsConnected reports false.
        /// </summary>
        public void Connect()
        {
            string sqlString = GetServerConnectionString();
            _sqlInstance = new SqlConnection( sqlString );
            _sqlInstance.Open();
        }

        /// <summary>
        /// Only the Open state counts, so Connecting or Broken connections report false.
        /// </summary>
        public bool IsConnected()
        {
            if ( _sqlInstance == null )
                return false;
            return ( _sqlInstance.State == ConnectionState.Open );
        }

        /// <summary>
        /// Close errors are swallowed and the field is always cleared, so the next on-demand query
        /// builds a fresh connection.
        /// </summary>
        public void CloseConnection()
        {
            try
            {
                if (_sqlInstance != null && _sqlInstance.State != ConnectionState.Closed)
                {
                    _sqlInstance.Close();
                }
            }
            catch
            {
                // no need to worry if we couldn't close the connection
            }
            _sqlInstance = null;
        }

        /// <summary>
        /// For example, instance "SRV\HAZUS" in SQLServer mode with user "hz" and password "pw"
        /// gives "Data Source=SRV\HAZUS;Password=pw;User ID=hz". Every other mode gets Integrated
        /// Security=SSPI and ignores the user ID and password.
        /// </summary>
        private string GetServerConnectionString()
        {
            string sqlString = "Data Source=" + _instanceName;
            if ( _authMode == ecv_RA_SQLAuthenticationMode.SQLServer )
                sqlString += ";Password=" + _userPW + ";User ID=" + _userID;
            else
                sqlString += ";Integrated Security=SSPI";
            return sqlString;
        }

        /// <summary>
        /// Opens a separate connection on the system catalog, so it works without Connect and
        /// leaves _sqlInstance and its current database untouched.
        /// </summary>
        public List<HazusStudyRegion> GetStudyRegions()
        {
            string sqlString = GetServerConnectionString();
            sqlString += ";Initial Catalog=" + _sysCatName;

            List<HazusStudyRegion> regionNames = new List<HazusStudyRegion>();
            using ( SqlConnection sqlCon = new SqlConnection(sqlString))
            {
                SqlDataReader rdr = null;
                try
                {
                    sqlCon.Open();
                    SqlCommand cmd = new SqlCommand( "Select * from " + _tblStudyRegions, sqlCon );
                    rdr = cmd.ExecuteReader();
                    // Ordinals are looked up once before the loop; GetOrdinal throws
                    // IndexOutOfRangeException if a column is missing.
                    int idRgnId = rdr.GetOrdinal( _fldRegionID );
                    int idRgnName = rdr.GetOrdinal( _fldRegionName );
                    int idHasEq = rdr.GetOrdinal( _fldHasEq );
                    int idHasFl = rdr.GetOrdinal( _fldHasFl );
                    int idHasHu = rdr.GetOrdinal( _fldHasHu );
                    int idDesc = rdr.GetOrdinal( _fldDesc );
                    int idLastAccess = rdr.GetOrdinal( _fldDate );
                    while ( rdr.Read() )
                    {
                        HazusStudyRegion rgn = new HazusStudyRegion(
                            Convert.ToInt32( rdr[ idRgnId ] ), rdr[ idRgnName ].ToString() );
                        // A hazard flag is added only when its column equals 1. For example,
                        // HasEq=1, HasFl=0 and HasHu=1 give Earthquake|Hurricane. A DBNull in
                        // these columns makes Convert.ToInt32 throw InvalidCastException.
                        if ( Convert.ToInt32( rdr[ idHasEq ] ) == 1 )
                            rgn.EventTypes |= ecv_RAHazardEventType.Earthquake;
                        if ( Convert.ToInt32( rdr[ idHasFl ] ) == 1 )
                            rgn.EventTypes |= ecv_RAHazardEventType.Flood;
                        if ( Convert.ToInt32( rdr[ idHasHu ] ) == 1 )
                            rgn.EventTypes |= ecv_RAHazardEventType.Hurricane;
                        rgn.Description = rdr[ idDesc ].ToString();
                        // Stored through ToString, so a date column is rendered in the current
                        // culture's format.
                        rgn.LastAccessDate = rdr[ idLastAccess ].ToString();
                        regionNames.Add( rgn );
                    }
                }
                catch ( Exception ex )
                {
                    throw ex;
                }
                finally
                {
                    // The reader is closed before the connection; the using block then disposes
                    // the connection as well.
                    if ( rdr != null && !rdr.IsClosed )
                        rdr.Close();
                    if (sqlCon.State != ConnectionState.Closed)
                        sqlCon.Close();
                }
            }
            return regionNames;
        }

        /// <summary>
        /// Treats studyArea as a database name on the shared connection and leaves the connection
        /// open in that database. County reads hzCounty.CountyFips, and any other boundary type
        /// reads hzTract.Tract. Every row's value is returned as a string in reader order,
        /// duplicates included.
        /// </summary>
        public List<string> GetStudyAreaFips( string studyArea, ecv_RABoundaryType regionType )
        {
            List<string> fips = new List<string>();
            SqlDataReader rdr = null;
            try
            {
                if ( ( _sqlInstance == null ) || ( _sqlInstance.State == ConnectionState.Closed ) )
                    Connect();

                if ( _sqlInstance.Database != studyArea )
                    _sqlInstance.ChangeDatabase( studyArea );

                string tblName, fldName;
                // The branch picks both the table and its column, so the two always come from the
                // same boundary level.
                if ( regionType == ecv_RABoundaryType.County )
                {
                    tblName = _tblRegions;
                    fldName = _fldRegionFips;
                }
                else
                {
                    tblName = _tblTracts;
                    fldName = _fldTractFips;
                }
                    
                SqlCommand cmd = new SqlCommand( "Select * from " + tblName, _sqlInstance );
                rdr = cmd.ExecuteReader();
                int idFips = rdr.GetOrdinal( fldName );
                while ( rdr.Read() )
                {
                    fips.Add( rdr[ idFips ].ToString() );
                }
            }
            catch ( Exception ex )
            {
                throw ex;
            }
            finally
            {
                // The reader must be closed because the shared SqlConnection allows only one open
                // reader at a time unless multiple active result sets are enabled.
                if ( rdr != null && !rdr.IsClosed )
                {
                    rdr.Close();
                    rdr = null;
                }
            }
            return fips;
        }

        /// <summary>
        /// Flood reads ParmValue rows whose key is Selected_Rtn_Period, Hurricane reads
        /// huReturn_Periods, and any other event type returns an empty list. Every exception,
        /// including a failed Connect, is swallowed. If reading fails midway, the values parsed so
        /// far are returned unsorted.
        /// </summary>
        public List<string> GetReturnPeriods( string studyArea, ecv_RAHazardEventType eventType )
        {
            List<string> periodNames = new List<string>();
            List<double> returnPeriods = new List<double>();
            SqlDataReader rdr = null;
            try
            {
                if ((_sqlInstance == null) || (_sqlInstance.State == ConnectionState.Closed))
                    Connect();
                SetDatabase(studyArea);

                string sql = "", col = "";
                if (eventType == ecv_RAHazardEventType.Flood)
                {
                    sql = "SELECT * FROM dbo.flStudyCaseParms WHERE ParmKey = 'Selected_Rtn_Period'";
                    col = "ParmValue";
                }
                else if (eventType == ecv_RAHazardEventType.Hurricane)
                {
                    sql = "SELECT * FROM dbo.huReturn_Periods";
                    col = "Return_Period";
                }
                if (sql != "")
                {
                    SqlCommand cmd = new SqlCommand(sql, _sqlInstance);
                    rdr = cmd.ExecuteReader();
                    int idx = rdr.GetOrdinal(col);
                    double val;
                    while (rdr.Read())
                    {
                        // Values that do not parse as doubles in the current culture are skipped
                        // rather than failing the whole read.
                        if (Double.TryParse(rdr[idx].ToString(), out val))
                            returnPeriods.Add(val);
                    }
                    // Sorting as numbers keeps "25" before "100", which sorting the raw strings
                    // would not. For example, "500", "100", "x", "25" become 25, 100, 500.
                    returnPeriods.Sort();
                }
            }
            catch
            { }
            finally
            {
                if (rdr != null && !rdr.IsClosed)
                {
                    rdr.Close();
                    rdr = null;
                }
            }
            // Converting back through double.ToString normalises the text, so a stored "100.0"
            // comes out as "100".
            foreach (double rtn in returnPeriods)
                periodNames.Add(rtn.ToString());
            return periodNames;
        }

        /// <summary>
        /// Set the active database. Returns true if the database was changed to the requested 
        /// one, false if the database was already set to the passed in database, or throws
        /// and exception.
        /// </summary>
        /// <param name="databaseName"></param>
        /// <returns></returns>
        internal bool SetDatabase(string databaseName)
        {
            // Requires Connect to have run first; a null _sqlInstance throws
            // NullReferenceException here.
            bool rtnDbChanged = false;
            if (_sqlInstance.Database != databaseName)
            {
                _sqlInstance.ChangeDatabase(databaseName);
                rtnDbChanged = true;
            }
            return rtnDbChanged;
        }

        /// <summary>
        /// Looks the view up in the shared connection's current database, so call SetDatabase
        /// first. A view that is not found, or any error, yields "". The null coalescing makes sure
        /// the parameter always carries a string value.
        /// </summary>
        internal string GetViewDefinition(string viewName)
        {
            string sql = "SELECT * FROM INFORMATION_SCHEMA.VIEWS WHERE TABLE_NAME = @viewName";

            string def = "";
            SqlDataReader rdr = null;
            try
            {
                SqlCommand cmd = new SqlCommand(sql, _sqlInstance);
                cmd.Parameters.AddWithValue("@viewName", viewName ?? "");
                rdr = cmd.ExecuteReader();
                if (rdr.Read())
                {
                    try
                    {
                        def = rdr["VIEW_DEFINITION"].ToString();
                    }
                    catch { }
                }
                // Closing here frees the connection for the next command; the finally block only
                // acts if an exception skipped this line.
                rdr.Close();
            }
            catch
            { }
            finally
            {
                if (rdr != null && !rdr.IsClosed)
                    rdr.Close();
            }
            return def;
        }

        /// <summary>
        /// Runs on the shared connection in its current database. Exceptions propagate, and the
        /// result is the number of affected rows that ExecuteNonQuery reports.
        /// </summary>
        internal int ExecuteSqlNonQuery(string commandString)
        {
            SqlCommand cmd = new SqlCommand(commandString, _sqlInstance);
            return cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// The returned reader occupies the shared connection, so the caller must close it before
        /// issuing another command here.
        /// </summary>
        internal SqlDataReader ExecuteSqlReader(string commandString)
        {
            SqlCommand cmd = new SqlCommand(commandString, _sqlInstance);
            return cmd.ExecuteReader();
        }

        /// <summary>
        /// Unlike CloseConnection it calls Close without checking the state, which is harmless
        /// because closing an already closed SqlConnection does nothing.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (_sqlInstance != null)
                    _sqlInstance.Close();
            }
            catch
            {
                // no need to worry if we couldn't close the connection
            }
            _sqlInstance = null;
        }
        public static ArrayList FindSQLInstances()
        {
            string svrName, instName, svrInstance;

            ArrayList sqlServers = new ArrayList();

            // find all running SQL service instances using network browsing call instead of using registry
            SqlDataSourceEnumerator instance = SqlDataSourceEnumerator.Instance;
            System.Data.DataTable table = new System.Data.DataTable();
            // Mono has no enumerator (NotImplementedException): no browser answers, as off the network.
            try { table = instance.GetDataSources(); }
            catch (NotImplementedException) { }

            // Builds "server\instance" names. For example, ServerName "HOST" with InstanceName
            // "HAZUS" gives "HOST\HAZUS", and an empty or DBNull instance gives the bare "HOST".
            foreach (DataRow row in table.Rows)
            {
                object obj = row["ServerName"];
                if (!DBNull.Value.Equals(obj))
                {
                    svrName = obj.ToString();
                }
                else
                {
                    svrName = "";
                }

                obj = row["InstanceName"];
                if (!DBNull.Value.Equals(obj))
                {
                    instName = obj.ToString();
                }
                else
                {
                    instName = "";
                }

                svrInstance = svrName;
                if (!string.IsNullOrEmpty(instName))
                {
                    svrInstance += "\\" + instName;
                }

                sqlServers.Add(svrInstance);
            }

            // if we're not on the network there is no browser, and no running instances found.
            // we'll look for running SQL services on this machine instead.
            if (sqlServers.Count == 0)
            {
                // Matching is by substring, so "MSSQL$" catches every named-instance engine
                // service. The other entries match services whose names contain them.
                string[] sqlServices = {"MsDtsServer100", "MSSQL$", "MSSQLFDLauncher", "MSSQLSERVER"};
                string[] splitSvrName = { "$" }; // service instances are named "MSSQL$Instance Name"
                ServiceController[] svrList = new ServiceController[0];
                // Mono has no service list either: no running service is found.
                try { svrList = ServiceController.GetServices(); }
                catch (NotImplementedException) { }
                foreach (ServiceController sv in svrList)
                {
                    if (sv != null && sv.Status == ServiceControllerStatus.Running)
                    {
                        foreach (string sqlService in sqlServices)
                        {
                            // The break after the first matching pattern adds each service at most
                            // once. Different services can still produce the same name, for
                            // example two default-instance services both adding the machine name,
                            // and the list is not de-duplicated.
                            if (sv.ServiceName.Contains(sqlService))
                            {
                                if (sv.ServiceName.Contains("$"))
                                {
                                    // "MSSQL$INST" splits into two parts and gives "MACHINE\INST".
                                    // A name with more than one "$" gives an empty instance and so
                                    // a trailing backslash.
                                    string[] split = sv.ServiceName.Split(splitSvrName, StringSplitOptions.RemoveEmptyEntries);
                                    if (split.Length == 2)
                                        instName = split[1];
                                    else
                                        instName = "";
                                }
                                else
                                {
                                    // Services without a "$", such as MSSQLSERVER, are default
                                    // instances and use the bare machine name.
                                    instName = null;
                                }
                                svrInstance = instName == null ? Environment.MachineName : Environment.MachineName + "\\" + instName;
                                sqlServers.Add(svrInstance);
                                break;
                            }
                        }
                    }
                }
            }
            return sqlServers;
        }
    }
}
