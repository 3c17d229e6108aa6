using System.ComponentModel;

namespace GARSARIX.Contracts
{
    using SellaVia.Common;

    /// <summary>
    /// Interface IPlusService
    /// </summary>
    public interface IPlusService : IService, INotifyPropertyChanged
    {
        /// <summary>
        /// Sets enabled status
        /// </summary>
        bool Enabled { get; set; }

        /// <summary>
        /// Gets a value indicating whether this instance is unlock.
        /// </summary>
        /// <value><c>true</c> if this instance is unlock; otherwise, <c>false</c>.</value>
        bool IsUnlock { get; }

        /// <summary>
        /// Wills the unlock.
        /// </summary>
        /// <param name="passwort">The passwort.</param>
        /// <returns><c>true</c> if the PLUS function will be unlock with this password, <c>false</c> otherwise.</returns>
        bool WillUnlock(string passwort);

        /// <summary>
        /// Checks the passwort.
        /// </summary>
        /// <param name="passwort">The passwort.</param>
        /// <returns><c>true</c> if passwort is correct, <c>false</c> otherwise.</returns>
        bool CheckPasswort(string passwort);

        /// <summary>
        /// do lock
        /// </summary>
        void DoLock();
    }
}
