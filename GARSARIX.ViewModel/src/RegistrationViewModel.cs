using GARSARIX.ViewModel.Resources;
using SellaVia.SoftReg;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// Backs the registration page: it shows the program's request code and remaining term, and
    /// activates an answer key through the licence engine. Undo puts back the answer key the page
    /// started with.
    /// </summary>
    public class RegistrationViewModel : ViewModelBase
    {
        private readonly IHDSoftReg softReg = SRFactory.SoftReg("E2A", "REGISTRATION_KEY");
        private readonly string startAnswerKey;

        public RegistrationViewModel()
        {
            softReg.CheckFromSettings();
            startAnswerKey = softReg.Answerkey;
        }

        public string RequestCodeLabel
        {
            get { return RegistrationViewResource.RequestCode; }
        }

        public string RequestCode
        {
            get { return softReg.Requestkey; }
        }

        public string RemainingTermLabel
        {
            get { return RegistrationViewResource.RemainingPeriodOfValidityIn; }
        }

        public int RemainingTerm
        {
            get { return softReg.RemainingTerm; }
        }

        /// <summary>
        /// Gives the licence engine the answer key (capitals, without surrounding blanks) and tells
        /// whether it verifies; a verified key is saved in the licence file.
        /// </summary>
        public bool CheckAnswerKey(string answerKey)
        {
            softReg.Answerkey = answerKey.Trim().ToUpperInvariant();
            if (!softReg.Check())
                return false;
            softReg.Save();
            return true;
        }

        /// <summary>Puts back the answer key the page started with and checks it again.</summary>
        public void Undo()
        {
            softReg.Answerkey = startAnswerKey;
            softReg.Check();
        }
    }
}
