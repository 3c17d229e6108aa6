/*
 * Collects what a calculation produces for a position: lists and single values whose names start
 * with RS, validation messages, and one object for each failure check, grouped by inline comments
 * into tension, shear, combined and splitting checks. IFactoryService.createResults creates
 * instances, ICalculationCalculatedListener.OnCalculated receives one, and IPosition exposes one
 * as Results. IsFailed, IsInputValid and BetaMax are read-only, while PermittedMaxUtilisation can
 * be set. Equals compares two results.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using System.Collections;
    using System.Windows;
    using SellaVia.Data;


    public interface IResults : INotifyPropertyChanged, IDataXMLValues
    {
        /// <summary>
        /// Four separate double lists; the interface does not tie their lengths together, so code
        /// that reads them should not assume equal counts.
        /// </summary>
        List<double> RSNedList { get; set; }
        List<double> RSVedList { get; set; }
        List<double> RSVedxList { get; set; }
        List<double> RSVedyList { get; set; }
        double RSVedBoltMax { get; set; }
        double RSeNx { get; set; }
        double RSeNy { get; set; }
        double RSNedGroup { get; set; }
        double RSNedBoltMax { get; set; }
        double RSEpsilonB { get; set; }

        double RSSigmaB { get; set; }
        double RSCompX { get; set; }

        double RSNedCon { get; set; }

        /// <summary>
        /// RSRTFPt and RSRCFPt are System.Windows Point values, not measurement properties.
        /// </summary>
        Point RSRTFPt { get; set; }

        Point RSRCFPt { get; set; }

        /// <summary>
        /// Settable as a whole, besides being changed through AddMsg and RemoveMsg.
        /// </summary>
        IList<IValidationMessage> MessageList { get; set; }

        void Clear();
        void AddMsg(EValidationMessageType type, EValidationMessageID id, string messageString);
        /// <summary>
        /// Takes the same three arguments as AddMsg: a type, an ID and a text.
        /// </summary>
        void RemoveMsg(EValidationMessageType type, EValidationMessageID id, string messageString);

        /* tensile */
        ISteelTensionFailure VSTF { get; set; }

        /* tensile */
        IPullOutFailure VPOF { get; set; }

        /* tensile */
        IConcreteConeFailure VCCF { get; set; }

        /* tensile */
        ISplittingFailure VSPF { get; set; }

        /* tensile */
        IBlowOutFailure VBOF { get; set; }

        /* shear */
        ISteelShearFailure VSSF { get; set; }

        /* shear */
        IConcreteEdgeFailure VCEF { get; set; }

        /* shear */
        IConcretePrayOutFailure VCPF { get; set; }

        /* combined tesile-shear */
        ICombinedTensionShearSteelFailure VCTSSF { get; set; }

        /* combined tesile-shear */
        ICombinedTensionShearOtherFailure VCTSOF { get; set; }

        /* Splitting */
        IReinforcementInTensionSteelFailure VRTSF { get; set; }

        /* Splitting */
        IReinforcementInTensionAnchorageFailure VRTAF { get; set; }

        /* Splitting */
        IReinforcementInShearSteelFailure VRSSF { get; set; }

        /* Splitting */
        IReinforcementInShearAnchorageFailure VRSAF { get; set; }

        bool IsFailed { get; }

        bool IsInputValid { get; }

        /// <summary>
        /// The maximum utilisation of anchorage
        /// </summary>
        double BetaMax { get; }

        /// <summary>
        /// The permitted maximum utilisation of anchorage 
        /// </summary>
        double PermittedMaxUtilisation { get; set; }

        /// <summary>
        /// Equalizes the two result which compared.
        /// </summary>
        /// <param name="obj">The IResults to be compared.</param>
        /// <returns></returns>
        bool Equals(IResults obj);
    }
}
