using System;
using System.Threading.Tasks;
using stats_csharp;
using Xunit;

public class ScanStatisticsTests
{
    [Fact]
    public void randomProbability_excessIsSignificant_noExcessIsNot()
    {
        // 20 cases among 1,000 people against 1% overall: z = 0.0101 / sqrt(0.0099 * 1.0101e-3) = 3.19.
        Assert.InRange(sig.randomProbability(1000, 0.02, 100000, 0.01), 0.0005, 0.001);
        // The zone's rate equals the rate outside it: z = 0.
        Assert.Equal(0.5, sig.randomProbability(1000, 0.01, 100000, 0.01), 9);
    }

    [Fact]
    public void scanProbability_isOneUpToNDoubleStar_andSmallForAStrongExcess()
    {
        // 1,000 events over an area of 100: 10 expected in an area of 1.
        double nStar = sig.n_double_star(1, 1000, 100);
        Assert.True(nStar > 10);
        Assert.Equal(1.0, sig.scanProbability(Math.Floor(nStar), 1, 1000, 100));
        Assert.Equal(1.0, sig.scanProbability(10, 1, 1000, 100));
        Assert.True(sig.scanProbability(40, 1, 1000, 100) < 1e-6);
        Assert.True(sig.scanProbability(20, 1, 1000, 100) < sig.scanProbability(18, 1, 1000, 100));
    }

    [Fact]
    public void scanProbability_atTheExpectedCount_isThePoissonOrNormalUpperTail()
    {
        // n equal to the expected count zeroes both cluster terms, leaving 1 - P(X <= n - 1).
        // Poisson(4): 1 - e^-4 (1 + 4 + 8 + 32/3) = 0.56653.
        Assert.Equal(0.56653, sig.scanProbability(4, 1, 1, 400, 10, 10, false, false), 5);
        // Normal(100, 10): 1 - Phi(-0.1) = 0.539828.
        Assert.Equal(0.539828, sig.scanProbability(100, 1, 1, 10000, 10, 10, false, true), 6);
        // Poisson(1) at n = 2: 1 - (2/e) exp(-(5/e - (25/e) exp(-5/e))) = 0.49577.
        Assert.Equal(0.49577, sig.scanProbability(2, 1, 1, 100, 10, 10, false, false), 4);
    }

    [Fact]
    public void leastSigRndPopAndRate_invertEachOther()
    {
        // 0.1 + 1.64485 * sqrt(0.09 * (1/100 - 1/10000)) = 0.14910
        double r = sig.leastSigRndRate(10000, 0.1, 100);
        Assert.Equal(0.14910, r, 4);
        Assert.Equal(100, sig.leastSigRndPop(10000, 0.1, r), 6);
        // At the overall rate no zone smaller than the whole area is significant.
        Assert.Equal(10000, sig.leastSigRndPop(10000, 0.1, 0.1), 6);
    }

    [Fact]
    public void leastSigRndArea_scalesThePopulationSearch()
    {
        // leastSigRndPop(100000, 0.001, 0.002) = 1e5 * 2.70554 * 0.000999 / (0.1 + 0.0027028) = 2631.7
        Assert.Equal(263.17, sig.leastSigRndArea(10000, 100, 0.02), 1);
    }

    [Fact]
    public void leastSigScanRate_pValueAtTheResultIsNearAlpha()
    {
        double P = 10000, R = 0.01, p = 500;
        double r = sig.leastSigScanRate(P, R, p);
        Assert.True(r > R);
        Assert.Equal(0.05, sig.scanProbability(r * p, p, R * P, P), 3);
        // A tolerance of zero can't be met; the search still ends at the same rate.
        Task<double> exact = Task.Run(() => sig.leastSigScanRate(P, R, p, 0.05, false, 0));
        Assert.True(exact.Wait(30000));
        Assert.Equal(r, exact.Result, 6);
    }

    [Fact]
    public void leastSigScanPop_pValueAtTheResultIsNearAlpha_orMinusOneAtTheWholeArea()
    {
        double P = 10000, R = 0.01, r = 0.02;
        double p = sig.leastSigScanPop(P, R, r);
        Assert.InRange(p, 1, P);
        Assert.InRange(sig.scanProbability(r * p, p, R * P, P), 0.03, 0.07);
        Assert.Equal(-1.0, sig.leastSigScanPop(P, R, R));
    }

    [Fact]
    public void NormalCDFInverse_invertsCumulativeNormalDist_andRefusesZeroAndOne()
    {
        foreach (double p in new[] { 0.025, 0.3, 0.5, 0.9 })
        {
            Assert.Equal(p, sig.cumulativeNormalDist(sig.NormalCDFInverse(p)), 3);
        }
        Assert.Equal(-1.96, sig.NormalCDFInverse(0.025), 2);
        Assert.Throws<ArgumentOutOfRangeException>(() => sig.NormalCDFInverse(0));
        Assert.Throws<ArgumentOutOfRangeException>(() => sig.NormalCDFInverse(1));
    }
}
