using IXRARIX.Core.Interfaces;
using System.Collections.Generic;

namespace IXRARIX.Core.Engineering.Integration {
	/// <summary>
	/// Integrals over a straight-sided triangle of fields that are linear between the corners.
	/// A linear field is written as f(r,s) = f0 + f1*r + f2*s on the reference triangle
	/// (0,0), (1,0), (0,1), where f0 is its value at the first corner, f0 + f1 at the second and
	/// f0 + f2 at the third.
	/// </summary>
	public partial class TriangleIntegration {
		/// <summary>
		/// Twice the triangle's area in plan, positive for counter-clockwise corners: the
		/// determinant of the map from the reference triangle.
		/// </summary>
		public static double Jacobian<T>(IReadOnlyList<T> element) where T : IPoint3D {
			return (element[1].X - element[0].X) * (element[2].Y - element[0].Y) -
				(element[2].X - element[0].X) * (element[1].Y - element[0].Y);
		}

		/// <summary>
		/// The coefficients of a coordinate given at the three corners.
		/// </summary>
		public static double[] xAt(double x1, double x2, double x3) {
			return new[] { x1, x2 - x1, x3 - x1 };
		}

		public static double Phi0(double v1, double v2, double v3) => v1;
		public static double Phi1(double v1, double v2, double v3) => v2 - v1;
		public static double Phi2(double v1, double v2, double v3) => v3 - v1;

		/// <summary>
		/// ∫ phi dA, where J is the Jacobian divided by 6.
		/// </summary>
		public static double Integrate(double phi0, double phi1, double phi2, double J) {
			return 6.0 * J * Reference(new[] { phi0, phi1, phi2 });
		}

		/// <summary>
		/// ∫ phi * x dA, where x0..x2 are the coefficients of the coordinate (see xAt) and J is the
		/// Jacobian divided by 6.
		/// </summary>
		public static double Integrate(double phi0, double phi1, double phi2, double x0, double x1, double x2, double J) {
			return 6.0 * J * Reference(new[] { phi0, phi1, phi2 }, new[] { x0, x1, x2 });
		}

		/// <summary>
		/// ∫ phi * (x - x_o)² dA: the second moment about the vertical line x = x_o, weighted by
		/// phi, which has the values phi1..phi3 at the corners. A non-null origin shifts the line
		/// by origin.X.
		/// </summary>
		public static double Integrate_X2Phi<T>(double phi1, double phi2, double phi3, IReadOnlyList<T> element, IPoint3D origin, double x_o) where T : IPoint3D {
			double c = x_o + (origin?.X ?? 0.0);
			return SecondMoment(phi1, phi2, phi3, element, element[0].X - c, element[1].X - c, element[2].X - c);
		}

		/// <summary>
		/// ∫ phi * (y - y_o)² dA: the second moment about the horizontal line y = y_o, weighted by
		/// phi, which has the values phi1..phi3 at the corners. A non-null origin shifts the line
		/// by origin.Y.
		/// </summary>
		public static double Integrate_Y2Phi<T>(double phi1, double phi2, double phi3, IReadOnlyList<T> element, IPoint3D origin, double y_o) where T : IPoint3D {
			double c = y_o + (origin?.Y ?? 0.0);
			return SecondMoment(phi1, phi2, phi3, element, element[0].Y - c, element[1].Y - c, element[2].Y - c);
		}

		static double SecondMoment<T>(double phi1, double phi2, double phi3, IReadOnlyList<T> element, double u1, double u2, double u3) where T : IPoint3D {
			var phi = new[] { Phi0(phi1, phi2, phi3), Phi1(phi1, phi2, phi3), Phi2(phi1, phi2, phi3) };
			var u = xAt(u1, u2, u3);
			return Jacobian(element) * Reference(phi, u, u);
		}

		/// <summary>
		/// Exact integral over the reference triangle of the product of linear fields, each given
		/// by its coefficients (f0, f1, f2). It expands the product into monomials r^a s^b and uses
		/// ∫∫ r^a s^b dr ds = a! b! / (a + b + 2)!.
		/// </summary>
		static double Reference(params double[][] fields) {
			double sum = 0.0;
			// Each term picks one coefficient from every field: index 0 is the constant, 1 the r
			// term and 2 the s term.
			int terms = 1;
			foreach (var f in fields) terms *= 3;
			for (int term = 0; term < terms; term++) {
				double coefficient = 1.0;
				int a = 0, b = 0, code = term;
				foreach (var f in fields) {
					int pick = code % 3;
					code /= 3;
					coefficient *= f[pick];
					if (pick == 1) a++;
					if (pick == 2) b++;
				}
				sum += coefficient * Factorial(a) * Factorial(b) / Factorial(a + b + 2);
			}
			return sum;
		}

		static double Factorial(int n) {
			double result = 1.0;
			for (int i = 2; i <= n; i++) result *= i;
			return result;
		}
	}
}
