using System;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using System.Diagnostics;
using System.Windows.Forms;
using RenmeLix.Utility;


namespace RenmeLix.BuildOut
{
//  exceptions

    public class NotImplementedException : BuildoutException
    {
        /// <summary>
        /// Raised as a critical error, so unsupported features are reported at the highest severity
        /// level.
        /// </summary>
        public NotImplementedException()
            : base("", ecv_ErrorLevel.Critical)
        { }
        public NotImplementedException(string sMessage)
            : base(sMessage, ecv_ErrorLevel.Critical)
        { }
    }

    public class GDBObjectExistsException : BuildoutException
    {
        /// <summary>
        /// With no name the message reads "Object :  already exists in the geodatabase.", with the
        /// name left blank.
        /// </summary>
        public GDBObjectExistsException()
            : base(NameMessage(""), ecv_ErrorLevel.Critical)
        { }
        public GDBObjectExistsException(string sMessage)
            : base(sMessage, ecv_ErrorLevel.Critical)
        { }
        public static string NameMessage(string sName)
        {
            return NameMessage(sName, "Object");
        }
        public static string NameMessage(string sName, string sObjectType)
        {
            // Produces "<type> : <name> already exists in the geodatabase."; for example, type
            // "Table" and name "Parcels" give "Table : Parcels already exists in the geodatabase."
            return sObjectType + " : " + sName + " already exists in the geodatabase.";
        }
    }

    /// <summary>
    /// Base class for the buffered values of the BuildOut spreadsheet rows.
    /// Tracks whether a row has been edited or deleted.
    /// </summary>
    /// <remarks>
    /// It implements ICloneable so that all the row objects can be cloned.
    /// </remarks>
    public abstract class BuildOutRowParameter : ICloneable
    {
        protected bool _bEdited;
        protected bool _bDeleted;

        /// <summary>
        /// Each row type supplies its own copy, so edited and deleted flags travel with the clone
        /// only if the override copies them.
        /// </summary>
        public abstract object Clone();

        public BuildOutRowParameter() { }
        /// <summary>
        /// Read-only here; only derived classes can set the edited flag through _bEdited.
        /// </summary>
        public bool Edited
        {
            get { return _bEdited; }
        }
        public bool Deleted
        {
            get { return _bDeleted; }
            [DebuggerStepThrough]
            set { _bDeleted = value; }
        }
    }
}
