using System.ComponentModel;
using GARSARIX.Contracts;
using SellaVia.SoftReg;

namespace GARSARIX.Calculation
{
    /// <summary>
    /// The Plus version, a purchase of its own. It holds no password: a password is an answer key
    /// that the licence engine checks for the Plus program. Only an unlocked Plus version can be
    /// enabled.
    /// </summary>
    internal class PlusService : IPlusService
    {
        /// <summary>The program id of the Plus version, apart from the program's own (E2A).</summary>
        private const string PlusProgramID = "E2B";

        private bool enabled;
        private bool isUnlock;

        public event PropertyChangedEventHandler PropertyChanged;

        public string Name
        {
            get { return GetType().FullName; }
        }

        public bool Enabled
        {
            get { return enabled; }
            set
            {
                bool newValue = value && isUnlock;
                if (newValue != enabled)
                {
                    enabled = newValue;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Enabled"));
                }
            }
        }

        public bool IsUnlock
        {
            get { return isUnlock; }
        }

        /// <summary>Asks the licence engine whether the password is an answer key of the Plus version.</summary>
        public bool CheckPasswort(string passwort)
        {
            IHDSoftReg softReg = SRFactory.SoftReg(PlusProgramID, string.Empty);
            softReg.Answerkey = passwort;
            return softReg.Check();
        }

        /// <summary>Unlocks the Plus version when the licence engine accepts the password.</summary>
        public bool WillUnlock(string passwort)
        {
            if (!isUnlock && CheckPasswort(passwort))
            {
                isUnlock = true;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsUnlock"));
            }
            return isUnlock;
        }

        public void DoLock()
        {
            Enabled = false;
            if (isUnlock)
            {
                isUnlock = false;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsUnlock"));
            }
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }
    }
}
