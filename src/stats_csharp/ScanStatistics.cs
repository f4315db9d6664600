using System;
using MathNet.Numerics.Distributions;

namespace stats_csharp
{
public class sig
{

    /// <summary>
    /// Returns N**, the smallest integer such that for n > N**, a star with n events within magnitude
    /// r of a target is more likely to occur at a randomly selected point
    /// than at the target.
    /// This originated in "Detecting Mixtures of Poisson Rates" (2003), and this particular
    /// version of the function comes from
    /// "Sensitive Detection of Spatial Signatures in Patterns of Disease" (2006).
    /// </summary>
    public static double n_double_star(double a, double N_tot, double A_tot, bool toroidal = false)
    {

        // This is our initial guess
        double lambda_a = N_tot * a / A_tot;
        double intercept;
        // The start sits 0.2 above lambda_a because n == lambda_a would divide by zero in both
        // derivative helpers. For N_tot=1000, a=1, A_tot=100, lambda_a=10 and the start is 10.2.
        double n = (lambda_a + 0.2);

        double estimateError = 0.001;
        double error;
        int iters = 0;
        int itersMax = 100;

        // Stops once a step moves n by at most 0.001, or after 100 iterations. In the second case
        // the last iterate is returned even if it has not settled.
        do
        {
            iters += 1;
            intercept = n;
            n = n - mu_derivative_simplified(n, lambda_a, false) / mu_2nd_derivative_simplified(n, lambda_a, false);
            error = Math.Abs(n - intercept);
        } while (!(error <= estimateError || iters >= itersMax));
        return n;

    }

    /// <summary>
    /// This compares the value of a log-likelihood function at two points in order to maximize the log-likelihood
    /// function, and therefore minimize the volume of the space defined by the null hypothesis.
    /// </summary>
    public static double mu_derivative_simplified(double n, double lambda_a, bool toroidal = false)
    {
        // Taking the log requires (n + 0.5) / lambda_a > 0. With lambda_a > 0 that means n > -0.5.
        double ad = Math.Log((n + 0.5) / lambda_a);
        double be = -1.0 / (n - lambda_a);
        return ad + be;
    }

    /// <summary>
    /// This compares the value of a log-likelihood function at two points in order to maximize the log-likelihood
    /// function, and therefore minimize the volume of the space defined by the null hypothesis. This is a
    /// 2nd derivative test.
    /// </summary>
    public static double mu_2nd_derivative_simplified(double n, double lambda_a, bool toroidal = false)
    {
        double ad = 1.0 / Math.Pow((n - lambda_a), 2);
        double be = 1.0 / (n + 0.5);
        return ad + be;
    }

    public static double scanProbability(double n, double a, double N_total, double A_total, bool toroidal = false)
    {
        // This is an implementation of algorithm four from Sensitive detection of spatial signatures
        // in patterns of disease in section 2.4.1. Note that this differs from the proposal.
        // This algorithm avoids the numerical difficulties for which algorithm three was presented,
        // but it cannot be calculated for n less than N-double-star. Since the intent of these
        // methods is to suggest candidates for cases while masking false positives, this is acceptable.

        double b;
        double S;
        double T;
        // The zone is treated as a square of side sqrt(a), and the study area as a square of side
        // sqrt(A_total). For a=4 and A_total=100, b=2 and S=T=10.
        b = Math.Sqrt(a);
        S = Math.Sqrt(A_total);
        T = S;
        double lambda;
        lambda = N_total * a / A_total; // < this is the "background rate", I think
        double alpha;
        // Stays 1.0, meaning not significant, whenever n is at or below N**.
        alpha = 1.0; // < this is just the probability that the specific amount of events
                     // found are in the space defined around some point. It does not include the calculation
                     // of looking at all points in continuous space.
        if (n > n_double_star(a, N_total, A_total, toroidal))
        {
            double alpha1;
            double alpha2;

            // The normal-approximation values at n and n+1 act as a monotonicity check. The exact
            // value is computed only when one more event does not raise the approximate value.
            // Otherwise alpha stays 1.0.
            alpha1 = scanProbability(n, b, b, N_total, S, T, toroidal, true);
            alpha2 = scanProbability(n + 1.0, b, b, N_total, S, T, toroidal, true);
            if (alpha1 >= alpha2)
            {
                alpha = scanProbability(n, b, b, N_total, S, T, toroidal, false);
            }
        }

        return alpha;
    }

    public static double scanProbability(double n, double a, double b, double N_total, double S, double T, bool toroidal = false, bool useNormalApproximation = false)
    {
        // Events per unit area over an S by T study area. lambda * a * b below is the expected
        // count in an a by b window.
        double lambda = N_total / (S * T);
        double el1;
        double el2;
        double alpha;
        el1 = stats_vb.Poisson.continuous.Probability(lambda * a * b, n - 1.0, true, useNormalApproximation);
        el2 = ClusterExpectedTerm(n, a, b, S, lambda, toroidal, useNormalApproximation);
        double g_value = gamma(n, a, b, S, T, lambda, toroidal, useNormalApproximation);
        // The p-value is one minus the product of the Poisson term and the exponential of the
        // cluster and gamma terms.
        alpha = 1.0 - (el1 * Math.Exp(-(el2 + g_value))); // This is continous when "a" changes.
        return alpha;
    }

    public static double ClusterExpectedTerm(double n, double a, double b, double S, double lambda, bool toroidal = false, bool useNormalApproximation = false)
    {
        double Sprime = S;
        if (toroidal == true)
        {
            // Under toroidal wrapping, the horizontal room for the window is reduced by its width
            // a.
            Sprime = S - a;
        }

        double l1; // Probability of (n-1) events within a*b.
        double mu_;
        l1 = stats_vb.Poisson.continuous.Probability(lambda * a * b, n - 1.0, false, useNormalApproximation);

        mu_ = (1.0 - lambda * a * b / n) * lambda * a * Sprime * l1;
        return mu_;
    }

    public static double gamma(double n, double a, double b, double S, double T, double lambda, bool toroidal = false, bool useNormalApproximation = false)
    {

        double mu0;
        double mu1;
        mu1 = ClusterExpectedTerm(n, a, b, S, lambda, toroidal, useNormalApproximation);
        // Evaluated at both n and n-1. Their difference drives the correction, and exp(-mu1)
        // weights it.
        mu0 = ClusterExpectedTerm(n - 1.0, a, b, S, lambda, toroidal, useNormalApproximation);
        double Tprime;
        double gamma_;
        Tprime = T;
        if (toroidal == true)
        {
            // The vertical room is reduced by the window height b, matching the reduction of S by
            // a in ClusterExpectedTerm.
            Tprime = T - b; // For "toroidal points", that would be the width of the study area less the height of the dynaic space.
        }

        gamma_ = (1 - lambda * a * b / n) * lambda * b * Tprime * (mu0 - mu1) * Math.Exp(-mu1);
        return gamma_;
    }

    public static double randomProbability(double p, double r, double P, double R)
    {

        // This is the p-value of a hypothesis where the expected rate within a randomly selected space is
        // calculated, and the observed rate is compared to it.
        // p is the area of a random zone being tested.
        // r is the rate inside the random zone being tested. NOT population.

        double t1;
        double t2;

        // t1 is the rate outside the zone, with the zone's cases removed from the total. For
        // P=100, R=0.1, p=10 and r=0.3, t1 = (10-3)/90 ≈ 0.0778. p equal to P divides by zero
        // here.
        t1 = (P * R - p * r) / (P - p);
        t2 = P - p;

        double test;
        // Two-sample z statistic using the pooled rate R. The result is a one-sided upper-tail
        // p-value, so only an excess inside the zone counts as significant.
        test = (r - t1) / Math.Sqrt(R * (1.0 - R) * (1.0 / p + 1.0 / t2));
        Normal norm;
        double pval;
        norm = new Normal(0, 1);

        pval = 1.0 - norm.CumulativeDistribution(test);
        return pval;

    }

    public static double leastSigRndPop(double P, double R, double r_i, double alpha = 0.05)
    {
        // This implements least_sig_r_pop, following the outline in CDC's program documentation.

        double x_0;

        Normal x;
        x = new Normal(0, 1);

        // One-sided critical z. alpha=0.05 gives about 1.645.
        x_0 = x.InverseCumulativeDistribution(1.0 - alpha);
        double R2;
        // Solves the z-test boundary for zone size. With the 1/p - 1/P variance this gives p = P
        // z²R(1-R) / ((r_i-R)²P + z²R(1-R)). r_i equal to R gives P.
        R2 = P * (x_0 * x_0) * R * (1.0 - R) / ((r_i - R) * (r_i - R) * P + (x_0 * x_0) * R * (1.0 - R));
        return R2;

    }

    public static double leastSigRndRate(double P, double R, double p, double alpha = 0.05)
    {
        double x_0;
        Normal x;
        x = new Normal(0, 1);
        x_0 = x.InverseCumulativeDistribution(1.0 - alpha);
        double R2;
        // The rate at which a zone of size p is just significant. For R=0.1, p=100, P=10000 and
        // z=1.645, this is 0.1 + 1.645*sqrt(0.09*0.0099) ≈ 0.149.
        R2 = R + x_0 * Math.Sqrt(R * (1.0 - R) * (1.0 / p - 1.0 / P));
        return R2;

    }

    public static double leastSigScanRate(double P, double R, double p, double targetAlpha = 0.05, bool toroidal = false, double alphaTolerance = 0.00001)
    {
        // This program uses a modified binary search to find the (locally)
        // most significant scan rate for a given zone size, given target population and disease counts for that zone.
        //      :param: p: Number of people in this zone. Note the difference from r.
        //      :param: R: Total number of observed cases in complete area of interest
        //      :param: P: Total population in area of interest
        //      :param: alpha: The p-something value for the random probability. Defaults to 0.05,
        //   because that is what the CDC uses in their paper. However, it's more traditionally 0.01.   
        //      :output: The second largest value of r_i (rate within selected zone) where the p-value is greater
        //    than the alpha value entered by the user. This corresponds to the Least_Sig_R_i function, I believe.

        //    # The rate should be greater than the number of cases expected, and less than the number of cases put into
        //    # the random function
        double r_base;
        double r_test;


        r_base = R;
        r_test = 1;
        double P_value_test; // Our "throw away" P_value, which is less significant than the previous one.

        //# If this isn't true, then there is no way that setting r to
        //#  P will give us an alpha greater than 0.05, and a binary search
        //# would just go on forever.
        double P_value_base;

        P_value_test = scanProbability(r_test * p, p, R * P, P, toroidal);
        // Doubles r_test until its p-value is at or below targetAlpha, so that the target lies
        // between r_base and r_test.
        while (P_value_test > targetAlpha)
        {
            r_test = r_test * 2;
            P_value_test = scanProbability(r_test * p, p, R * P, P, toroidal);
        }
        P_value_base = scanProbability(r_base * p, p, R * P, P, toroidal);


        if (targetAlpha < P_value_test)
        {
            return -1.0; // End the program and return -1.
        }
        else if (targetAlpha > P_value_base)
        {
            return -1.0; // End the program and return -1.
        }
        else
        {
            double n;
            double n_alpha1;
            double n_alpha2;
            n_alpha1 = 1;
            n_alpha2 = alphaTolerance;
            int iters = 0;
            int itersMax = 100;

            // A negative tolerance is clamped to zero, which then requires both ends to match
            // targetAlpha exactly.
            if (n_alpha2 < 0)
            {
                n_alpha2 = 0;
            }

            // Bisection keeps P_value_test below targetAlpha and P_value_base at or above it. The
            // loop ends when both ends are within alphaTolerance of the target, or after 100
            // halvings, by which the ends have met; a tolerance of zero, or a target inside a jump
            // of the p-value, is never met.
            do
            {
                iters += 1;
            // We find n as the midpoint between r_base and r_test.
                n = (r_base + r_test) / 2.0;

            // The P value of rate n.
                double P_value_n;
                P_value_n = scanProbability(n * p, p, R * P, P, toroidal);

                if (P_value_n < targetAlpha) // The P-value is below the threshold. We just make P_value_test = P_value_n.
                {
                    P_value_test = P_value_n;
                    r_test = n;
                }
                else
                {
                    P_value_base = P_value_n;
                    r_base = n;
                }

                n_alpha1 = Math.Max(Math.Abs(P_value_test - targetAlpha), Math.Abs(P_value_base - targetAlpha));
                
            } while (!(n_alpha1 <= n_alpha2 || iters >= itersMax));

            // This is suggested as the output of the method in the paper.
            return n;
        }
    }



    public static double leastSigScanPop(double P, double R, double r_i, double targetAlpha = 0.05, bool toroidal = false, double alphaTolerance = -1.0)
    {

        // This program uses a modified binary search to find the (locally)
        // most significant population for a given zone size, given target population and disease counts for that zone.
        //      :param: p: Number of people in this zone. Note the difference from r.
        //      :param: R: Total number of observed cases in complete area of interest
        //      :param: P: Total population in area of interest
        //      :param: alpha: The p-something value for the random probability. Defaults to 0.05,
        //   because that is what the CDC uses in their paper. However, it's more traditionally 0.01.   
        //      :output: The second largest value of r_i (rate within selected zone) where the p-value is greater
        //    than the alpha value entered by the user. This corresponds to the Least_Sig_R_i function, I believe.
        // ' The rate should be greater than the number of cases expected, and less than the number of cases put into
        // ' the random function

        if (alphaTolerance <= 0)
        {
            // A tolerance of zero or below defaults to one hundredth of targetAlpha. For 0.05 that
            // is 0.0005.
            alphaTolerance = (targetAlpha / 100.0);
        }

        double Area_base;
        double Area_test;


        double Expected; // This is the value that r_i * p will take on, given our current R_i * P.

        double P_value_n;
        double P_value_test;
        double P_value_base; // This should not change over the iterations.
        double N_alpha1; // Used in our iteration.
        double Diff;

        // The case count is held fixed while the zone size varies.
        double N_constant = R * P; // The observed rate must stay the same.
        Area_test = leastSigRndArea(P, N_constant, r_i, targetAlpha);

    // Find an area whose P value is less than the target alpha.
    // We expect this to be a large area, so we start at the least significant random
    // area.
        double Expected_test = r_i * Area_test;
        P_value_test = scanProbability(Expected_test, Area_test, N_constant, P, toroidal);
        Area_base = 0; // This is just so the compiler won't complain about Area_base not being assigned.
    // The condition is so that the population in the area will be minimized at the end.
        P_value_base = 1.0; // If the alpha goes to lower than 0.5, I'm not sure that the assumptions of this model hold.

        while (P_value_test > targetAlpha && Area_base < P) // The population within this area must be an integer greater than 1.
        {
            P_value_base = P_value_test;
            Area_base = Area_test;
            // This step grows the area toward P logistically and never passes P for 0 < Area_test
            // < P. For P=1000 and Area_test=100, the next value is 190.
            Area_test = Area_test + (P - Area_test) * Area_test / P; // This is so that Area_test is greater than the prior bases. That means that it is more significant than the last test.
            Expected_test = r_i * Area_test;
            P_value_test = scanProbability(Expected_test, Area_test, N_constant, P, toroidal);
        }

        // -1 means the search reached the whole area without the p-value falling to targetAlpha.
        if (Area_base == P)
        {
            return -1.0; // End the program and return -1.
        }
        else
        {
            double N;
            double N_last;
            N_last = 1.0;
            double p_final;
            // The population is set to be greater than 1, so we can put non-significant results into the function.
            if (Math.Abs(P_value_test - targetAlpha) < Math.Abs(P_value_base - targetAlpha))
            {
                p_final = Area_test;
                Diff = Math.Abs(P_value_test - targetAlpha);
            }
            else
            {
                p_final = Area_base;
                Diff = Math.Abs(P_value_base - targetAlpha);
            }

            do
            {
        // We find n as the midpoint between r_base and r_test.
                N = (Area_test + Area_base) / 2.0;
                Expected = r_i * N;

        // The P value of rate n.
                P_value_n = scanProbability(Expected, N, N_constant, P, toroidal);

                double Diff_n;
                Diff_n = Math.Abs(P_value_n - targetAlpha);

                // Each end is replaced only if the midpoint lies on its side of the target and is
                // closer to it, so the ends stay on opposite sides.
                if (P_value_n - targetAlpha > 0 == P_value_base - targetAlpha > 0)
                {
                    if (Math.Abs(P_value_n - targetAlpha) < Math.Abs(P_value_base - targetAlpha))
                    {
                        Area_base = N;
                        P_value_base = P_value_n;
                    }
                }
                else
                {
                    if (Math.Abs(P_value_n - targetAlpha) < Math.Abs(P_value_test - targetAlpha))
                    {
                        Area_test = N;
                        P_value_test = P_value_n;
                    }
                }
        // This is suggested as the output of the method in the paper.

                N_alpha1 = Diff;
                if (Math.Abs(P_value_test - targetAlpha) < Math.Abs(P_value_base - targetAlpha))
                {
                    p_final = Area_test;
                    Diff = Math.Abs(P_value_test - targetAlpha);
                }
                else
                {
                    p_final = Area_base;
                    Diff = Math.Abs(P_value_base - targetAlpha);
                }

                // N_last is the improvement in closeness during this pass. Zero or less means no
                // progress, which ends the loop.
                N_last = N_alpha1 - Diff;

                // This should only hit the noise level of the alpha spec.
            } while (!(Diff <= alphaTolerance || N_last <= 0.0)); // Makes sure N_last was above 0 but then went below 0.
            return p_final;
        }
    }


    /// <summary>
    /// Minimizes the population in an area surrounding a given case given
    /// a population within that area that is computed to be random at the
    /// (1-alpha)% level using Z-test.
    /// </summary>
    /// <param name="A">Total area of interest</param>
    /// <param name="N">Total Population in area of interest</param>
    /// <param name="r">Observed rate</param>
    /// <param name="alpha">Alpha level being tested</param>
    /// <param name="D">Population size multiple</param>
    public static double leastSigRndArea(double A, double N, double r, double alpha = 0.05, double D = 10)
    {
        double a_constant, N_constant, p_constant;
        // Everything is scaled by D before calling leastSigRndPop, and the result is scaled back
        // afterwards. With D=10 and A=50 the call uses 500.
        a_constant = D * A;
        N_constant = N / a_constant;
        p_constant = r / D;
        double randomPop = leastSigRndPop(a_constant, N_constant, p_constant, alpha);
        double returnarea;
        returnarea = randomPop / D;
        return returnarea;
    }

    private static double RationalApproximation(double t)
    {
        // Coefficients of a rational approximation. For t = sqrt(-2 ln q), it returns the
        // upper-tail normal quantile of q.
        double[] c = { 2.515517, 0.802853, 0.010328 };
        double[] d = { 1.432788, 0.189269, 0.001308 };
        return t - ((c[2] * t + c[1]) * t + c[0]) /
                   (((d[2] * t + d[1]) * t + d[0]) * t + 1.0);
    }

    public static double NormalCDFInverse(double p)
    {
        // Both ends are excluded because Math.Log(0) is infinite.
        if (p <= 0.0 || p >= 1.0)
        {
            string message = String.Format("Invalid input argument: {0}.", p);
            throw new ArgumentOutOfRangeException(message);
        }

        // Uses symmetry so that the approximation is only ever given a tail probability of at most
        // 0.5.
        if (p < 0.5)
        {
            // F^-1(p) = - G^-1(p)
            return -RationalApproximation(Math.Sqrt(-2.0 * Math.Log(p)));
        }
        else
        {
            // F^-1(p) = G^-1(1-p)
            return RationalApproximation(Math.Sqrt(-2.0 * Math.Log(1 - p)));
        }
    }

    public static double cumulativeNormalDist(double x)
    {
        double a1;
        double a2;
        double a3;
        double a4;
        double a5;
        double p;
        var sign = 1;
        // The approximation below holds for x ≥ 0. Negative inputs use erf(-x) = -erf(x) through
        // the sign.
        if (x < 0)
            sign = -1;
        // Divided by sqrt(2) so that erf(x) yields the standard normal CDF, computed here as 0.5(1
        // + erf).
        x = Math.Abs(x) / Math.Sqrt(2.0);

        a1 = 0.254829592;
        a2 = -0.284496736;
        a3 = 1.421413741;
        a4 = -1.453152027;
        a5 = 1.061405429;
        p = 0.3275911;

        double t;
        //#Abramowitz and Stegun formula 7.1.26
        t = 1.0 / (1.0 + p * x);
        var y = 1.0 - ((((a5 * t + a4) * t + a3) * t + a2) * t + a1) * t * Math.Exp(-x * x);

        return (0.5 * (1.0 + sign * y));
    }

}
}
