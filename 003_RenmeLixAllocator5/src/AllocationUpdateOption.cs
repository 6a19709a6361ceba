namespace RenmeLix.Allocator5
{
    /// <summary>
    /// The update methods between cycles, as Allocator5Settings.UpdateMethod holds them (the Allocate5 formula
    /// gives them as 0, 1 and 2).
    /// </summary>
    internal static class AllocationUpdateOption
    {
        internal const string noUpdate = "noUpdate";
        internal const string updateRandomizedScore = "updateRandomizedScore";
        internal const string updateDesirabilityScore = "updateDesirabilityScore";
    }
}
