// Stand-in for the maker's SellaVia framework (not available): the arguments of a finished
// calculation, with only the member GARSARIX uses.
using System;

namespace SellaVia.Services
{
    /// <summary>Tells whether a finished calculation succeeded.</summary>
    public class CalculationEventArgs : EventArgs
    {
        public bool IsSuccessful { get; set; }
    }
}
