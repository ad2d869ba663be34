// Stand-in for ALGLIB's class `alglib` (its minlm Levenberg-Marquardt solver), which no package
// source serves. It keeps the calling form AlternateAnalysis uses (a state object, box
// constraints, scales, stopping condition, a report with terminationtype) and hands the
// Levenberg-Marquardt iterations on to MathNet.Numerics' LevenbergMarquardtMinimizer. The
// Jacobian is taken numerically with the caller's differentiation step.
using System;
using System.Collections.Generic;
using System.Linq;
using MathNet.Numerics.LinearAlgebra;
using MathNet.Numerics.Optimization;

public class alglib
{
	/// <summary>Fills fi with the m function values at arg.</summary>
	public delegate void ndimensional_fvec(double[] arg, double[] fi, object obj);

	/// <summary>Progress callback: the best point so far and its sum of squares.</summary>
	public delegate void ndimensional_rep(double[] arg, double func, object obj);

	public class minlmstate
	{
		internal int N;
		internal int M;
		internal double[] X;
		internal double DiffStep;
		internal double[] Lower;
		internal double[] Upper;
		internal double[] Scale;
		internal double EpsX;
		internal int MaxIts;
		internal int TerminationType;
	}

	public class minlmreport
	{
		/// <summary>
		/// Positive on success: 1 sum of squares small, 2 step small, 4 gradient small,
		/// 5 iteration limit, 8 stopped; negative on failure: -3 inconsistent bounds,
		/// -8 the function gave NaN or infinity.
		/// </summary>
		public int terminationtype;
	}

	/// <summary>Solver for n variables and m functions, Jacobian by differences of step diffstep * scale.</summary>
	public static void minlmcreatev(int n, int m, double[] x, double diffstep, out minlmstate state)
	{
		state = new minlmstate
		{
			N = n,
			M = m,
			X = x.Take(n).ToArray(),
			DiffStep = diffstep,
			Scale = Enumerable.Repeat(1.0, n).ToArray(),
		};
	}

	public static void minlmsetbc(minlmstate state, double[] bndl, double[] bndu)
	{
		state.Lower = bndl.Take(state.N).ToArray();
		state.Upper = bndu.Take(state.N).ToArray();
	}

	/// <summary>Stops when the step falls below epsx or after maxits iterations (0: no set limit).</summary>
	public static void minlmsetcond(minlmstate state, double epsx, int maxits)
	{
		state.EpsX = epsx;
		state.MaxIts = maxits;
	}

	public static void minlmsetscale(minlmstate state, double[] s)
	{
		state.Scale = s.Take(state.N).Select(v => v == 0 ? 1.0 : Math.Abs(v)).ToArray();
	}

	public static void minlmoptimize(minlmstate state, ndimensional_fvec fvec, ndimensional_rep rep, object obj)
	{
		int n = state.N;
		double[] lower = state.Lower ?? Enumerable.Repeat(double.NegativeInfinity, n).ToArray();
		double[] upper = state.Upper ?? Enumerable.Repeat(double.PositiveInfinity, n).ToArray();
		if (Enumerable.Range(0, n).Any(i => lower[i] > upper[i]))
		{
			state.TerminationType = -3;
			return;
		}
		bool bounded = state.Lower != null;

		// Variables whose bounds meet are fixed there; the others are solved for. A start on a
		// bound is moved just inside, where the bound transform still has a slope.
		double[] full = new double[n];
		var free = new List<int>();
		for (int i = 0; i < n; i++)
		{
			full[i] = Math.Min(Math.Max(state.X[i], lower[i]), upper[i]);
			if (lower[i] < upper[i])
			{
				free.Add(i);
				if (bounded)
				{
					double margin = 1e-6 * (upper[i] - lower[i]);
					full[i] = Math.Min(Math.Max(full[i], lower[i] + margin), upper[i] - margin);
				}
			}
		}

		double[] best = (double[])full.Clone();
		double bestSum = double.PositiveInfinity;
		double[] Evaluate(Vector<double> p)
		{
			double[] arg = (double[])full.Clone();
			for (int k = 0; k < free.Count; k++)
			{
				arg[free[k]] = p[k];
			}
			double[] fi = new double[state.M];
			fvec(arg, fi, obj);
			return fi;
		}

		Vector<double> Model(Vector<double> p, Vector<double> x)
		{
			double[] fi = Evaluate(p);
			double sum = fi.Sum(v => v * v);
			if (sum < bestSum)
			{
				bestSum = sum;
				for (int k = 0; k < free.Count; k++)
				{
					best[free[k]] = p[k];
				}
				rep?.Invoke((double[])best.Clone(), sum, obj);
			}
			return Vector<double>.Build.DenseOfArray(fi);
		}

		// Central differences, one-sided where a bound is nearer than the step.
		Matrix<double> Jacobian(Vector<double> p, Vector<double> x)
		{
			var jac = Matrix<double>.Build.Dense(state.M, free.Count);
			for (int k = 0; k < free.Count; k++)
			{
				int i = free[k];
				double h = state.DiffStep * state.Scale[i];
				var plus = p.Clone();
				var minus = p.Clone();
				plus[k] = Math.Min(p[k] + h, upper[i]);
				minus[k] = Math.Max(p[k] - h, lower[i]);
				double width = plus[k] - minus[k];
				if (width <= 0)
				{
					continue;
				}
				double[] fPlus = Evaluate(plus);
				double[] fMinus = Evaluate(minus);
				for (int j = 0; j < state.M; j++)
				{
					jac[j, k] = (fPlus[j] - fMinus[j]) / width;
				}
			}
			return jac;
		}

		if (free.Count == 0)
		{
			Model(Vector<double>.Build.Dense(0), null);
			state.X = best;
			state.TerminationType = double.IsFinite(bestSum) ? 2 : -8;
			return;
		}

		var observedX = Vector<double>.Build.Dense(state.M, i => i);
		var observedY = Vector<double>.Build.Dense(state.M);
		var objective = ObjectiveFunction.NonlinearModel(Model, Jacobian, observedX, observedY);
		var start = Vector<double>.Build.Dense(free.Count, k => full[free[k]]);
		var scales = Vector<double>.Build.Dense(free.Count, k => state.Scale[free[k]]);
		var minimizer = new LevenbergMarquardtMinimizer(
			stepTolerance: state.EpsX > 0 ? state.EpsX : 1e-15,
			maximumIterations: state.MaxIts > 0 ? state.MaxIts : -1);
		NonlinearMinimizationResult result = bounded
			? minimizer.FindMinimum(objective, start,
				Vector<double>.Build.Dense(free.Count, k => lower[free[k]]),
				Vector<double>.Build.Dense(free.Count, k => upper[free[k]]), scales)
			: minimizer.FindMinimum(objective, start, null, null, scales);

		state.X = best;
		if (!double.IsFinite(bestSum))
		{
			state.TerminationType = -8;
			return;
		}
		switch (result.ReasonForExit)
		{
			case ExitCondition.Converged:
				state.TerminationType = 1;
				break;
			case ExitCondition.RelativeGradient:
			case ExitCondition.AbsoluteGradient:
				state.TerminationType = 4;
				break;
			case ExitCondition.ExceedIterations:
				state.TerminationType = 5;
				break;
			case ExitCondition.InvalidValues:
				state.TerminationType = -8;
				break;
			case ExitCondition.ManuallyStopped:
				state.TerminationType = 8;
				break;
			default:
				state.TerminationType = 2;
				break;
		}
	}

	public static void minlmresults(minlmstate state, out double[] x, out minlmreport rep)
	{
		x = (double[])state.X.Clone();
		rep = new minlmreport { terminationtype = state.TerminationType };
	}
}
