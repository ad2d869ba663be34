/*
 * Integrates a field, given by four corner values, over a four-node quadrilateral with 2×2 Gauss
 * quadrature. Integrate crosses two sample points with themselves to get four (xi, eta) points. At
 * each point it multiplies the weights, the field F interpolates from A–D, and the Jacobian
 * determinant taken from the corners' X and Y. QuadResult holds the corner values immutably.
 */
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace IXRARIX.Core.Engineering.Integration {
	public class QuadIntegration {
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static double Integrate(QuadResult result, IReadOnlyList<IPoint3D> element) {
			// 2 Point Gauss Quadrature
			var x = new (double Pt, double Wt)[] { (0.5773502692, 1.0), (-0.5773502692, 1.0) };
			return MoreLinq.CartesianProduct(new[] { x, x })
				.Select(pair => (xi: pair.ElementAt(0), eta: pair.ElementAt(1)))
				.Sum(pt => pt.xi.Wt * pt.eta.Wt * F(result, pt.xi.Pt, pt.eta.Pt) * Jacobian(element, pt.xi.Pt, pt.eta.Pt));
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static double F(QuadResult q, double xi, double eta) {
			// The corners map to (-1,-1), (1,-1), (1,1) and (-1,1) in that order, and element[i]
			// must follow it. At xi=eta=0 each N is 0.25, so F averages A–D.
			var N0 = 0.25 * (1.0 - xi) * (1.0 - eta);
			var N1 = 0.25 * (1.0 + xi) * (1.0 - eta);
			var N2 = 0.25 * (1.0 + xi) * (1.0 + eta);
			var N3 = 0.25 * (1.0 - xi) * (1.0 + eta);
			return N0 * q.A + N1 * q.B + N2 * q.C + N3 * q.D;
		}

		/// <summary>
		/// Returns the Jacobian Determinant
		/// The area of a parallelepiped formed by
		/// the xs and ys of the base (projected)
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static double Jacobian(IReadOnlyList<IPoint3D> element, double xi, double eta) {
			// These are the xi-derivatives of N0–N3, so the first argument goes unused. The second
			// set below gives the eta-derivatives.
			Func<int, Func<double, double, double>> N_prime = (i) => {
				switch (i) {
				case 0: return (x, e) => -0.25 * (1.0 - e);
				case 1: return (x, e) => 0.25 * (1.0 - e);
				case 2: return (x, e) => 0.25 * (1.0 + e);
				case 3: return (x, e) => -0.25 * (1.0 + e);
				default: throw new IndexOutOfRangeException();
				}
			};
			// Only the first four points and their X and Y are read, so the area is that of the XY
			// projection.
			var dx_dxi = Enumerable.Range(0, 4).Sum(i => N_prime(i)(xi, eta) * element[i].X);
			var dy_dxi = Enumerable.Range(0, 4).Sum(i => N_prime(i)(xi, eta) * element[i].Y);
			N_prime = (i) => {
				switch (i) {
				case 0: return (x, e) => -0.25 * (1.0 - x);
				case 1: return (x, e) => -0.25 * (1.0 + x);
				case 2: return (x, e) => 0.25 * (1.0 + x);
				case 3: return (x, e) => 0.25 * (1.0 - x);
				default: throw new IndexOutOfRangeException();
				}
			};
			var dx_deta = Enumerable.Range(0, 4).Sum(i => N_prime(i)(xi, eta) * element[i].X);
			var dy_deta = Enumerable.Range(0, 4).Sum(i => N_prime(i)(xi, eta) * element[i].Y);
			// Clockwise corners give a negative determinant. For example, the unit square
			// (0,0),(1,0),(1,1),(0,1) gives 0.5·0.5−0 = 0.25, and four points times 0.25 with all
			// values 1 yields area 1.
			return dx_dxi * dy_deta - dx_deta * dy_dxi;
		}
	}
	public partial class QuadResult {
		public static readonly QuadResult Zero = new QuadResult(0, 0, 0, 0);
		public readonly double A;
		public readonly double B;
		public readonly double C;
		public readonly double D;
		public QuadResult(double a, double b, double c, double d) {
			A = a;
			B = b;
			C = c;
			D = d;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public QuadResult With(int index, double value) {
			bool isEqual(double a, double b) => DoubleUtility.EqualsWithTolerance(a, b, 1e-10);
			// Within 1e-10 the existing instance is returned and nothing is allocated.
			if (isEqual(Value(index), value)) return this;

			switch (index) {
			case 0: return new QuadResult(value, B, C, D);
			case 1: return new QuadResult(A, value, C, D);
			case 2: return new QuadResult(A, B, value, D);
			case 3: return new QuadResult(A, B, C, value);
			default: throw new IndexOutOfRangeException(nameof(index));
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public double Value(int index) {
			switch (index) {
			case 0: return A;
			case 1: return B;
			case 2: return C;
			case 3: return D;
			default: throw new IndexOutOfRangeException(nameof(index));
			}
		}
	}
}
