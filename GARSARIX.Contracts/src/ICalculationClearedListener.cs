/*
 * Listener called through OnCleared when a calculation is cleared.
 */
namespace GARSARIX.Contracts
{
    using System;

    public interface ICalculationClearedListener : ICalculationServiceListener
    {
        void OnCleared(object sender, EventArgs e);
    }
}
