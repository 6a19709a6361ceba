using System;
using System.Diagnostics;
using System.Reflection;

namespace RenmeLix.Utility
{
	/// <summary>
	/// Holds the application state shared across the parts. Instance returns the most recently
	/// constructed CVState, creating one on first use.
	/// </summary>
	public class CVState
	{
		private static CVState aState;

		private bool _isAnalysis = false;
		private bool _bCompactAfterCVEdit = false;
		private object _ContextItem;
		private object _ContextFlags;

		public delegate void ArcEditingEnabledChangedEventHandler(bool bEnabled);
		public delegate void SpatialEditCompletedEventHandler();

		public event ArcEditingEnabledChangedEventHandler ArcEditingEnabledChanged;
		public event SpatialEditCompletedEventHandler SpatialEditCompleted;

		[DebuggerStepThrough()]
		public CVState()
		{
			// Each new instance replaces the shared one.
			aState = this;
		}

		[DebuggerStepThrough()]
		public static CVState Instance()
		{
			if (aState == null)
				new CVState();
			return aState;
		}

		[DebuggerStepThrough()]
		public void Dispose()
		{
			// Only the current instance clears the shared reference.
			if (aState == this)
				aState = null;
		}

		/// <summary>
		/// The version of this assembly, which need not be the running executable's.
		/// </summary>
		public static Version CVVersion
		{
			[DebuggerStepThrough()]
			get { return Assembly.GetExecutingAssembly().GetName().Version; }
		}

		public bool IsAnalysis
		{
			get { return _isAnalysis; }
			set { _isAnalysis = value; }
		}

		// Compaction after CV modifies the geodatabase
		public bool CompactMDBAfterCVEdit
		{
			get { return _bCompactAfterCVEdit; }
			set { _bCompactAfterCVEdit = value; }
		}

		/// <summary>
		/// The item a context menu was opened on. Setting it clears ContextFlags, so flags are
		/// assigned after the item they belong to.
		/// </summary>
		public object ContextItem
		{
			get { return _ContextItem; }
			set
			{
				_ContextItem = value;
				_ContextFlags = null;
			}
		}

		public object ContextFlags
		{
			get { return _ContextFlags; }
			set { _ContextFlags = value; }
		}

		/// <summary>
		/// Resets only the per-analysis state.
		/// </summary>
		public void AnalysisClosed()
		{
			_isAnalysis = false;
		}

		public void OnSpatialEditCompleted()
		{
			if (SpatialEditCompleted != null)
				SpatialEditCompleted();
		}
	}
}
