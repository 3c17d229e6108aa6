namespace GARSARIX.ViewModel
{
    /// <summary>
    /// The concrete edges as the bits of Geometry.Edges: X_Pos is the edge of C3, X_Neg of C1,
    /// Y_Pos of C4 and Y_Neg of C2.
    /// </summary>
    public enum EDistance
    {
        X_Pos = 1,
        X_Neg = 2,
        Y_Pos = 4,
        Y_Neg = 8,
    }
}
