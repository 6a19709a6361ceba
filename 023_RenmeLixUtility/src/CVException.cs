/*
 * Defines the application's exception hierarchy, each carrying an ecv_ErrorLevel that a handler
 * can read by catching CVException. The abstract base takes the level in its two fullest
 * constructors and chains the other two to them with Critical. Each of the seven derived classes
 * forwards the same four signatures unchanged, so they differ only in type, and a handler tells
 * the area of failure apart by catch clause.
 */
using System;

namespace RenmeLix.Utility
{
	/// <summary>
	/// Base of the application's exception types. The level is fixed at construction; when a
	/// caller gives none it is Critical.
	/// </summary>
	public abstract class CVException : Exception
	{
		/// <summary>
		/// Protected, with no setter: none of the shown types writes it after construction, so
		/// handlers see the level passed in.
		/// </summary>
		protected ecv_ErrorLevel _ErrorLevel;

		protected CVException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex)
		{
			_ErrorLevel = level;
		}
		protected CVException(string message, ecv_ErrorLevel level) : base(message)
		{
			_ErrorLevel = level;
		}
		/// <summary>
		/// Example: new ArcException("x") calls base("x"), which chains to this("x", Critical) and
		/// then Exception("x"); ErrorLevel reads Critical and InnerException stays null.
		/// </summary>
		protected CVException(string message, Exception ex) : this(message, ex, ecv_ErrorLevel.Critical) { }
		protected CVException(string message) : this(message, ecv_ErrorLevel.Critical) { }

		/// <summary>
		/// A handler catching CVException can branch on this without knowing the derived type.
		/// </summary>
		public ecv_ErrorLevel ErrorLevel
		{
			get { return _ErrorLevel; }
		}
	}

	/// <summary>
	/// This and each subclass below add no state or behaviour; the chosen type only decides which
	/// catch clauses match.
	/// </summary>
	public class AnalysisException : CVException
	{
		public AnalysisException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public AnalysisException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public AnalysisException(string message, Exception ex) : base(message, ex) { }
		public AnalysisException(string message) : base(message) { }
	}

	public class CVApplicationException : CVException
	{
		public CVApplicationException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public CVApplicationException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public CVApplicationException(string message, Exception ex) : base(message, ex) { }
		public CVApplicationException(string message) : base(message) { }
	}

	public class ArcException : CVException
	{
		public ArcException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public ArcException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public ArcException(string message, Exception ex) : base(message, ex) { }
		public ArcException(string message) : base(message) { }
	}

	public class ArcEventsException : CVException
	{
		public ArcEventsException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public ArcEventsException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public ArcEventsException(string message, Exception ex) : base(message, ex) { }
		public ArcEventsException(string message) : base(message) { }
	}

	public class ExtensionException : CVException
	{
		public ExtensionException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public ExtensionException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public ExtensionException(string message, Exception ex) : base(message, ex) { }
		public ExtensionException(string message) : base(message) { }
	}

	public class GuiException : CVException
	{
		public GuiException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public GuiException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public GuiException(string message, Exception ex) : base(message, ex) { }
		public GuiException(string message) : base(message) { }
	}

	/// <summary>
	/// As with the others, a LicenseException raised without a level is Critical.
	/// </summary>
	public class LicenseException : CVException
	{
		public LicenseException(string message, Exception ex, ecv_ErrorLevel level) : base(message, ex, level) { }
		public LicenseException(string message, ecv_ErrorLevel level) : base(message, level) { }
		public LicenseException(string message, Exception ex) : base(message, ex) { }
		public LicenseException(string message) : base(message) { }
	}
}
