/*
 * Runs calculations for a position. Listeners of ICalculationServiceListener kinds attach to it,
 * Start, Cancel and Clear control the run, and IsBusy and IsSuccessful report its state.
 * SelectedCalculationCore exposes the ICalculationBase core, which has matching members.
 */
using System.ComponentModel;
using System.Windows;

namespace GARSARIX.Contracts
{
    using SellaVia.Data;
    using SellaVia.Common;
    using GARSARIX.Contracts;

    public interface ICalculationService : IAttachableService<ICalculationServiceListener>, INotifyPropertyChanged
    {

        bool IsSuccessful { get; }

        void Start();

        bool IsBusy { get; }

        void Clear();

        void Cancel();

        void ShowResults();

        IPosition Position { get; }

        ICalculationBase SelectedCalculationCore { get; }

        IApplicationService GetApplicationService { get; }
    }
}
