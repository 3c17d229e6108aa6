namespace GARSARIX.ViewModel
{
    /// <summary>Signs of the report as they stand in its XAML: markup characters escaped, Greek letters as they are.</summary>
    public static class SymbolCodes
    {
        public const string And = "&amp;";
        public const string LessThan = "&lt;";
        public const string GreaterThan = "&gt;";
        public const string Quote = "&quot;";
        public const string aplha = "α";
        public const string beta = "β";
        public const string gamma = "γ";
        public const string psi = "ψ";
        public const string epsilon = "ε";
        public const string sigma = "σ";
    }
}
