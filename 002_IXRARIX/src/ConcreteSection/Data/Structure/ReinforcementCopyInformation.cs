/*
 * Holds the settings for copying a reinforcing bar across a section and turns them into bar
 * positions. A property grid reads the attributes and calls Visible, StringDropDownOptions and
 * EnumConverter to choose which fields and choices to show, based on Method and on the source of
 * the current cross-section. BarLocations builds the points in one of two ways: from FirstX/FirstY
 * plus the matching pattern object, or from the rectangleAreas/circleAreas lists using BarsPerFace
 * and CenterlineCover. IsValid walks those points and asks the project model whether each bar
 * fits. crossSection must be set before Source, ParametricShape, DatabaseShape or Visible are
 * read.
 */
using System;
using System.Drawing;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Data.Exceptions.VisualScripting;
using IXRARIX.Data.Interfaces;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.Structures;
using IXRARIX.Data.Structures.Two_Dimensional;
using IXRARIX.Data.Structures.Two_Dimensional.Collections;
using IXRARIX.Data.Structures.Three_Dimensional;
using IXRARIX.Data.Structures.Three_Dimensional.Collections;
using IXRARIX.Data.Structures.Tables;
using IXRARIX.Data.Shapes.Cables;
using IXRARIX.Data.Structures.Tables.Collections;
using IXRARIX.Data.Structures.TableSections;
using IXRARIX.Data.Structures.TableSections.Collections;
using IXRARIX.Data.Structures.TableSections.Records;
using IXRARIX.Data.Structures.TableSections.RecordElements;
using IXRARIX.Data.Structures.TableSections.Headers;
using IXRARIX.Data.Structures.Schedule;
using IXRARIX.Data.Structures.Pattern;
using IXRARIX.Data.Loading;
using IXRARIX.Data.Results;
using IXRARIX.Data.Structures.Results;
using IXRARIX.Data.Structures.Builder;
using IXRARIX.Core.Utility.File;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using IXRARIX.Core.Utility.Resx;
using I18N=IXRARIX.Core.Utility.Resx.I18Nizer;
using IXRARIX.Core;
using IXRARIX.Core.Units;
using System.Collections;
using System.Runtime.CompilerServices;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Data.Exceptions;
using IXRARIX.ConcreteSection.Data.Structure.Exceptions;



namespace IXRARIX.ConcreteSection.Data.Structure
{
	public class ReinforcementCopyInformation : UIObject
	{		
		#region Public Properties

		/// <summary>
		/// Settings for the three pattern methods; BarLocations reads only the one that matches
		/// Method, through the read-only properties below.
		/// </summary>
		private RectangularPattern rectangularPattern;
		
		private CircularPattern circularPattern;
		
		private LinearPattern linearPattern;
		
		private CopyMethod method;
		
		[DisplayName("Copy Method")]
		[System.ComponentModel.Category("Bar Pattern")]
		[Description("Choose what pattern you would like to use for the reinforcement copy.")]
		public CopyMethod Method
		{
			get
			{
				return method;
			}
			set
			{
				if (method == value)
					return;

				method = value;
			}
		}

		private ReinforcementSection crossSection;

		[Description("Selects the shape to use for the reinforcement.")]
		[Category("Bar Shape")]
		[DisplayName("Source")]
		[StringComboBox]
		public string Source
		{
			get
			{
				// Every source except CustomBlob is shown by the source's display name, while a
				// custom section is shown by its own section name.
				if(crossSection.Source != ShapeSource.CustomBlob)
					return crossSection.Source.Name();
				return crossSection.SectionName;
			}

			set
			{
				var name = value;
				// Comparing against the getter means that picking the entry already shown does not
				// replace the current section with a fresh default.
				if(Source == name)
					return;
				// If the text names a shape source, a default section of that source is created;
				// otherwise the text is treated as the name of a section already in the model.
				var source = name.Parse();
				if(source.HasValue)
					crossSection = ReinforcementSection.CreateDefault(source.Value);
				else
				{
					var reinforcement = Controller.Project.Model.Reinforcement.FirstOrDefault(sec => sec.Section.SectionName == name);
					// An unknown name trips the debug check, and crossSection is left unchanged.
					IXRARIX.Core.Utility.Debugging.CheckCondition(reinforcement != null);
					if(reinforcement != null)
						crossSection = reinforcement.Section;
				}
			}
		}

		/// <summary>
		/// ParametricShape and DatabaseShape both show the section name; Visible lets only the one
		/// matching crossSection.Source appear.
		/// </summary>
		[Description("Parametric shapes are standard shapes that allow you to define the \r\ndimensions.")]
		[DialogControl]
		[DisplayName("Parametric Shape")]
		[Category("Bar Shape")]
		public string ParametricShape { get { return crossSection.SectionName; } }

		[DialogControl]
		[Category("Bar Shape")]
		[Description("Selects the database shape to use for reinforcing bars.  These shapes are derived from \r\nindustry-standardtables.")]
		[DisplayName("Type")]
		public string DatabaseShape { get { return crossSection.SectionName; } }

		private double firstX;

		[Description("The global X position of the first bar in the pattern")]
		[Units(ETUnit.LENGTH_SMALL_UNIT)]
		[Category("First Bar")]
		[DisplayName("X Coordinate")]
		public double FirstX
		{
			get
			{
				return firstX;
			}
			set
			{
				if (DoubleUtility.Equals(firstX, value))
					return;

				firstX = value;
			}
		}

		private double firstY;

		[Category("First Bar")]
		[Description("The global Y position of the first bar in the pattern")]
		[DisplayName("Y Coordinate")]
		[Units(ETUnit.LENGTH_SMALL_UNIT)]
		public double FirstY
		{
			get { return firstY; }

			set
			{
				if (DoubleUtility.Equals(firstY, value))
					return;

				firstY = value;
			}
		}

		private int barsPerFace;

		/// <summary>
		/// The value is exposed as a double for the grid but stored as an int, so the setter
		/// truncates: 4.7 is stored as 4.
		/// </summary>
		[Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, 2, 100)]
		[Category("Pattern Information")]
		[Description("The number of bars per face of rectangular or polygonal shape, or the total number of bars in a circular pattern")]
		[DisplayName("Bars Per Face or Circular Total")]
		public double BarsPerFace
		{
			get { return barsPerFace; }
			set
			{
				if (DoubleUtility.Equals((double)barsPerFace, value))
					return;

				barsPerFace = (int)value;
			}
		}

		private double centerlineCover;
				
		[Category("Pattern Information")]
		[Units(ETUnit.LENGTH_SMALL_UNIT)]
		[Description("The distance from the shape outside face to the centerline of the reinforcing bar")]
		[DisplayName("Centerline Cover")]
		public double CenterlineCover
		{
			get { return centerlineCover; }

			set
			{
				if (DoubleUtility.Equals(centerlineCover, value))
					return;

				centerlineCover = value;
			}
		}

		/// <summary>
		/// Hidden from the grid; this sets the section directly, without the name lookup that
		/// Source performs.
		/// </summary>
		[Browsable(false)]
		public ReinforcementSection CrossSection
		{
			get => crossSection;
			set => crossSection = value;
		}

		public RectangularPattern RectangularPattern
		{
			get { return rectangularPattern; }
		}

		public CircularPattern CircularPattern
		{
			get { return circularPattern; }
		}

		public LinearPattern LinearPattern
		{
			get { return linearPattern; }
		}

		#endregion

		#region Constructors/Statics

		private static DB_Base defaultShape;

		private static double defaultValue = 3;

		static ReinforcementCopyInformation()
		{
			// Runs once, before the first use of the class, and looks the "R8" shape up in the
			// shared shape database.
			defaultShape = ShapeDatabase.DB.FindShape("R8", true, true);
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Source areas for RectangleShape and CircleShape. When a list is null or empty, its
		/// method is left out of EnumConverter and BarLocations returns no points for it.
		/// </summary>
		private List<Area> rectangleAreas;

		private List<Area> circleAreas;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override bool Visible(string propertyName, string categoryName)
		{
			switch(propertyName)
			{
			case nameof(Method):
				return true;
			case nameof(RectangularPattern):
				return method == CopyMethod.RectangularPattern;
			case nameof(CircularPattern):
				return method == CopyMethod.CircularPattern;
			case nameof(LinearPattern):
				return method == CopyMethod.LinearPattern;
			case nameof(ParametricShape):
				return crossSection.Source == ShapeSource.StandardParametric;
			case nameof(DatabaseShape):
				return crossSection.Source == ShapeSource.DatabaseShape;
			case "FirstX":
			case "FirstY":
				// Both shape methods hide the first-bar coordinates, because their positions come
				// from the areas. Every other method shows them.
				if(method == CopyMethod.CircleShape)
					return false;
				return method != CopyMethod.RectangleShape;
			case "CenterlineCover":
			case "BarsPerFace":
				return method == CopyMethod.CircleShape || method == CopyMethod.RectangleShape;
			}
			
			return base.Visible(propertyName, categoryName);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
		{
			if(propertyName == nameof(Source))
			{
				List<string> options = new List<string>();
				options.Add(ShapeSource.DatabaseShape.Name());
				options.Add(ShapeSource.StandardParametric.Name());
				// Adds the last five eligible sections in the model's order. Names already in the
				// list are skipped, so each name appears once.
				foreach (var section in Controller.Project.Model.Reinforcement.Where(r => r.Section.Source != ShapeSource.RigidLink && r.Section.Source != ShapeSource.CustomBlob).Reverse().Take(5).Select(r => r.Section))
				{
					if(!options.Contains(section.SectionName))
						options.Add(section.SectionName);
				}
				return options;
			}
			return base.StringDropDownOptions(propertyName);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
		{
			if(propertyName == nameof(Method))
			{
				Dictionary<string, Enum> dict = new Dictionary<string, Enum>();
				// Keys are the labels shown in the drop-down. The shape methods are offered only
				// when matching areas exist, while the three pattern methods are always listed.
				if(rectangleAreas != null && rectangleAreas.Count > 0)
					dict.Add("Rectangle Shape(From JAK)", CopyMethod.RectangleShape);
				if(circleAreas != null && circleAreas.Count() > 0)
					dict.Add("Circle Shape(From JAK)", CopyMethod.CircleShape);
				dict.Add("Linear Pattern", CopyMethod.LinearPattern);
				dict.Add("Rectangular Pattern", CopyMethod.RectangularPattern);
				dict.Add("Circular Pattern", CopyMethod.CircularPattern);
				return dict;
			}
			return base.EnumConverter(propertyName);
		}

		public enum CopyMethod
		{
			RectangularPattern,
			CircularPattern,
			LinearPattern,
			CircleShape,
			RectangleShape
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public string IsValid()
		{
			// Returns the first non-null message from CheckBarFit. It returns null when every bar
			// fits or when there are no locations.
			foreach(var point in BarLocations)
			{
				string val = Controller.Project.Model.CheckBarFit(point, CrossSection);
				if(val != null)
					return val;
			}
			return null;
		}

		[Browsable(false)]
		public IEnumerable<IPoint3D> BarLocations
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				// Every generated point lies at z = 0.
				double x = firstX;
				double y = firstY;
				double z = 0.0;
				switch(Method)
				{
				// The first row is the start point plus CopiesX more points, each SpacingX apart.
				// CopiesY more rows are then added, each SpacingY further on, which gives
				// (CopiesX+1)*(CopiesY+1) points. Example: CopiesX=2, CopiesY=1, both spacings 50
				// and start (0,0) give (0,0),(50,0),(100,0),(0,50),(50,50),(100,50).
				case CopyMethod.RectangularPattern:
					List<Point3D> rootPoints = new List<Point3D>();
					rootPoints.Add(new Point3D(x, y, z));
					for (int i = 0; i < RectangularPattern.CopiesX; i++)
					{
						x += RectangularPattern.SpacingX;
						rootPoints.Add(new Point3D(x, y, z));
					}
					List<Point3D> points = new List<Point3D>();
					foreach (Point3D p in rootPoints)
						points.Add(p);
					for (int i = 0; i < RectangularPattern.CopiesY; i++)
					{
						y += RectangularPattern.SpacingY;
						foreach (Point3D p in rootPoints)
							points.Add(new Point3D(p.X, y, p.Z));
					}
					return points;
				// The radius and starting angle are measured from CenterPoint to the first bar.
				// The step is Angle/Copies, used as radians by Math.Cos/Sin, and Copies-1 more
				// points follow the start, so Copies points come out in total. Example: Angle=2π
				// and Copies=4 give four bars 90° apart.
				case CopyMethod.CircularPattern:
					List<Point3D> pts = new List<Point3D>();
					Point3D startPt = new Point3D(x, y, z);
					pts.Add(startPt);
					Point3D origin = CircularPattern.CenterPoint.Point;
					double radius = origin.DistanceTo(startPt);
					double theta = Math.Atan2(startPt.Y - origin.Y, startPt.X - origin.X);
					double thetaInt = CircularPattern.Angle / CircularPattern.Copies;
					// Further copies are skipped only when both the radius and the step are zero.
					if (radius > 0 || thetaInt != 0)
					{
						for (int i = 0; i < CircularPattern.Copies - 1; i++)
						{
							theta += thetaInt;
							Point3D p = new Point3D(origin.X + radius * Math.Cos(theta), origin.Y + radius * Math.Sin(theta), 0.0);
							pts.Add(p);
						}
					}
					return pts;
				// The start point itself is not returned. Copy k (1..Copies) sits at the start
				// plus k times the spacing. Example: start (0,0), spacing (10,5) and Copies=2 give
				// (10,5) and (20,10).
				case CopyMethod.LinearPattern:
					List<IPoint3D> linearPoints = new List<IPoint3D>();
					for (int i = 0; i < LinearPattern.Copies; i++)
					{
						x += LinearPattern.SpacingX;
						y += LinearPattern.SpacingY;
						linearPoints.Add(new Point3D(x, y, z));
					}
					return linearPoints;
				// Each circle area gets barsPerFace bars, evenly spaced on a circle of radius
				// Radius minus cover, starting on the +X side of the center. Example: radius 200,
				// cover 50 and 4 bars give offsets (150,0),(0,150),(-150,0),(0,-150). Areas whose
				// cover leaves no positive radius add nothing.
				case CopyMethod.CircleShape:
					List<IPoint3D> ptns = new List<IPoint3D>();
					if(circleAreas != null && circleAreas.Count() > 0 && barsPerFace > 1)
					{
						foreach(Area area in circleAreas)
						{
							Vertex ct = area.Center;
							double d1 = 0.0;
							double r1 = area.Radius - centerlineCover;
							if(r1 > 0)
							{
								double d2 = 2 * Math.PI / barsPerFace;
								for(int etmp = 0; etmp < barsPerFace; etmp++)
								{
									double xx = ct.X + r1 * Math.Cos(d1);
									double yy = ct.Y + r1 * Math.Sin(d1);
									ptns.Add(new Point3D(xx, yy, 0));
									d1 += d2;
								}
							}
						}
					}
					return ptns;
				// Vertices are first built around the local origin and inset by the cover. A
				// rectangle gives its four corners, and a regular polygon gives SideCount points
				// on radius Radius minus cover, starting at angle 0.
				case CopyMethod.RectangleShape:
					List<IPoint3D> linePoints = new List<IPoint3D>();
					if(rectangleAreas != null && rectangleAreas.Count() > 0 && barsPerFace > 0)
					{
						foreach(Area area in rectangleAreas)
						{
							List<IPoint3D> pts1 = new List<IPoint3D>();
							Vertex ct = area.Center;
							
							List<IPoint3D> rootPts = new List<IPoint3D>();
							if(area.Type == Area.AreaType.Rectangle)
							{
								rootPts = new List<IPoint3D>()
								{
									new Point3D(-area.Width / 2 + centerlineCover, -area.Height / 2 + centerlineCover),
									new Point3D(area.Width / 2 - centerlineCover, -area.Height / 2 + centerlineCover),
									new Point3D(area.Width / 2 - centerlineCover, area.Height / 2 - centerlineCover),
									new Point3D(-area.Width / 2 + centerlineCover, area.Height / 2 - centerlineCover)
								};
							}
							else if(area.Type == Area.AreaType.EqualSidedPolygon)
							{
								double d1 = 0;
								double r1 = area.Radius - centerlineCover;
								if(r1 > 0)
								{
									for(int i = 0; i < area.SideCount; i++)
									{
										Point3D pt = new Point3D(r1 * Math.Cos(d1), r1 * Math.Sin(d1));
										rootPts.Add(pt);
										d1 += 2 * Math.PI / area.SideCount;
									}
								}
							}
							// An area with fewer than two vertices adds nothing. This covers other
							// area types and polygons whose cover leaves no radius.
							int cnt = rootPts.Count;
							if(cnt > 1)
							{
								// Each face runs from vertex i to the next, wrapping from the last
								// back to vertex 0. A face adds its start vertex plus
								// barsPerFace-2 interior points, and its end vertex is added as
								// the start of the next face, so each corner appears once.
								// Example: a 400x300 rectangle with cover 50 has corners
								// (±150,±100); with barsPerFace=3 the bottom face adds (-150,-100)
								// and (0,-100), giving 8 bars in all.
								for(int i = 0; i < cnt; i++)
								{
									IPoint3D p1 = rootPts[i];
									IPoint3D p2 = rootPts[0];
									if(i < cnt - 1)
										p2 = rootPts[i + 1];
									
									double v1 = p2.X - p1.X;
									double v2 = p2.Y - p1.Y;
									
									double dist = p1.DistanceTo(p2);
									double faceTheta = Math.Atan2(v2, v1);
									// A zero-length face, as when the cover equals half the width,
									// adds no points. With barsPerFace=1 the delta stays 0 and
									// only the corners are placed.
									if(dist > 0)
									{
										double delta = 0;
										if(barsPerFace > 1)
											delta = dist / (barsPerFace - 1);
										
										double tx = delta * Math.Cos(faceTheta);
										double ty = delta * Math.Sin(faceTheta);
										
										double px = p1.X;
										double py = p1.Y;
										pts1.Add(new Point3D(px, py));
										for(int j = 0; j < barsPerFace - 2; j++)
										{
											px += tx;
											py += ty;
											pts1.Add(new Point3D(px, py));
										}
									}
								}
								// The points are copied before pts1 is cleared. Each one is then
								// rotated by area.Theta about the local origin around Z and moved
								// to the area's center, turning local offsets into global
								// positions.
								var pts2 = pts1.ToList();
								pts1.Clear();
								foreach(IPoint3D p in pts2)
								{
									Point3D pnew = p.WithRotateAbout(Point3D.Origin, area.Theta, Vector3D.GlobalZ);
									pnew.MoveBy((IPoint3D)area.Center);
									pts1.Add(pnew);
								}
								linePoints.AddRange(pts1);
							}
						}
					}
					return linePoints;
				// Any other Method value yields no bar locations.
				default:
					return new List<IPoint3D>();
				}
			}
		}

		#endregion
	}
}
