/*
 * Computes the axial force and biaxial moments of a meshed concrete section with steel regions,
 * and uses them to build interaction surfaces, solve a load for its neutral axis and estimate
 * stiffness. The constructor precomputes per-element geometry, factored material values and the
 * set of steel nodes, and every later step reads these fields. A neutral axis is an angle alpha
 * about the centroid plus an offset delta. BuildNA makes the line, CalculateStrains sets a linear
 * strain field from signed node distances, and Integrate sums stresses over the triangles.
 * BuildSurface sweeps alpha and delta to tabulate capacity points; SolveIt fits (alpha, delta,
 * extreme strain) to a load with alglib's Levenberg-Marquardt, with strain-slice and tension
 * searches as fallbacks; InitialK and CalcTangentK give cracked and tangent stiffness.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Threading.Tasks;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Engineering.Integration;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Materials;
using MathNet.Numerics.LinearAlgebra;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
	/// <summary>
	/// Positive strain is compression: concrete carries stress only for positive strain, and the
	/// node farthest on the positive side of the axis receives the extreme concrete strain.
	/// </summary>
	class AlternateAnalysis
	{
		private readonly CSMesh mMesh;
		private readonly double mCenterX;
		private readonly double mCenterY;
		private readonly Vector<double> mNodeX;
		private readonly Vector<double> mNodeY;
		/// <summary>
		/// Indices of the corner nodes of steel elements. CalculateStrains reads the governing
		/// steel strain only at these nodes, so a mesh with no steel elements leaves this empty.
		/// </summary>
		private readonly int[] mSteelNodes;
		private readonly double[] mJacobian;
		/// <summary>
		/// Per-element values from TriangleIntegration.xAt on corner coordinates measured from the
		/// centroid, so moments come out about the centroid; myAt holds the same for y.
		/// </summary>
		private readonly double[][] mxAt;
		private readonly double[][] myAt;

		private readonly double mFc;
		private readonly double mK;
		private readonly double mGamma;
		/// <summary>
		/// ConcStress reaches mFppc at me0 and falls linearly to mFppc * (1 - mGamma) at meU.
		/// </summary>
		private readonly double me0;
		private readonly double meU;
		private readonly FailureStrain mFailureStrain;

		/// <summary>
		/// Factored peak concrete stress, k * fc * spec.ConcreteFactor; for example k = 0.85, fc =
		/// 30 and a factor of 1 give 25.5.
		/// </summary>
		private readonly double mFppc;
		/// <summary>
		/// Indexed by element and null for concrete elements; E and Fy are already multiplied by
		/// the spec factors.
		/// </summary>
		private readonly AnalysisSteel[] mSteel;
		/// <summary>
		/// Reciprocals of me0 and meU - me0, so ConcStress multiplies instead of dividing; meU must
		/// differ from me0 or one_de is infinite.
		/// </summary>
		private readonly double one_e0;
		private readonly double one_de;

		/// <summary>
		/// The most tensile steel strain used, -0.05. It is the default steel limit in BuildSurface
		/// and the fixed steel strain in every general-solve evaluation.
		/// </summary>
		private readonly double mMaxSteelStrain;

		private readonly SpecLimits mSpec;
		/// <summary>
		/// Slices per quarter turn of alpha; BuildSurface uses four times as many to cover the full
		/// circle.
		/// </summary>
		private readonly int mSlices;
		private readonly int mPointsPerSlice;

		/// <summary>
		/// Invoked once per surface point and once per Work call, so long sweeps and solves reach
		/// it often.
		/// </summary>
		private readonly Action mCheckCancel;
		/// <summary>
		/// ValidateSolution accepts a value within the larger of |target| * mRelTol and the
		/// matching absolute tolerance.
		/// </summary>
		private readonly double mRelTol;
		private readonly double mAbsForceTol;
		private readonly double mAbsMomentTol;

		/// <summary>
		/// Steel properties after spec factoring, one instance per steel element.
		/// </summary>
		private class AnalysisSteel
		{
			public readonly double E;
			public readonly double Fy;

			public AnalysisSteel(double e, double fy)
			{
				E = e;
				Fy = fy;
			}
		}

		public AlternateAnalysis(
			IMeshArea shape,
			CSMesh mesh,
			double fc,
			double e0,
			double eU,
			double k,
			double gamma,
			FailureStrain failureStrain,
			SpecLimits spec,
			int slices,
			int pointsPerSlice,
			double relTol,
			double absFTol,
			double absMTol,
			Action checkCancel)
		{
			// Use a -5% maximum strain.  This shouldn't affect most cases adversely, but it can help in analysis.
			mMaxSteelStrain = -0.05;

			mMesh = mesh;
			mCenterX = shape.Boundary.Centroid.X;
			mCenterY = shape.Boundary.Centroid.Y;
			int nodes = mesh.Nodes.Length;
			mNodeX = Vector<double>.Build.Dense(nodes);
			mNodeY = Vector<double>.Build.Dense(nodes);
			for (int i = 0; i < nodes; i++)
			{
				mNodeX[i] = mesh.Nodes[i].X;
				mNodeY[i] = mesh.Nodes[i].Y;
			}

			// A set keeps each node once even when several steel triangles share it.
			HashSet<int> spn = new HashSet<int>();
			foreach (var element in mesh.Elements)
			{
				if (element.Steel != null)
				{
					foreach (var point in element.CornerPoints)
					{
						spn.Add(point.Index);
					}
				}
			}
			mSteelNodes = spn.ToArray();

			// Jacobian/2 is the area of the original triangle.
			// Jacobian/6 is the area of the transformed triangle.
			mJacobian = new double[mesh.ElementCount];
			for (int e = 0; e < mesh.ElementCount; e++)
			{
				mJacobian[e] = TriangleIntegration.Jacobian(mesh.Elements[e].CornerPoints) / 6;
			}

			// The dimensions required do not change between iterations. Precalculate as much as possible.
			mxAt = new double[mesh.ElementCount][];
			for (int e = 0; e < mesh.ElementCount; e++)
			{
				// Coordinates relative to the centroid, so the moment integrals in Integrate are
				// about the centroid rather than the origin.
				double x1 = mesh.Element(e).Node(0).X - mCenterX;
				double x2 = mesh.Element(e).Node(1).X - mCenterX;
				double x3 = mesh.Element(e).Node(2).X - mCenterX;

				mxAt[e] = TriangleIntegration.xAt(x1, x2, x3);
			}
			myAt = new double[mesh.ElementCount][];
			for (int e = 0; e < mesh.ElementCount; e++)
			{
				double y1 = mesh.Element(e).Node(0).Y - mCenterY;
				double y2 = mesh.Element(e).Node(1).Y - mCenterY;
				double y3 = mesh.Element(e).Node(2).Y - mCenterY;

				// The same xAt routine serves y, since it only transforms three coordinates.
				myAt[e] = TriangleIntegration.xAt(y1, y2, y3);
			}

			mFc = fc;
			mK = k;
			mGamma = gamma;
			me0 = e0;
			meU = eU;
			mFailureStrain = failureStrain;

			mFppc = mK * mFc * spec.ConcreteFactor;

			// Start the steel pre-multiplication here.
			mSteel = new AnalysisSteel[mesh.ElementCount];
			for (int i = 0; i < mesh.ElementCount; i++)
			{
				Steel steel = mesh.Element(i).Steel;
				// Concrete elements keep a null entry so Integrate and Weights can index mSteel
				// directly by element.
				mSteel[i] = steel == null ? null : new AnalysisSteel(steel.E * spec.SteelEFactor, steel.Fy * spec.SteelFyFactor);
			}
			one_e0 = 1 / me0;
			one_de = 1 / (meU - me0);

			mSpec = spec;
			mSlices = slices;
			mPointsPerSlice = pointsPerSlice;

			mCheckCancel = checkCancel;
			mRelTol = relTol;
			mAbsForceTol = absFTol;
			mAbsMomentTol = absMTol;
		}

		/// <summary>
		/// The concrete strain cap used by the solvers: meU only when the failure strain is Epsu,
		/// otherwise me0. It bounds ec in SolveGeneral and the range of SolveStrainSlice.
		/// </summary>
		private double FailureStrain()
		{
			if (mFailureStrain != IXRARIX.ConcreteSection.Data.FailureStrain.Epsu)
			{
				return me0;
			}
			return meU;
		}
		#region Diagram
		/// <summary>
		/// eOverride caps the extreme concrete strain at every point, and esOverride switches
		/// SliceOffsets to its tension sweep and replaces the steel limit. With mSlices = 9 the
		/// step is pi/18 (10 degrees) and 36 slices cover 0 to 350 degrees, each with
		/// mPointsPerSlice points.
		/// </summary>
		public Return<InteractionSurface> BuildSurface(double? eOverride = null, double? esOverride = null)
		{
			double halfAlpha = Math.PI * 0.5;
			double slice = halfAlpha / mSlices;
			int numSlices = 4 * mSlices;

			int totalPoints = numSlices * mPointsPerSlice;

			double[] F = new double[totalPoints];
			double[] PX = new double[totalPoints];
			double[] PY = new double[totalPoints];
			double[] strains = new double[totalPoints];
			double[] phi = new double[totalPoints];

			double[] alpha = new double[totalPoints];
			double[] delta = new double[totalPoints];

			// Point j of slice s lands at s * mPointsPerSlice + j, the layout InteractionSurface
			// receives through numSlices and mPointsPerSlice.
			int index = 0;
			for (int s = 0; s < numSlices; ++s)
			{
				double angle = slice * s;

				var widths = SliceExtents(angle);
				double top = widths.Item1;
				double bot = widths.Item2;
				double full = widths.Item3;

				foreach (double t in SliceOffsets(top, full, esOverride.HasValue))
				{
					double dist = ExtremeStrain(t, top, bot, full);
					// An override can only lower the strain that ExtremeStrain gives, never raise
					// it.
					dist = eOverride == null ? dist : Math.Min(dist, eOverride.Value);
					(F[index], PX[index], PY[index], strains[index]) =
						esOverride == null ? Work(angle, t, dist, mMaxSteelStrain) : Work(angle, t, dist, esOverride.Value);
					// Overwritten below by the strain phi factor.
					phi[index] = 1;
					alpha[index] = angle;
					// Using margin as delta makes it easier to recover
					delta[index] = t;
					index++;

					mCheckCancel();
				}
			}

			// The axial cap comes from the unfactored values. After that, each point's force is
			// factored and limited to the cap, while its moments are only factored.
			double cap = mSpec.CapAxial(F, PX, PY);

			// Now apply strain phi factors.
			for (int i = 0; i < totalPoints; ++i)
			{
				// The factor depends on the governing steel strain that Work returned for this
				// point.
				double factor = mSpec.StrainPhi(strains[i]);
				F[i] = Math.Min(factor * F[i], cap);
				PX[i] *= factor;
				PY[i] *= factor;
				phi[i] = factor;
			}

			return new InteractionSurface(
				PX,
				F,
				PY,
				strains,
				phi,
				alpha,
				delta,
				numSlices,
				mPointsPerSlice);
		}

		/// <summary>
		/// Yields exactly mPointsPerSlice offsets. In the tension case they run evenly from 0 to 4
		/// * full. Otherwise the first is -1000 * full, far below bottom, and the other
		/// mPointsPerSlice - 1 run evenly from -2 * full to top + 0.1, just past every node.
		/// Example: full = 500, top = 250 and 10 points give -500000, then -1000 to 250.1 in steps
		/// of 156.2625.
		/// </summary>
		private IEnumerable<double> SliceOffsets(double top, double full, bool tensionCase)
		{
			if (tensionCase)
			{
				int i = 0;
				double first = 4 * full;
				double change = (first - i) / (mPointsPerSlice - 1);
				for (int j = 0; j < mPointsPerSlice; j++)
				{
					yield return (j * change) + i;
				}
			}
			else
			{
				yield return -1000 * full;

				{
					double startFactor = 2;
					double i = -startFactor * full;
					// Dividing by mPointsPerSlice - 2 makes the last of the mPointsPerSlice - 1
					// values land on top + 0.1, so this branch needs at least three points per
					// slice.
					double change = (top + 0.1 - i) / (mPointsPerSlice - 2);
					for (int j = 0; j < mPointsPerSlice - 1; j++)
					{
						yield return (j * change) + i;
					}
				}
			}
		}

		/// <summary>
		/// Signed node distances from the centroidal axis at angle alpha. top is the largest, bot
		/// the smallest (normally negative), and full is the depth between them.
		/// </summary>
		private (double, double, double) SliceExtents(double alpha)
		{
			Line3D line = BuildNA(alpha, 0);
			Vector<double> distance = SignedDistanceToLine(line);
			double bot = distance.Minimum();
			double top = distance.Maximum();
			double full = Math.Abs(bot) + top;
			return (top, bot, full);
		}

		/// <summary>
		/// Returns me0 for Epso. Otherwise it returns meU while delta is at or above bottom. Below
		/// bottom it blends toward me0: at delta = bottom, x = full and the formula gives meU, and
		/// as delta falls further it tends to me0. Example: me0 = 0.002, meU = 0.0035, top = 250,
		/// full = 500 and delta = -750 give x = 1000 and a strain of 0.002 * 1000 / (1000 - 214.29)
		/// ≈ 0.002545.
		/// </summary>
		private double ExtremeStrain(double delta, double top, double bottom, double full)
		{
			// figure out strain to give for current point                
			double strain = me0;
			if (mFailureStrain == IXRARIX.ConcreteSection.Data.FailureStrain.Epso)
			{
				return strain;
			}
			strain = meU;

			if (delta < bottom)
			{
				double x = top + Math.Abs(delta);
				strain = me0 * x / (x - full * (1 - me0 / meU));
			}
			return strain;
		}

		/// <summary>
		/// Evaluates one neutral axis: the strains are scaled to ecExtreme with steel limited to
		/// esExtreme, then integrated. Es is the governing steel strain from CalculateStrains,
		/// which equals esExtreme when the tension rescaling was applied.
		/// </summary>
		private (double Fa, double Mx, double My, double Es) Work(double alpha, double delta, double ecExtreme, double esExtreme)
		{
			mCheckCancel();

			Line3D na = BuildNA(alpha, delta);
			Vector<double> allStrains = CalculateStrains(na, ecExtreme, esExtreme, out double es);
			var result = Integrate(allStrains);
			double F = result.Item1;
			double mx = result.Item2;
			double my = result.Item3;
			return (F, mx, my, es);
		}

		/// <summary>
		/// Sums over all triangles in parallel. Each worker keeps its own tuple, and the final
		/// delegate adds it to the shared totals under lockObj. Corner stresses are fitted by
		/// TriangleIntegration.Phi0 to Phi2 and integrated with the stored Jacobian; the y-weighted
		/// integral goes to Mx and the x-weighted one to My.
		/// </summary>
		private (double P, double Mx, double My) Integrate(Vector<double> allStrains)
		{
			double p = 0;
			double mx = 0;
			double my = 0;
			object lockObj = new object();
			Parallel.For(
				0, mMesh.ElementCount,
				() => (0d, 0d, 0d),
				(i, loopState, localTotals) =>
				{
					var element = mMesh.Elements[i];
					var cornerPoints = element.CornerPoints;
					double epsilon1 = allStrains[cornerPoints[0].Index];
					double epsilon2 = allStrains[cornerPoints[1].Index];
					double epsilon3 = allStrains[cornerPoints[2].Index];

					double stress1, stress2, stress3;
					if (element.Steel == null)
					{
						// This means it's concrete.
						if (epsilon1 <= 0 && epsilon2 <= 0 && epsilon3 <= 0)
						{
							// With all three corners at zero or tensile strain, ConcStress would
							// give zero everywhere, so the element is skipped.
							return localTotals;
						}
						stress1 = ConcStress(epsilon1);
						stress2 = ConcStress(epsilon2);
						stress3 = ConcStress(epsilon3);
					}
					else
					{
						// This means it's steel.
						AnalysisSteel steel = mSteel[i];
						stress1 = SteelStress(epsilon1, steel.E, steel.Fy);
						stress2 = SteelStress(epsilon2, steel.E, steel.Fy);
						stress3 = SteelStress(epsilon3, steel.E, steel.Fy);
					}

					double J = mJacobian[i];
					double xs1 = mxAt[i][0];
					double xs2 = mxAt[i][1];
					double xs3 = mxAt[i][2];
					double ys1 = myAt[i][0];
					double ys2 = myAt[i][1];
					double ys3 = myAt[i][2];
					double phi0 = TriangleIntegration.Phi0(stress1, stress2, stress3);
					double phi1 = TriangleIntegration.Phi1(stress1, stress2, stress3);
					double phi2 = TriangleIntegration.Phi2(stress1, stress2, stress3);
					localTotals.Item1 += TriangleIntegration.Integrate(phi0, phi1, phi2, J);
					localTotals.Item3 += TriangleIntegration.Integrate(phi0, phi1, phi2, xs1, xs2, xs3, J);
					localTotals.Item2 += TriangleIntegration.Integrate(phi0, phi1, phi2, ys1, ys2, ys3, J);
					return localTotals;
				},
				localTotals =>
				{
					lock (lockObj)
					{
						p += localTotals.Item1;
						mx += localTotals.Item2;
						my += localTotals.Item3;
					}
				}
			);
			// return (P, Mx, My)
			return (p, -mx, my);
		}
		#endregion
		#region NA Offsetting
		/// <summary>
		/// The axis passes through the centroid at angle alpha, with a point 100 units away fixing
		/// only its direction. A non-zero delta shifts it sideways along the normal; a zero delta
		/// returns the centroidal line unchanged.
		/// </summary>
		private Line3D BuildNA(double alpha, double delta)
		{
			Point3D center = new Point3D(mCenterX, mCenterY, 0);
			Point3D end = new Point3D(mCenterX + 100 * Math.Cos(alpha), mCenterY + 100 * Math.Sin(alpha));
			Line3D init = new Line3D(center, end);

			Vector3D normal = new Vector3D(-init.Y, init.X, 0, true);
			return DoubleUtility.IsZero(delta) ? init : init.WithOffset(delta, normal);
		}

		/// <summary>
		/// Strain is linear in signed distance. If some node is on the positive side, the farthest
		/// one gets emax and es is the smallest steel-node strain. If that is below emin, or no
		/// node is positive, pureTension rescales so the most negative steel node gets exactly
		/// emin. Example: emax = 0.003, max distance 300 and a steel node at -200 give es = -0.002,
		/// kept for emin = -0.05. With no steel nodes, es stays double.MaxValue in the first
		/// branch.
		/// </summary>
		private Vector<double> CalculateStrains(Line3D na, double emax, double emin, out double es)
		{
			Vector<double> allStrains;
			// Distance exists in X-Y space, and represents distance from the NA
			Vector<double> distances = SignedDistanceToLine(na);

			// If the maximum value of distances is under zero, use pure tension.
			double maxD = distances.Maximum();
			if (maxD > 0)
			{
				allStrains = (distances / maxD) * emax;

				es = double.MaxValue;
				for (int i = 0; i < mSteelNodes.Length; i++)
				{
					double temp = allStrains[mSteelNodes[i]];
					if (temp < es)
					{
						es = temp;
					}
				}
				if (es < emin)
				{
					es = pureTension();
				}
			}
			else
			{
				es = pureTension();
			}

			return allStrains;

			// Reassigns the captured allStrains, so the value returned after it runs is the
			// rescaled field.
			double pureTension()
			{
				double minD = double.MaxValue;
				for (int i = 0; i < mSteelNodes.Length; i++)
				{
					double temp = distances[mSteelNodes[i]];
					if (temp < minD)
					{
						minD = temp;
					}
				}
				// minD and emin are both negative, so positive-distance nodes stay in compression
				// and the field stays linear through the axis.
				allStrains = (distances / minD) * emin;
				return emin;
			}
		}

		/// <summary>
		/// Cross product of the line direction with each node's offset from StartPoint, divided by
		/// the length. The result is positive to the left of the direction from StartPoint to
		/// EndPoint and zero on the line.
		/// </summary>
		private Vector<double> SignedDistanceToLine(ILine3D line)
		{
			double dx = line.EndPoint.X - line.StartPoint.X;
			double dy = line.EndPoint.Y - line.StartPoint.Y;
			Vector<double> nodalX = mNodeX.Subtract(line.StartPoint.X);
			Vector<double> nodalY = mNodeY.Subtract(line.StartPoint.Y);
			double n1 = -dy;
			double n2 = dx;
			return nodalX.Multiply(n1).Add(nodalY.Multiply(n2)).Divide(line.Length);
		}
		#endregion
		#region Stress Strain
		/// <summary>
		/// Zero for zero or tensile strain. Up to me0 it follows the parabola 2a - a² with a = e /
		/// me0, so e = me0 / 2 gives 0.75 * mFppc. Beyond me0 it drops linearly, and strains past
		/// meU keep falling on the same line.
		/// </summary>
		private double ConcStress(double e)
		{
			if (e <= 0)
			{
				return 0;
			}
			if (e <= me0)
			{
				double alpha = e * one_e0;
				return mFppc * (2 * alpha - alpha * alpha);
			}
			double theta = (e - me0) * one_de;
			return mFppc * (1 - mGamma * theta);
		}

		/// <summary>
		/// Elastic-perfectly plastic: E * e is bounded to ±fy, alike in tension and compression.
		/// </summary>
		private double SteelStress(double e, double Es, double fy)
		{
			return DoubleUtility.Bound(e * Es, -fy, fy);
		}
		#endregion
		#region Initial Stiffness
		/// <summary>
		/// Computes cracked transformed moments of inertia for four axis directions. For each
		/// direction it finds the offset where the linear-elastic axial force is zero, then
		/// integrates squared distance with weights of 1 for compressed concrete corners, 0 for
		/// tensile ones and E / Econc for steel.
		/// </summary>
		private class InitialStiffness_Worker
		{
			private AlternateAnalysis mParent;

			public InitialStiffness_Worker(AlternateAnalysis parent)
			{
				mParent = parent;
			}

			public InitialStiffness Work()
			{
				// Angles 0 and pi give horizontal axes for Ixt and Ixb, and 1.5 pi and 0.5 pi give
				// vertical axes for Iyl and Iyr. Each search runs from minus the extent on one
				// side to the extent on the other.
				double Ixt = GetI(0, DBottom, DTop, na => GetIx(na));
				double Ixb = GetI(Math.PI, DTop, DBottom, na => GetIx(na));
				double Iyl = GetI(1.5 * Math.PI, DLeft, DRight, na => GetIy(na));
				double Iyr = GetI(0.5 * Math.PI, DRight, DLeft, na => GetIy(na));

				double E = E_Initial();
				return new InitialStiffness(E, Ixt, Ixb, Iyl, Iyr);
			}

			private double E_Initial()
			{
				// A fixed multiple of mFppc / me0. It turns steel E into a modular ratio and gives
				// concrete its linear stress in P.
				return 1.8088 * mParent.mFppc / mParent.me0;
			}

			private double GetI(double alpha, double start, double end, Func<Line3D, double> func)
			{
				Line3D na = SolveNA(alpha, start, end);
				return func(na);
			}

			private Line3D SolveNA(double alpha, double start, double end)
			{
				// Looks for the offset where P changes sign within [-start, end], to a tolerance
				// of 0.0001.
				double delta = DoubleUtility.IntervalHalving(-start, end, d => P(alpha, d), 0.0001);
				return mParent.BuildNA(alpha, delta);
			}

			/// <summary>
			/// Distances from the centroid to the farthest node in each direction, never negative.
			/// </summary>
			private double DTop => mParent.mNodeY.Maximum() - mParent.mCenterY;
			private double DBottom => mParent.mCenterY - mParent.mNodeY.Minimum();
			private double DRight => mParent.mNodeX.Maximum() - mParent.mCenterX;
			private double DLeft => mParent.mCenterX - mParent.mNodeX.Minimum();

			private double GetIx(Line3D na)
			{
				// For alpha 0 or pi the axis is horizontal, so its start point's y is the
				// reference for the y² integral.
				double x_o = na.StartPoint.Y;
				List<double[]> w = Weights(na);
				double ix = 0;
				for (int e = 0; e < mParent.mMesh.ElementCount; e++)
				{
					var points = mParent.mMesh.Element(e).CornerPoints;
					double[] weight = w[e];
					ix += TriangleIntegration.Integrate_Y2Phi(weight[0], weight[1], weight[2], points, null, x_o);
				}
				return ix;
			}

			private double GetIy(Line3D na)
			{
				// For vertical axes every point on the line shares this x, which serves as the
				// reference for the x² integral.
				double y_o = na.StartPoint.X;
				List<double[]> w = Weights(na);
				double iy = 0;
				for (int e = 0; e < mParent.mMesh.ElementCount; e++)
				{
					var points = mParent.mMesh.Element(e).CornerPoints;
					double[] weight = w[e];
					iy += TriangleIntegration.Integrate_X2Phi(weight[0], weight[1], weight[2], points, null, y_o);
				}
				return iy;
			}

			private List<double[]> Weights(Line3D na)
			{
				double Econc = E_Initial();
				Vector<double> strains = CalculateStrains(na);

				var ret = new List<double[]>(mParent.mMesh.ElementCount);
				for (int i = 0; i < mParent.mMesh.ElementCount; i++)
				{
					var element = mParent.mMesh.Element(i);
					var cornerPoints = element.CornerPoints;

					double phi1;
					double phi2;
					double phi3;

					if (element.Steel != null)
					{
						// Steel weight is the modular ratio, the same at all three corners.
						phi1 = mParent.mSteel[i].E / Econc;
						phi2 = mParent.mSteel[i].E / Econc;
						phi3 = mParent.mSteel[i].E / Econc;
					}
					else
					{
						// Concrete counts only at corners in compression, so cracked concrete
						// drops out of the inertia.
						phi1 = strains[cornerPoints[0].Index] > 0 ? 1 : 0;
						phi2 = strains[cornerPoints[1].Index] > 0 ? 1 : 0;
						phi3 = strains[cornerPoints[2].Index] > 0 ? 1 : 0;
					}

					ret.Add(new[]
					{
						phi1,
						phi2,
						phi3
					});
				}
				return ret;
			}

			/// <summary>
			/// Calculate the axial forces of the section, given a neutral axis.
			/// </summary>
			/// <param name="alpha">NA Slope (Radians)</param>
			/// <param name="delta">NA Offset</param>
			/// <returns>Axial intensity of section</returns>
			private double P(double alpha, double delta)
			{
				Line3D na = mParent.BuildNA(alpha, delta);
				Vector<double> allStrains = CalculateStrains(na);
				double Econc = E_Initial();

				double p = 0;
				object lockObj = new object();
				Parallel.For(
					0, mParent.mMesh.ElementCount,
					() => 0d,
					(i, loopState, localTotals) =>
					{
						var element = mParent.mMesh.Elements[i];
						var cornerPoints = element.CornerPoints;
						double epsilon1 = allStrains[cornerPoints[0].Index];
						double epsilon2 = allStrains[cornerPoints[1].Index];
						double epsilon3 = allStrains[cornerPoints[2].Index];

						double eMod1;
						double eMod2;
						double eMod3;
						if (element.Steel == null)
						{
							// This means it's concrete.
							eMod1 = epsilon1 > 0 ? Econc : 0;
							eMod2 = epsilon2 > 0 ? Econc : 0;
							eMod3 = epsilon3 > 0 ? Econc : 0;
						}
						else
						{
							// This means it's steel.
							var eMod = mParent.mSteel[i].E;
							eMod3 = eMod2 = eMod1 = eMod;
						}

						double stress1 = eMod1 * epsilon1;
						double stress2 = eMod2 * epsilon2;
						double stress3 = eMod3 * epsilon3;

						double J = mParent.mJacobian[i];
						double phi0 = TriangleIntegration.Phi0(stress1, stress2, stress3);
						double phi1 = TriangleIntegration.Phi1(stress1, stress2, stress3);
						double phi2 = TriangleIntegration.Phi2(stress1, stress2, stress3);
						localTotals += TriangleIntegration.Integrate(phi0, phi1, phi2, J);
						return localTotals;
					},
					localTotals =>
					{
						lock (lockObj)
						{
							p += localTotals;
						}
					}
				);

				return p;
			}

			private Vector<double> CalculateStrains(Line3D na)
			{
				// The curvature does not change the nodal strains in proportion.
				// Therefore, we can calculate with an arbitrary strain.

				double emax = 0.25 * mParent.me0;
				// emax and emin keep the trial strains below yield, with steel limited to 0.9 of
				// the smallest yield strain. Min throws InvalidOperationException when the mesh
				// has no steel elements.
				double yieldStrain = mParent.mSteel.Where(s => s != null).Select(s => s.Fy / s.E).Min();
				double emin = -0.9 * yieldStrain;
				return mParent.CalculateStrains(na, emax, emin, out _);
			}
		}
		/// <summary>
		/// Calculate the initial stiffness of the section.
		/// Do not cache the results, this is quite cheap.
		/// </summary>
		/// <returns>Initial Stiffness Results</returns>
		public InitialStiffness InitialK()
		{
			return new InitialStiffness_Worker(this).Work();
		}
		#endregion
		#region Solve NA
		/// <summary>
		/// Returns null when no solver attempt succeeds. Otherwise it rebuilds the strain field
		/// from the solved axis, records concrete stress and strain at every corner, and gives each
		/// steel triangle its mean corner strain with the matching stress. It also reports
		/// curvature, tangent stiffness and the residual between the load and the integrated
		/// section forces.
		/// </summary>
		public LoadResult SolveIt(SectionLoad load, InteractionSurface surface)
		{
			(double, double, double, double)? x = Solve(load.P, load.MX, load.MY, surface);

			if (x != null)
			{
				var (alpha, delta, ec, es) = x.Value;

				Line3D na = BuildNA(alpha, delta);

				List<ConcreteMeshResult> conc = new List<ConcreteMeshResult>();
				List<RebarResult> steel = new List<RebarResult>();

				Vector<double> allStrains = CalculateStrains(na, ec, es, out _);
				for (int i = 0; i < mMesh.ElementCount; i++)
				{
					var item = mMesh.Element(i);
					ImmutableArray<MeshNode> cornerPoints = item.CornerPoints;
					double ec1 = allStrains[cornerPoints[0].Index];
					double ec2 = allStrains[cornerPoints[1].Index];
					double ec3 = allStrains[cornerPoints[2].Index];
					if (item.Steel == null)
					{
						StressStrain point1 = new StressStrain(ConcStress(ec1), ec1, cornerPoints[0].X, cornerPoints[0].Y);
						StressStrain point2 = new StressStrain(ConcStress(ec2), ec2, cornerPoints[1].X, cornerPoints[1].Y);
						StressStrain point3 = new StressStrain(ConcStress(ec3), ec3, cornerPoints[2].X, cornerPoints[2].Y);
						conc.Add(new ConcreteMeshResult(point1, point2, point3));
					}
					else
					{
						// The reported triangle carries Steel.Default; the stress itself comes
						// from the factored mSteel entry.
						RebarTriangle rebarTriangle = new RebarTriangle(item.ID, new Polygon3D(item.CornerPoints), Steel.Default);
						// Example: corner strains -0.001, -0.0012 and -0.0014 average to -0.0012.
						var steelStrain = (ec1 + ec2 + ec3) / 3;
						var s = SteelStress(
							steelStrain,
							mSteel[i].E,
							mSteel[i].Fy);
						RebarResult res = new RebarResult(rebarTriangle, s, steelStrain);
						steel.Add(res);
					}
				}

				double curvature = CalcCurvature(na, allStrains);
				double k = CalcTangentK(curvature, alpha, delta, load.P, surface);
				var result = Integrate(allStrains);
				// Residuals are load minus section response, in Integrate's sign convention.
				double rX = load.MX - result.Item2;
				double rY = load.MY - result.Item3;
				double rP = load.P - result.Item1;
				return new LoadResult(load, steel, conc, delta, alpha, k, curvature, rX, rY, rP);
			}
			return null;
		}

		/// <summary>
		/// Minimize: alpha, delta, epsilon_c
		/// Constrain (alpha, delta) with InteractionSurface
		/// </summary>
		/// <param name="pTarget">Load for which to solve</param>
		/// <param name="mxTarget">Load for which to solve</param>
		/// <param name="myTarget">Load for which to solve</param>
		/// <param name="surface">Constraints for NA parameters, also produces an initial guess</param>
		/// <returns>Normal solution</returns>
		private (double alpha, double delta, double ec, double eu)? Solve(double pTarget, double mxTarget, double myTarget, InteractionSurface surface)
		{
			(double alpha, double delta, double strainExt)? result =
				SolveGeneral(pTarget, mxTarget, myTarget, surface);
			// The general solve holds the steel limit at mMaxSteelStrain. Only a tensile target
			// falls back to SolveTension, where concrete is fixed at me0 and the steel strain
			// varies.
			if (result != null)
			{
				var (alpha, delta, c) = result.Value;
				return (alpha, delta, c, mMaxSteelStrain);
			}

			if (pTarget < 0)
			{
				return SolveTension(pTarget, mxTarget, myTarget);
			}

			return null;
		}

		/// <summary>
		/// Makes up to three attempts and returns the first that passes validation: a default
		/// start, a start from InitialGuess, and a start from SolveStrainSlice, which rebuilds
		/// whole surfaces many times.
		/// </summary>
		private (double alpha, double delta, double ec)? SolveGeneral(
			double pTarget,
			double mxTarget,
			double myTarget,
			InteractionSurface surface)
		{
			// First try... normal solve
			var generalSolve = SolveGeneral(pTarget, mxTarget, myTarget, surface, null);
			if (generalSolve != null)
			{
				return generalSolve;
			}

			// Second try... initial guess solve
			(double alpha, double delta, double eu) guess = InitialGuess(pTarget, mxTarget, myTarget, surface);
			// This convergence test relies heavily on the initial guess.
			generalSolve = SolveGeneral(pTarget, mxTarget, myTarget, surface, new[]{
				guess.alpha, guess.delta, guess.eu });
			if (generalSolve != null)
			{
				return generalSolve;
			}

			// Third try... Strain slice solve
			var strainSlice = SolveStrainSlice(mxTarget, myTarget, x => InteractionSlicer.PureBending(x, pTarget));
			if (strainSlice != null)
			{
				var (alpha, delta, ec) = strainSlice.Value;
				generalSolve = SolveGeneral(pTarget, mxTarget, myTarget, surface, new []{alpha, delta, ec});
				if (generalSolve != null)
				{
					return generalSolve;
				}
			}

			return null;
		}

		/// <summary>
		/// Levenberg-Marquardt over (alpha, delta, ec) with residuals for axial force and both
		/// moments. alpha and delta are bounded by the range the surface covers, and ec by me0 / 30
		/// up to FailureStrain(). A maxits of 0 leaves the iteration count unlimited. The scales
		/// 10, 1000 and 0.01 match the sizes of angle, offset and strain. A positive
		/// terminationtype is not enough on its own: the point is re-checked against the
		/// tolerances.
		/// </summary>
		private (double alpha, double delta, double ec)? SolveGeneral(
			double pTarget,
			double mxTarget,
			double myTarget,
			InteractionSurface surface,
			double[] initial)
		{
			double alphaMin = surface.Alpha.Min();
			double alphaMax = surface.Alpha.Max();
			double deltaMin = surface.Delta.Min();
			double deltaMax = surface.Delta.Max();
			double ecMin = me0 / 30;
			// Do not set min = -eU, because then the tension-most solutions may break.
			double ecMax = FailureStrain();
			double[] startingGuess = new[] { 0.5 * (alphaMin + alphaMax), 0, 0.95 * ecMax };
			if (initial != null)
			{
				startingGuess[0] = initial[0];
				startingGuess[1] = initial[1];
				startingGuess[2] = initial[2];
			}
			alglib.minlmcreatev(3, 3, startingGuess, 0.000001, out alglib.minlmstate state);
			alglib.minlmsetbc(state,
				new[] { alphaMin, deltaMin, ecMin },
				new[] { alphaMax, deltaMax, ecMax });
			alglib.minlmsetcond(state, 0.000000000001, 0);
			alglib.minlmsetscale(state, new[] { 10, 1000, 0.01 });
			alglib.minlmoptimize(state, Residual, null, this);
			alglib.minlmresults(state, out double[] x, out alglib.minlmreport report);
			if (report.terminationtype > 0)
			{
				double alpha = x[0];
				double delta = x[1];
				double ec = x[2];
				
				// This validation is done so that the "bad points" are thrown out of the solution.
				if (ValidateSolution(alpha, delta, ec, mMaxSteelStrain, pTarget, mxTarget, myTarget))
				{
					return (alpha, delta, ec);
				}
			}
			return null;

			void Residual(double[] vars, double[] fi, object obj)
			{
				double alpha = vars[0];
				double delta = vars[1];
				double ec = vars[2];
				var result = Work(alpha, delta, ec, mMaxSteelStrain);
				double F = result.Fa;       // Axial
				double Mx = result.Mx;      // X-Moment
				double My = result.My;      // Y-Moment
				fi[0] = F - pTarget;
				fi[1] = Mx - mxTarget;
				fi[2] = My - myTarget;
			}
		}

		/// <summary>
		/// Builds a surface with the tension sweep and takes a start point from
		/// SolveStrainTensionSlice when it finds one. The result reports ec as me0 with the solved
		/// steel strain.
		/// </summary>
		private (double alpha, double delta, double eu, double es)? SolveTension(double pTarget, double mxTarget, double myTarget)
		{
			var tensionOnlySurface = BuildSurface(null, mMaxSteelStrain);
			double[] initial = null;
			var pureBendingPoint = SolveStrainTensionSlice(mxTarget, pTarget, InteractionSlicer.MX);
			if (pureBendingPoint != null)
			{
				var (alpha, delta, eUltimate) = pureBendingPoint.Value;
				initial = new[] { alpha, delta, eUltimate };
			}
			var solution = SolveTension(
				pTarget, 
				mxTarget, 
				myTarget, 
				tensionOnlySurface.Item, 
				initial
				);
			if (solution != null)
			{
				var (alpha, delta, es) = solution.Value;
				return (alpha, delta, me0, es);
			}
			return null;
		}

		/// <summary>
		/// Same setup as SolveGeneral, but the third unknown is the steel strain while concrete is
		/// fixed at me0.
		/// </summary>
		private (double alpha, double delta, double es)? SolveTension(
			double pTarget,
			double mxTarget,
			double myTarget,
			InteractionSurface surface,
			double[] initial)
		{
			double alphaMin = surface.Alpha.Min();
			double alphaMax = surface.Alpha.Max();
			double deltaMin = surface.Delta.Min();
			double deltaMax = surface.Delta.Max();
			double ecMin = -0.001;
			double ecMax = mMaxSteelStrain;
			double[] startingGuess = new[] { 0.5 * (alphaMin + alphaMax), 0, 0.95 * ecMax };
			if (initial != null)
			{
				startingGuess[0] = initial[0];
				startingGuess[1] = initial[1];
				startingGuess[2] = initial[2];
			}
			alglib.minlmcreatev(3, 3, startingGuess, 0.000001, out alglib.minlmstate state);
			// ecMax holds -0.05 and ecMin -0.001, so ecMax belongs in the lower-bound array. The
			// default start, 0.95 * ecMax = -0.0475, lies inside the bounds.
			alglib.minlmsetbc(state,
				new[] { alphaMin, deltaMin, ecMax },
				new[] { alphaMax, deltaMax, ecMin });
			alglib.minlmsetcond(state, 0.000000000001, 0);
			alglib.minlmsetscale(state, new[] { 10, 1000, 0.01 });
			alglib.minlmoptimize(state, Residual, null, this);
			alglib.minlmresults(state, out double[] x, out alglib.minlmreport report);
			if (report.terminationtype > 0)
			{
				double alpha = x[0];
				double delta = x[1];
				double es = x[2];

				if (ValidateSolution(alpha, delta, me0, es, pTarget, mxTarget, myTarget))
				{
					return (alpha, delta, es);
				}
			}
			return null;
			
			void Residual(double[] vars, double[] fi, object obj)
			{
				double alpha = vars[0];
				double delta = vars[1];
				double es = vars[2];
				var result = Work(alpha, delta, me0, es);
				double F = result.Fa;       // Axial
				double Mx = result.Mx;      // X-Moment
				double My = result.My;      // Y-Moment
				fi[0] = F - pTarget;
				fi[1] = Mx - mxTarget;
				fi[2] = My - myTarget;
			}
		}


		/// <summary>
		/// Re-runs Work at the candidate and accepts it only when force and both moments are each
		/// within max(|target| * mRelTol, absolute tolerance). Example: mRelTol 0.001 and an
		/// absolute tolerance of 5 allow 5 for a target of 1000 and 100 for 100000.
		/// </summary>
		private bool ValidateSolution(double alpha, double delta, double ec, double es, double pTarget, double mxTarget, double myTarget)
		{
			var result = Work(alpha, delta, ec, es);
			double actualP = result.Fa;
			double actualMX = result.Mx;
			double actualMY = result.My;
			
			return withinTol(actualP, pTarget) &&
			       withinTolM(actualMX, mxTarget) &&
			       withinTolM(actualMY, myTarget);

			bool withinTol(double actual, double target)
			{
				return withinTo(actual, target, mAbsForceTol);
			}

			bool withinTolM(double actual, double target)
			{
				return withinTo(actual, target, mAbsMomentTol);
			}

			bool withinTo(double actual, double target, double absTol)
			{
				double tol = Math.Max(Math.Abs(target) * mRelTol, absTol);
				return Math.Abs(actual - target) <= tol;
			}
		}

		/// <summary>
		/// This solves via iteration, by varying the strain-extreme variable.
		/// </summary>
		/// <param name="xTarget">Load-target</param>
		/// <param name="yTarget">Load-target</param>
		/// <param name="slicer">Slicing function</param>
		/// <returns>Normal Solution</returns>
		private (double alpha, double delta, double ec)? SolveStrainSlice(
			double xTarget, 
			double yTarget,
			Func<InteractionSurface, InteractionDiagram> slicer)
		{
			// Searches ec between me0 / 30 and FailureStrain(), rebuilding a full surface capped
			// at each trial ec and cutting it with slicer. slice keeps the last evaluated diagram,
			// which is intersected again to get the returned alpha and delta.
			InteractionDiagram slice = null;
			double ec = DoubleUtility.IntervalHalving(
				me0 / 30,
				FailureStrain(),
				e =>
				{
					var result = BuildSurface(e, null);
					InteractionSurface surface = result.Item;
					slice = slicer(surface);
					return Dist(xTarget, yTarget, slice);
				}, 0.00001);
			DiagramPoint intersect = InteractionSlicer.Intersect(xTarget, yTarget, slice);
			if (intersect == null)
			{
				return null;
			}
			return (intersect.Alpha, intersect.Delta, ec);
		}
		/// <summary>
		/// Same search over the steel strain from -0.001 to mMaxSteelStrain, with concrete capped
		/// at me0 and BuildSurface in its tension sweep.
		/// </summary>
		private (double alpha, double delta, double es)? SolveStrainTensionSlice(
			double xTarget,
			double yTarget,
			Func<InteractionSurface, InteractionDiagram> slicer)
		{
			InteractionDiagram slice = null;
			double es = DoubleUtility.IntervalHalving(
				-0.001,
				mMaxSteelStrain,
				e =>
				{
					var result = BuildSurface(me0, e); 
					InteractionSurface surface = result.Item;
					slice = slicer(surface);
					return Dist(xTarget, yTarget, slice);
				}, 0.00001);
			DiagramPoint intersect = InteractionSlicer.Intersect(xTarget, yTarget, slice);
			if (intersect == null)
			{
				return null;
			}
			return (intersect.Alpha, intersect.Delta, es);
		}

		/// <summary>
		/// Distance from the target to the point Intersect returns. It is negative when that point
		/// is farther from the origin than the target, so the sign tells inside from outside.
		/// Returns double.MaxValue when there is no intersection.
		/// </summary>
		private double Dist(double xTarget, double yTarget, InteractionDiagram slice)
		{
			var intersect = InteractionSlicer.Intersect(
				xTarget,
				yTarget,
				slice);
			if (intersect != null)
			{
				var target = new Point3D(xTarget, yTarget, 0);
				var intersection = new Point3D(intersect.X, intersect.Y);
				var dist = intersection.DistanceTo(target);
				bool sign = intersection.DistanceTo(Point3D.Origin) > target.DistanceTo(Point3D.Origin);
				if (sign)
				{
					dist *= -1;
				}
				return dist;
			}
			return double.MaxValue;
		}

		/// <summary>
		/// Cuts the surface at the target axial force and intersects the cut with the target
		/// moments. unity is the target moment length over the capacity point's length. Below 0.99
		/// the strain comes from PredictSolutionStrain; otherwise the full failure strain is used.
		/// With no intersection it falls back to alpha 0, delta 0 and the failure strain.
		/// </summary>
		private (double alpha, double delta, double ec) InitialGuess(double pTarget, double mxTarget, double myTarget, InteractionSurface surface)
		{
			var target = InteractionSlicer.PureBending(surface, pTarget);
			var point = InteractionSlicer.Intersect(mxTarget, myTarget, target);
			if (point != null)
			{
				// In X-Y Space
				Vector3D tempP = new Vector3D(point.X, point.Y, 0);
				Vector3D tempM = new Vector3D(mxTarget, myTarget, 0);
				// Pull from exterior (unity is outside the curve)
				double unity = tempM.Length / tempP.Length;
				double temp;
				if (unity < 0.99)
				{
					temp = PredictSolutionStrain(unity);
				}
				else
				{
					temp = FailureStrain();
				}

				return (point.Alpha, point.Delta, temp);
			}

			// If a solution cannot be found, we will make a generous guess.
			return (0, 0, FailureStrain());

			// An exponential in unity: unity 0 gives b ≈ 0.174 and unity 0.5 gives b ≈ 0.341, so
			// the guess grows with the demand ratio.
			double PredictSolutionStrain(double unity)
			{
				double eu = FailureStrain();
				double b = 0.17374 * Math.Exp(1.34955 * unity);
				double guess = eu * b;
				return guess;
			}
		}
		#endregion
		#region Curvature

		/// <summary>
		/// Strain is linear in signed distance, so strain over distance is the same at every node.
		/// Node 0's ratio is taken, which needs node 0 to lie off the axis.
		/// </summary>
		private double CalcCurvature(Line3D na, Vector<double> allStrains)
		{
			Vector<double> distances = SignedDistanceToLine(na);
			Vector<double> temp = allStrains / distances;
			return temp[0];
		}
		#endregion
		#region Tangent Stiffness
		/// <summary>
		/// Five-point central difference of moment against curvature with h = 1e-8: (-M(c+2h) +
		/// 8M(c+h) - 8M(c-h) + M(c-2h)) / 12h. If any M is null, the null propagates and the result
		/// is NaN.
		/// </summary>
		private double CalcTangentK(double curve, double alpha, double delta, double targetAxial, InteractionSurface surface)
		{
			double? outer = M(curve + 2E-8, alpha, delta, targetAxial, surface);
			double? inner = M(curve + 1E-8, alpha, delta, targetAxial, surface);
			double? innerN = M(curve - 1E-8, alpha, delta, targetAxial, surface);
			double? outerN = M(curve - 2E-8, alpha, delta, targetAxial, surface);

			double? m = -outer + 8 * inner - 8 * innerN + outerN;
			double dCurve = 12 * 1E-8;
			return m / dCurve ?? double.NaN;
		}

		/// <summary>
		/// Moment magnitude sqrt(Mx² + My²) at a given curvature, after alpha and delta are
		/// adjusted so the axial force matches targetAxial. Returns null when that adjustment
		/// fails.
		/// </summary>
		private double? M(double curve, double alphaInit, double deltaInit, double targetAxial, InteractionSurface surface)
		{
			var result = SolveNADiff(curve, alphaInit, deltaInit, targetAxial, surface);
			if (result.HasValue)
			{
				var (p, x, y) = Integrate(curve, result.Value.alpha, result.Value.delta);
				return Math.Sqrt(x * x + y * y); // Positive value for integration.
			}
			return null;
		}
		/// <summary>
		/// Two unknowns and one residual, the axial error, started from the solved axis and bounded
		/// by the surface range. The result is accepted only on solver success with an absolute
		/// axial error below 0.01.
		/// </summary>
		private (double alpha, double delta)? SolveNADiff(double curve, double alphaInit, double deltaInit, double targetAxial, InteractionSurface surface)
		{
			alglib.minlmcreatev(2, 1, new[] { alphaInit, deltaInit }, 0.000001, out alglib.minlmstate state);
			alglib.minlmsetbc(state,
				new[] { surface.Alpha.Min(), surface.Delta.Min() },
				new[] { surface.Alpha.Max(), surface.Delta.Max() });
			alglib.minlmsetcond(state, 0.000000000001, 0);
			alglib.minlmsetscale(state, new[] { 10.0, 1000.0 });
			alglib.minlmoptimize(state, Residual, null, this);
			alglib.minlmresults(state, out double[] x, out alglib.minlmreport report);
			if (report.terminationtype > 0 && Math.Abs(AxialError(x)) < 0.01)
			{
				return (x[0], x[1]);
			}
			return null;

			void Residual(double[] vars, double[] fi, object obj)
			{
				fi[0] = AxialError(vars);
			}
			double AxialError(double[] vars)
			{
				var result = Integrate(curve, vars[0], vars[1]);
				double pActual = result.Item1;
				return pActual - targetAxial;
			}
		}

		/// <summary>
		/// Unlike CalculateStrains, strain is curvature times signed distance, with no rescaling to
		/// emax or a steel limit.
		/// </summary>
		private (double F, double Mx, double My) Integrate(double curve, double alpha, double delta)
		{
			Line3D na = BuildNA(alpha, delta);
			Vector<double> distances = SignedDistanceToLine(na);
			Vector<double> allStrains = Vector<double>.Build.Dense(distances.Count);
			for (int i = 0; i < distances.Count; i++)
			{
				allStrains[i] = curve * distances[i];
			}
			return Integrate(allStrains);
		}
		#endregion
	}
}
