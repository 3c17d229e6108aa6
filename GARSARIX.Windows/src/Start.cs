using System;
using GARSARIX.Calculation;
using GARSARIX.MergedReport;
using GARSARIX.Project;
using GARSARIX.Services;
using SellaVia.Kernel;

namespace GARSARIX.Windows
{
    /// <summary>
    /// The program's start: the services are created through their factories and registered, then
    /// the program runs.
    /// </summary>
    static class Start
    {
        [STAThread]
        static void Main(string[] args)
        {
            ApplicationServices.Load(new ViewControllerFactory(), new DataElementServiceFactory(), new FactoryServiceFactory(),
                new CalculationServiceFactory(), new DataBaseServiceFactory(), new PlusServiceFactory(), new MergedReportServiceFactory());
            ((IMain)new Program()).Main(args);
        }
    }
}
