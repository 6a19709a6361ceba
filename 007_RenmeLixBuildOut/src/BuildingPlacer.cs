using System;
using System.Collections;
using System.Drawing;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// Performs the placement of buildings within a type of land use based on
    /// a land use assumption rules.
	/// </summary>
	public class BuildingPlacer
	{
		/// <summary>
		/// Delegate for the progress event.
		/// </summary>
		public delegate void ProgressEventHandler(object sender, BuildingPlacerProgressEventArgs e);
		//Event triggered to notify client of progress of building creation
		public event ProgressEventHandler Progress;
		#region Protected Member Variables
		//Contains list of roads found around the location
		private System.Collections.ArrayList _Roads = new System.Collections.ArrayList();
		//Determines accuracy of building placement
		private int _Accuracy = 100;
		//Contains list of points ignored when checking building separation
		private MultiPoint _Ignore;
		//Contains list of points representing existing buildings
		private MultiPoint _Existing = new MultiPoint();
        //Unit in which the LU data area is specified
        private RenmeLix.Analysis.ICVUnit _LUUnit;
		#endregion Protected Member Variables
		#region Public Methods
		/// <summary>
		/// Default constructor. Initializes the unit for land use area to meters.
		/// </summary>
		public BuildingPlacer()
		{
            // Land-use distances are converted into this unit, so it must match the units of the
            // polygon geometry passed to PlaceBuildings.
            _LUUnit = CVUnits.Instance["meter"];
		}
		#region Properties
		/// <summary>
		/// Indicates how many times siting algorithm should try to site a building,
		/// optimally.
		/// </summary>
		public int RandomTries
		{
			get
			{
				return _Accuracy;
			}
			set
			{
				// Values outside 1 to 100 are ignored silently and the previous setting stays in
				// effect.
				if (value >= 1 && value <= 100)
				{
					_Accuracy = value;
				}
			}
		}
        /// <summary>
        /// Gets or sets the unit in which the land use area is specified. The default is meters.
        /// </summary>
        public RenmeLix.Analysis.ICVUnit LandUseUnit
        {
            get { return _LUUnit; }
            set { _LUUnit = value; }
        }
		#endregion Properties
		/// <summary>
		/// Places new buildings in a land use area according to the rules set.
		/// </summary>
		/// <param name="LandUseArea">Contains the land-use area in which
		/// buildings will be placed</param>
		/// <param name="LandUseRule">Contains rule constraints for the <br />
        /// use, such as maximum size, setback, maximum height, and building separation.</param>
		/// <param name="ExistingBuildings">Contains existing <br />
        /// buildings within the area</param>
		/// <param name="NewBuildings">Contains new buildings <br />
        /// to be placed in the land use area</param>
		/// <returns>Buildings successfully projected into the area</returns>
        public BuildingsCollection PlaceBuildings(IPolygon LandUseArea, LandUseParameter LandUseRule,
            BuildingsCollection ExistingBuildings, BuildingsCollection NewBuildings)
		{
			BuildingsCollection Buildings = null;
			// No new buildings to place, so an empty result is returned before any buffering or
			// geometry work is done.
			if (NewBuildings.Count == 0)
			{
				return new BuildingsCollection();
			}
			IPolygon LandUsePoly = null;
			try
			{
                //Convert setback distance to data units
                double setbackDist = LandUseRule.MinimumBuildingSeparationUnits.ConvertTo(
                    LandUseRule.MinimumBuildingSeparation, this._LUUnit);
				// Buffering inward by half the separation keeps buildings at least that far inside
				// the edge. The same thing happens on the far side of the boundary, so buildings
				// in neighbouring areas stay a full separation apart. For example, a 10 m
				// separation shrinks the polygon by 5 m.
				double setbackDistInMeters = setbackDist / 2.0;
				LandUsePoly = (IPolygon)((ITopologicalOperator)LandUseArea).Buffer(-setbackDistInMeters);
			}
			catch (Exception LE)
			{
				throw new Exception("Error buffering polygon: " + LE.Message, LE);
			}
			// Cleared on every call because the placement routines add each new site to this set,
			// so earlier calls must not leak into this one.
			_Existing.Clear();
			//Prepare a point representation of the existing buildings for
			//further processing
			if (ExistingBuildings != null)
			{
				foreach (Building Building in ExistingBuildings)
				{
					_Existing.AddPoint(Building.Location.X, Building.Location.Y);
				}
			}
			try
			{
				// A negative buffer can swallow a narrow area completely; in that case nothing
				// fits and no layout is attempted.
				if (LandUsePoly.IsEmpty)
				{
					Buildings = new BuildingsCollection();
				}
				else
				{
                    switch (LandUseRule.SpatialLayoutPattern)
					{
                        case ecv_BuildOutSpatialLayoutPatterns.RANDOM:
							Buildings = this.PlaceRandom(LandUsePoly, NewBuildings, LandUseRule);
							break;
                        case ecv_BuildOutSpatialLayoutPatterns.GRID:
							Buildings = this.PlaceGrid(LandUsePoly, NewBuildings, LandUseRule);
							break;
                        case ecv_BuildOutSpatialLayoutPatterns.FOLLOW_ROADS:
							Buildings = this.PlaceRoads(LandUsePoly, NewBuildings, LandUseRule);
							break;
                        // With no layout pattern, Buildings stays null and is replaced by an empty
                        // collection below.
                        case ecv_BuildOutSpatialLayoutPatterns.NONE:
                            break;
						default:
							Buildings = new BuildingsCollection();
							break;
					}
				}
			}
			catch (Exception e)
			{
				throw new Exception("Error placing buildings: " + e.Message, e);
			}
			if (Buildings == null)
			{
				Buildings = new BuildingsCollection();
			}
			return Buildings;
		}
		#endregion Public Methods
		#region Private Methods
		/// <summary>
		/// Places a collection of buildings in random locations within a land use.
		/// </summary>
		/// <param name="poly">Land use area in which to place new buildings</param>
		/// <param name="buildings">Collection of buildings to place</param>
        /// <param name="rule">Land use parameters for the current land use, including
        /// the minimum distance between buildings and the size of the land use.</param>
		/// <returns>Collection containing buildings successfully
		/// placed</returns>
		private BuildingsCollection PlaceRandom(IPolygon poly, ICollection buildings, LandUseParameter rule)
		{
			IPoint Point = null;
			int Tries = 0;
			BuildingsCollection ModBuildings = new BuildingsCollection();
			// Clearing the road list makes IsValid skip the road-setback test for random
			// placement.
			this._Roads = new ArrayList();//Empty for this sitting style
			//Add buildings one by one
			foreach (Building Building in buildings)
			{
				Tries = 0;
				Point = GeoMath.RandomPoint(poly);
				// Each building gets at most RandomTries extra draws to find a spot that is inside
				// the area and far enough from every site placed so far.
				while (!this.IsValid(Point, poly, rule) && Tries < this._Accuracy)
				{
					Point = GeoMath.RandomPoint(poly);
					Tries += 1;
				}
				if (Tries >= this._Accuracy)
				{
					// Once one building fails, the rest are not attempted either, so the result
					// can be shorter than the input.
					break; //Give up
				}
				Building.Location = new PointD(Point.X, Point.Y);
				ModBuildings.Add(Building);
				// Adding the point makes later buildings keep their spacing from this one.
				this._Existing.AddPoint(Point.X, Point.Y);
			}
			return ModBuildings;
		}
		/// <summary>
		/// Collects a list of roads that are within a certain distance from the border
		/// of the land use area in which to place buildings.
		/// </summary>
		/// <param name="poly">Land use area in which to place new buildings.</param>
        /// <param name="rule">Land use area parameters.</param>
		private void ClipRoads(IPolygon poly, LandUseParameter rule)
		{
			IPolygon LandBuffer = null; //Contains buffered land use area
			ISpatialFilter Filter = null;
			IFeatureCursor Cursor = null;
			IFeature CurFeat = null;
			IGeometry Geom = null;
            int C = 0;
			double BufferDist = 0;
			ISegmentCollection SegColl = null;
			//Reinitialize collection
			this._Roads.Clear();
			// The search area reaches out by separation plus road setback, so roads just outside
			// the polygon are still included when their setback zone reaches inside it.
			BufferDist = rule.MinimumBuildingSeparationUnits.ConvertTo(rule.MinimumBuildingSeparation, _LUUnit);
            BufferDist += rule.SpatialLayoutRoadSetbackUnits.ConvertTo(rule.SpatialLayoutRoadSetbackDistance, _LUUnit);
			LandBuffer = (IPolygon)((ITopologicalOperator)poly).Buffer(BufferDist);
            Filter = new SpatialFilter();
            Filter.WhereClause = "";
            Filter.SubFields = "*";
			Filter.Geometry = LandBuffer;
            Filter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;

            //Retreive the list of roads from the setback overlap area
			try
			{
				Cursor = rule.SpatialLayoutRoadsLayer.FeatureLayer.Search(Filter, true);
				CurFeat = Cursor.NextFeature(); //Go through all selected roads
				while (CurFeat != null)
				{
					Geom = CurFeat.ShapeCopy;
					if (Geom.GeometryType == esriGeometryType.esriGeometryLine)
					{
						this._Roads.Add(Geom);
					}
					else if (Geom.GeometryType == esriGeometryType.esriGeometryPolyline)
					{
						// Polylines are split into single segments because PlaceRoads walks each
						// segment on its own with QueryNormal.
						SegColl = (ISegmentCollection)Geom;
						C = 0;
						while (C < SegColl.SegmentCount)
						{
							this._Roads.Add(SegColl.get_Segment(C));
							C += 1;
						}
					}
					CurFeat = Cursor.NextFeature(); //Get next feature pointer
				}
			}
			catch (Exception)
			{
			}
		}
		/// <summary>
		/// Places an array of buildings along the roadway in a land use area.
		/// </summary>
		/// <param name="poly">Land use area in which to place new buildings.</param>
		/// <param name="buildings">Collection of buildings to place.</param>
        /// <param name="rule">Land use area parameters</param>
		/// <returns>Collection of buildings placed. Number of buildings will be less
		/// that the total number of buildings to place if insufficient space was
		/// available.</returns>
		private BuildingsCollection PlaceRoads(IPolygon poly, BuildingsCollection buildings, LandUseParameter rule)
		{
			bool OtherSide = false;
			bool Valid = false;
			bool BadSeg = false;
			IPoint Pt = null;
			MultiPoint AlongWhole = new MultiPoint();
			ILine Line = null;
			double Distance = 0;
			double PosInc = 0;
			double OffsetDist = 0;
			BuildingsCollection Ret = new BuildingsCollection();
			int C = 0;
			Building Build = null;
			//Initialize variables
			OffsetDist = rule.SpatialLayoutRoadSetbackUnits.ConvertTo(rule.SpatialLayoutRoadSetbackDistance, _LUUnit);
			// The step along a road is one twentieth of the building separation. For example, a 20
			// m separation gives 1 m steps. A zero separation falls back to 0.1 so the walk still
			// moves forward.
			PosInc = rule.MinimumBuildingSeparationUnits.ConvertTo(rule.MinimumBuildingSeparation, _LUUnit)/20;
			if (PosInc == 0)
			{
				PosInc = 0.1;
			}
			Pt = new PointClass();
			Line = new LineClass();
            //Retrieve a list of all the segments comprising the road ways 
            //within the buffered land use area
			ClipRoads(poly, rule);
            //Step through each road segment, finding a position along the segment that
            //falls inside the buildable area and allows for the specified
            //setback. The new building position is then stored and the search increments
            //along the road. When the end of the road is reached, the search direction
            //switches to the other side, and the road segment is searched until all available
            //area is exhausted (or all buildings are placed). Then the loop proceeds to the next
            //road segment and repeats the process. 
            foreach (ISegment Road in _Roads)
			{
				OtherSide = false;
				BadSeg = false;
				Distance = 0;
				AlongWhole.Clear();
				// Sites on the side currently being walked are always checked for spacing. After
				// switching sides, the first side's sites are passed as _Ignore, so buildings
				// facing each other across the road are not measured against each other.
				this._Ignore = null;
				//Go along line, allowing buildings on either side, until
				//you get to the end, then continue on the other side
				while (!BadSeg)
				{
					//Get a valid point for a building, if any exist
					if (OtherSide)
					{
						// The normal is taken at the current distance along the road and extended
						// by the road setback. A negative length puts the point on the opposite
						// side.
						Road.QueryNormal(esriSegmentExtension.esriNoExtension, Convert.ToDouble(Distance), false, -OffsetDist, Line);
					}
					else
					{
						Road.QueryNormal(esriSegmentExtension.esriNoExtension, Convert.ToDouble(Distance), false, OffsetDist, Line);
					}
					Pt = Line.ToPoint;
					Valid = this.IsValid(Pt, poly, rule);
					//Increment looking for a valid point
					while (!Valid && !BadSeg)
					{
						Distance += PosInc;
						// Running past the segment's end on the first side restarts the walk from
						// the start on the other side; running past it on the second side ends the
						// segment.
						if (Distance > Road.Length)
						{
							if (OtherSide)
							{
								BadSeg = true; //All sides have been explored: no more space
							}
							else
							{
								Distance = 0;
								this._Ignore = AlongWhole;
								AlongWhole = new MultiPoint();
								OtherSide = true;
							}
						}
						if (OtherSide)
						{
							Road.QueryNormal(esriSegmentExtension.esriNoExtension, Convert.ToDouble(Distance), false, -OffsetDist, Line);
						}
						else
						{
							Road.QueryNormal(esriSegmentExtension.esriNoExtension, Convert.ToDouble(Distance), false, OffsetDist, Line);
						}
						Pt = Line.ToPoint;
						Valid = this.IsValid(Pt, poly, rule);
					}
					if (Valid && !BadSeg)
					{
						// C counts placed buildings across all segments, so each building is used
						// once in input order.
						Build = buildings[C];
						Build.Location = new PointD(Pt.X, Pt.Y);
						C += 1;
						//Made sure we had the right number of buildings
						if (C == buildings.Count)
						{
							BadSeg = true; //Exit loop, no more buildings to place
						}
						Ret.Add(Build);
						//Add to the list of existing buildings
						this._Existing.AddPoint(Pt.X, Pt.Y);
						AlongWhole.AddPoint(Pt.X, Pt.Y);
						// Stepping past the placed site keeps the next test from starting on the
						// same point.
						Distance += PosInc;
						//Reached the end?
						if (Distance > Road.Length)
						{
							if (OtherSide)
							{
								BadSeg = true; //All sides have been explored: no more space
							}
							else
							{
								Distance = 0;
								this._Ignore = AlongWhole;
								AlongWhole = new MultiPoint();
								OtherSide = true;
							}
						}
					}
				}
				if (C == buildings.Count)
				{
					break;
				}
			}
			return Ret;
		}
        /// <summary>
        /// Retrieves the grid points within the land use area at which new buildings may be placed.
        /// </summary>
        /// <param name="poly">Land use area in which the grid is laid out.</param>
        /// <param name="size">Size of grid cell.</param>
        /// <param name="rule">Land use area parameters.</param>
        /// <param name="numPoints">Interger representing the number of points (new buildings) you are trying to place.</param>
        /// <returns>A list of points at which new buildings may be placed.</returns>
		private System.Collections.ArrayList GetGridPoints(IPolygon poly, double size, LandUseParameter rule, double numPoints)
		{
			System.Collections.ArrayList Points = new System.Collections.ArrayList();
			IEnvelope Env = null;
			IRelationalOperator Rel = null;
			IPoint SelPt = null;
			Rel = (IRelationalOperator)poly;
			SelPt = new PointClass();
			Env = poly.Envelope;
			SelPt.Y = Env.YMin;
			// A zero cell size would never move the point forward. In that case the point is
			// nudged by 1% of the extent after each test, and the scan stops once more
			// than numPoints valid spots are found.
			while (SelPt.Y < Env.YMax && !(size == 0 && Points.Count > numPoints))
			{
				SelPt.X = Env.XMin;
				while (SelPt.X < Env.XMax && !(size == 0 && Points.Count > numPoints))
				{
					//If the point is within the bounds of the polygon, record it.
					if (this.IsValid(SelPt, poly, rule))
					{
						Points.Add(new PointD(SelPt.X, SelPt.Y));
					}
					if (size == 0)
					{
						SelPt.X += 0.01 * Env.Width;
					}
					// With a positive size this steps one grid cell. Spacing between cells equals
					// the building separation, so neighbouring nodes also pass the distance test.
					SelPt.X += size;
				}
				if (size == 0)
				{
					SelPt.Y += 0.01 * Env.Height;
				}
				SelPt.Y += size;
			}
			return Points;
		}
		/// <summary>
		/// Places a collection of buildings in random locations within the nodes
		/// of the grid.
		/// </summary>
		/// <param name="poly">Land use area containing buildings.</param>
		/// <param name="buildings">Collection of buildings to place.</param>
        /// <param name="rule">Land use parameters.</param>
        /// <returns>A collection representing the successfully placed new buildings.</returns>
		private BuildingsCollection PlaceGrid(IPolygon poly, BuildingsCollection buildings, LandUseParameter rule)
		{
			double Size = 0;
			BuildingsCollection Ret = new BuildingsCollection();
			int RndPt = 0;
			int NewBlds = 0;
			Building Build = null;
			PointD Pt;
			System.Collections.ArrayList Points = null;
			System.Random rand = new System.Random();
			this._Roads = new ArrayList();
			// The grid cell size equals the minimum building separation in land-use units.
			Size = rule.MinimumBuildingSeparationUnits.ConvertTo(rule.MinimumBuildingSeparation, _LUUnit);
			Points = this.GetGridPoints(poly, Size, rule, buildings.Count);
			//Add buildings to nodes randomly within the grid
			while (Points.Count > 0 && NewBlds < buildings.Count)
			{
                //Find a random point along the grid
                RndPt = rand.Next(0, Points.Count);
                Pt = (PointD)Points[RndPt];
				Build = buildings[NewBlds];
				Build.Location = Pt;
				Ret.Add(Build);
				NewBlds += 1;
				//Remove the grid node from the list of possible nodes
				Points.RemoveAt(RndPt);
			}
			return Ret;
		}
		/// <summary>
		/// Determines whether a point can be placed in a certain location.
		/// </summary>
		/// <param name="pt">Point in the land use area to check.</param>
		/// <param name="poly">Land use area</param>
        /// <param name="rule">Land use parameters.</param>
		/// <returns>Boolean representing whether the point falls within the land use area
		/// and whether it is located at least at a minimum distance from a road
		/// and any existing buildings.</returns>
		private bool IsValid(IPoint pt, IPolygon poly, LandUseParameter rule)
		{
            IRelationalOperator Rel = null;
            IProximityOperator Prox = null;
            double RoadDist = 0;
			double ExDist = 0;
			//Get the smallest distance from the buildings placed so far
			RoadDist = rule.SpatialLayoutRoadSetbackUnits.ConvertTo(rule.SpatialLayoutRoadSetbackDistance, _LUUnit);
			ExDist = rule.MinimumBuildingSeparationUnits.ConvertTo(rule.MinimumBuildingSeparation, _LUUnit);
			Rel = (IRelationalOperator)poly;
			Prox = (IProximityOperator)pt;
			if (this._Roads.Count > 0)
			{
				// The road test applies only when roads were collected, which happens only for
				// road-following layout. Points lying on the polygon boundary count as inside,
				// because the test is "not disjoint".
				return !Rel.Disjoint(pt) && this.MinDistance(this._Roads, pt) >= RoadDist && this._Existing.MinDistance(pt, this._Ignore) >= ExDist;
			}
			//Verify that this is a valid point for a building
			return !Rel.Disjoint(pt) && this._Existing.MinDistance(pt, this._Ignore) >= ExDist;
		}
		/// <summary>
		/// Calculates the minimum distance between a geometry and a group
        /// of lines.
		/// </summary>
        /// <param name="lines">Collection of geometries for which distance from the point
        /// is being calculated.</param>
		/// <param name="pt">Point for which distance is to be geometry is being calculated.</param>
		/// <returns>Distance from the geometry to the nearest line, or Double.MaxValue
        /// if the collection is empty.</returns>
		private double MinDistance(ICollection lines, IPoint pt) 
		{
			double Dist = 0;
			double MinDist = 0;
			// Starting at Double.MaxValue means an empty list, or a list with no measurable
			// geometry, always passes any setback test.
			MinDist = Double.MaxValue;
			foreach (IGeometry Line in lines)
			{
				if (Line is IProximityOperator)
				{
					Dist = ((IProximityOperator)Line).ReturnDistance(pt);
					//Calculate the distance from the line (source) to the point specified
					if (Dist < MinDist)
					{
						MinDist = Dist;
					}
				}
			}
			return MinDist;
		}
		#endregion Private Methods
		#region BuildingPlacer Event-Related Methods
		/// <summary>
		/// Raises Progress only when at least one handler is attached.
		/// </summary>
		protected void OnProgress(BuildingPlacerProgressEventArgs e)
		{
			if (Progress != null)
				Progress(this, e);
		}
		#endregion BuildingPlacer Event-Related Methods
	}
}
