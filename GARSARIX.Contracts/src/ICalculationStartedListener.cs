/*
 * Listener called through OnStarted when a calculation starts.
 */
namespace GARSARIX.Contracts
{
    using System;

    public interface ICalculationStartedListener : ICalculationServiceListener
    {
        void OnStarted(object sender, EventArgs e);
    }
}
