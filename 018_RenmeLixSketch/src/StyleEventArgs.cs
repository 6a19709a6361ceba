using System;
using System.Collections.Generic;
using RenmeLix.Analysis;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// Carries only the layer whose styles changed, not the styles themselves.
	/// </summary>
	public class StylesChangedEventArgs : EventArgs
	{
		/// <summary>
		/// Instantiates a new StylesChangedEventArgs, identifying the layer
		/// who's style definition have changed.
		/// </summary>
		/// <param name="layer"></param>
		public StylesChangedEventArgs(ICVLayer layer)
		{
			_Layer=layer;
		}
		
		public ICVLayer Layer
		{
			get 
			{
				return this._Layer; 
			}
		}
		private ICVLayer _Layer;
	}

	/// <summary>
	/// Used within StyleManager to fire events to the rest of the analysis system
	/// </summary>
	public class StyleEventArgs : EventArgs
	{
		public StyleEventArgs(ICVLayer layer, Style style)
		{
            _Layer = layer;
            _Style = style;
		}

		public Style Style
		{
			get 
			{
				return this._Style; 
			}
		}
		private Style _Style;

		public ICVLayer Layer
		{
			get 
			{
				return this._Layer; 
			}
		}
		private ICVLayer _Layer;
	}

	/// <summary>
	/// Used within StyleManager to fire events to the rest of the analysis system
	/// identifying multiple styles as they are added....to a given layer
	/// </summary>
	public class StylesEventArgs : EventArgs
	{
		/// <summary>
		/// The styles are copied into a new collection, so later changes to the caller's collection
		/// do not change what handlers see.
		/// </summary>
		public StylesEventArgs(ICVLayer layer, StyleCollection styles)
		{
			this._Styles=new StyleCollection();
			this._Styles.AddRange(styles);

			this._Layer=layer;
		}

		public StylesEventArgs(ICVLayer layer, Style style)
		{
			this._Styles=new StyleCollection();
			this._Styles.Add(style);

			this._Layer=layer;
		}

		public StyleCollection Styles
		{
			get 
			{
				return this._Styles; 
			}
		}
		private StyleCollection _Styles;

		/// <summary>
		/// Can be null. StoreStyle sends no layer, and other handlers may pass a layer that could
		/// not be found.
		/// </summary>
		public ICVLayer Layer
		{
			get 
			{
				return this._Layer; 
			}
		}
		private ICVLayer _Layer;
	}
}
