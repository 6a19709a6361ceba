namespace Fenberia.Optimizer
{
    /// <summary>
    /// The operator of an optimization constraint. The wizard writes the number into the Simplex
    /// formula and shows "&lt;=", "&gt;=", "=" at index value - 1 of its operator box, so the values
    /// are 1, 2 and 3 in that order.
    /// </summary>
    public enum ecv_ConstraintType
    {
        LessEqual = 1,
        GreaterEqual = 2,
        Equal = 3
    }
}
