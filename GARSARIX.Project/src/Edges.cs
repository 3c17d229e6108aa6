namespace GARSARIX.Project
{
    /// <summary>
    /// Bits of Geometry.Edges, one per concrete edge, as the calculation reads them: C1 is 2, C2 is
    /// 8, C3 is 1 and C4 is 4. Side names the edges by their place on the plan.
    /// </summary>
    static class Side
    {
        public const int Top = 1;
        public const int Bottom = 2;
        public const int Left = 4;
        public const int Right = 8;
    }

    /// <summary>The same edge bits, named by the corner point of each edge distance.</summary>
    static class MainPointEdge
    {
        public const int LD = 1;
        public const int LU = 2;
        public const int RD = 4;
        public const int RU = 8;
    }
}
