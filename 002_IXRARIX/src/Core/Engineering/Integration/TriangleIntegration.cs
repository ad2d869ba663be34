using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace IXRARIX.Core.Engineering.Integration {
	public partial class TriangleIntegration {
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static double Integrate_Phi(TriangleResult result, IReadOnlyList<IPoint3D> element) {
			// Integrates the interpolated value alone, giving the element's zeroth moment.
			return integrate((r, s) => F(result, r, s), element);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static double Integrate_XPhi(TriangleResult result, IReadOnlyList<IPoint3D> element) {
			return integrate(result, Cartesian.X, element);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static double Integrate_YPhi(TriangleResult result, IReadOnlyList<IPoint3D> element) {
			return integrate(result, Cartesian.Y, element);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		static double integrate(TriangleResult result, Cartesian axis, IReadOnlyList<IPoint3D> element) {
			// Interpolates the chosen coordinate from the three corners with the same linear
			// functions. This is exact for a straight-sided triangle, so the product gives the
			// first moment about that axis.
			var location = new TriangleResult(
				IPoint3DExtensions.XYZ(element[0], axis),
				IPoint3DExtensions.XYZ(element[1], axis),
				IPoint3DExtensions.XYZ(element[2], axis));

			// Coordinate times value is quadratic in r and s, which the three-point rule
			// integrates exactly.
			return integrate((r, s) => F(location, r, s) * F(result, r, s), element);
		}
		/// <summary>
		/// Integrate a bi-linear finite element within the element's boundaries
		/// </summary>
		/// <param name="phi">Implicit definition of the finite element, ie: A + B*r + C*s</param>
		/// <param name="element">Boundary points of the element, assumed to be CCW</param>
		[MethodImpl(MethodImplOptions.NoInlining)]
		static double integrate(Func<double, double, double> phi, IReadOnlyList<IPoint3D> element) {
			/// Return value = |Jr x Js| * ∫∫ f(r,s) D

			/// We do not call the Jacobian here because it does not use
			/// r or s in its computation. Instead, we'll compute the cross
			/// product directly for transparency.

			var jacobianCrossProduct =
				( element[1].X - element[0].X ) * 
				( element[2].Y - element[0].Y ) -
				( element[2].X - element[0].X ) *
				( element[1].Y - element[0].Y );
			
			// The reference triangle has area 1/2, and each point carries weight 1/3, so the
			// factor is J/6. For example, the corners (0,0), (1,0), (0,1) give J = 1, and phi = 1
			// gives 3/6 = 0.5, the triangle's area. Clockwise corners give a negative J and a
			// negative result.
			var result =
				// The block below is Gauss-Legendre [2nd Order] for a triangle (1/3, 1/3, 1/3)
				(jacobianCrossProduct / 6.0) * (
					// Note the W123 result should be computed using cartesian distance
					// linear+triangular models should use Euclidean length
					// Bi-linear Models will need to use 1D Gauss Quadrature, per:
					// https://en.wikipedia.org/wiki/Gaussian_quadrature#Integration_of_multi-dimensional_functions
					new (double R, double S)[] {
					(2.0/3.0, 1.0/6.0), // W123 = 1/3
					(1.0/6.0, 1.0/6.0), // W123 = 1/3
					(1.0/6.0, 2.0/3.0) } // W123 = 1/3
					.Enumerate().Sum(pt => phi(pt.R, pt.S))
				);

			return result;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		static double F(TriangleResult result, double r, double s) {
			// N1 belongs to element[0] at r = s = 0, N2 to element[1] at r = 1, and N3 to
			// element[2] at s = 1.
			var N1 = 1.0 - r - s;
			var N2 = r;
			var N3 = s;

			return N1 * result.A + N2 * result.B + N3 * result.C;
		}
	}
	public partial class TriangleResult {
		public static readonly TriangleResult Zero = new TriangleResult(0, 0, 0);
		public readonly double A;
		public readonly double B;
		public readonly double C;
		public TriangleResult(double a, double b, double c) {
			A = a;
			B = b;
			C = c;
		}
		public TriangleResult With(int index, double value) {
			// An equal value within 1e-10 returns this instance unchanged. Otherwise a new
			// instance is returned, and an index outside 0 to 2 throws.
			bool isEqual(double a, double b) => DoubleUtility.EqualsWithTolerance(a, b, 1e-10);
			if (isEqual(Value(index), value)) return this;

			switch (index) {
			case 0: return new TriangleResult(value, B, C);
			case 1: return new TriangleResult(A, value, C);
			case 2: return new TriangleResult(A, B, value);
			default: throw new IndexOutOfRangeException(nameof(index));
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public double Value(int index) {
			switch (index) {
			case 0: return A;
			case 1: return B;
			case 2: return C;
			default: throw new IndexOutOfRangeException(nameof(index));
			}
		}
	}
}
