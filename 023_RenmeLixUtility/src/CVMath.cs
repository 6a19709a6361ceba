/*
 * Rounds doubles to a number of decimal places, where an exact .5 goes up, or to a count of
 * significant figures. The significant-figure methods scale the value to a magnitude of at most
 * one, round there and scale back, differing only in a half-unit offset that pushes the result
 * down or up.
 */
namespace RenmeLix.Utility
{
    using System;

    public class CVMath
    {
        public static double Round(double val, int decimals)
        {
            double num = 0.0;
            if (decimals < 0)
            {
                switch (decimals)
                {
                    case -4:
                        num = 10000.0;
                        break;

                    case -3:
                        num = 1000.0;
                        break;

                    case -2:
                        num = 100.0;
                        break;

                    case -1:
                        num = 10.0;
                        break;

                    default:
                        num = Math.Pow(10.0, -decimals);
                        break;
                }
                val /= num;
                // An exact 0.5 fraction is nudged so Math.Round, which otherwise rounds halves to
                // even, rounds up: 25 with decimals -1 gives 2.5, then 2.6, then 30 rather than
                // 20.
                if (val - Math.Floor(val) == 0.5)
                {
                    val += 0.1;
                }
                val = Math.Round(val);
                return (val * num);
            }
            switch (decimals)
            {
                case 0:
                    num = 1.0;
                    break;

                case 1:
                    num = 10.0;
                    break;

                case 2:
                    num = 100.0;
                    break;

                case 3:
                    num = 1000.0;
                    break;

                case 4:
                    num = 10000.0;
                    break;

                default:
                    num = Math.Pow(10.0, decimals);
                    break;
            }
            val *= num;
            // Same nudge: 0.125 at two decimals scales to 12.5, becomes 12.6 and returns 0.13.
            if (val - Math.Floor(val) == 0.5)
            {
                val += 0.1;
            }
            return (Math.Round(val) / num);
        }

        public static double RoundDowntoSigFigs(double val, int numSigFigs)
        {
            // For 345, log10 is about 2.54, so num is 1000 and val/num is 0.345; zero gives a
            // factor of 0, replaced by 1 below.
            double num = Math.Pow(10.0, Math.Ceiling(Math.Log10(Math.Abs(val))));
            if (num == 0.0)
            {
                num = 1.0;
            }
            // Half a unit of the last kept digit, 0.005 for two figures, so 0.345 becomes 0.34 and
            // the result 340.
            double num2 = 5.0 / Math.Pow(10.0, numSigFigs + 1);
            return (Math.Round((val / num) - num2, numSigFigs, MidpointRounding.AwayFromZero) * num);
        }

        public static double RoundToSigFigs(double val, int numSigFigs)
        {
            double num = Math.Pow(10.0, Math.Ceiling(Math.Log10(Math.Abs(val))));
            if (num == 0.0)
            {
                num = 1.0;
            }
            return (Math.Round(val / num, numSigFigs, MidpointRounding.AwayFromZero) * num);
        }

        public static double RoundUptoSigFigs(double val, int numSigFigs)
        {
            double num = Math.Pow(10.0, Math.Ceiling(Math.Log10(Math.Abs(val))));
            if (num == 0.0)
            {
                num = 1.0;
            }
            // Adding the half unit instead gives 0.35 and 350.
            double num2 = 5.0 / Math.Pow(10.0, numSigFigs + 1);
            return (Math.Round((val / num) + num2, numSigFigs, MidpointRounding.AwayFromZero) * num);
        }
    }
}
