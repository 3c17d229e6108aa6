using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GARSARIX.Contracts
{
    /// <summary>
    /// One calculation engine; IsBusy and IsSuccessful reflect the latest Calculate run.
    /// </summary>
    public interface ICalculationBase : INotifyPropertyChanged
    {
        bool IsBusy { get; }
        bool IsSuccessful { get; }
        void Cancel();
        void Clear();
        void Calculate(IPosition position);
        /// <summary>The key of the anchor type in the steel tables (TYP of TAB_N_Rks) that this core reads.</summary>
        string SteelType(EAnchorType anchorType);
        /// <summary>
        /// Multi design 
        /// </summary>
        /// <param name="availableAnchor"></param>
        /// <param name="suitableAnchors"></param>
        /// <param name="resultsList"></param>
        /// <param name="screwClassList"></param>
        /// <param name="utilizationList"></param>
        void MultiDesign(List<IGarsarixAnchor> availableAnchor, ref List<IGarsarixAnchor> suitableAnchors, ref List<IResults> resultsList, ref List<String> screwClassList, ref List<string> utilizationList);
    }
}
