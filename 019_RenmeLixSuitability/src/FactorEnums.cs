using System;

namespace RenmeLix.Suitability
{
    /// <summary>
    /// Whether higher or lower values of a factor are the more suitable ones.
    /// </summary>
    internal enum FactorRule
    {
        Higher,
        Lower
    };

    /// <summary>
    /// enumeration used to tag the underlying type of a factor.
    /// </summary>
    internal enum FactorType
    {
        /// <summary>
        /// Undefined is used for a factor whose underlying type is not set.
        /// </summary>
        Undefined = -1,
        Proximity = 0,
        Overlap = 1,
        Grid = 2,
        Attribute = 3
    }
}
