/*
 * Tests that the calculation command starts a calculation on a position only while that position's
 * input is valid, using the services loaded into the global ApplicationServices. The constructor
 * loads all six service factories before each test, and Dispose destroys them afterwards. The
 * xUnit collection attribute runs every class in the same collection one after another, which
 * keeps tests from sharing or tearing down the global services while another test is using them. A
 * listener attached to the calculation service counts starts, so the test can observe whether
 * Execute did anything.
 */
using System;
using GARSARIX.Calculation;
using GARSARIX.Contracts;
using GARSARIX.Project;
using GARSARIX.Services;
using GARSARIX.Windows.Commands;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The calculation command asks the registered services, as the 3D pane's Calculate button does.
    /// </summary>
    [Collection("ApplicationServices")]
    public class CalculationCommandTests : IDisposable
    {
        public CalculationCommandTests()
        {
            ApplicationServices.Load(new FactoryServiceFactory(), new ViewControllerFactory(), new DataElementServiceFactory(),
                                     new DataBaseServiceFactory(), new PlusServiceFactory(), new CalculationServiceFactory());
        }

        public void Dispose()
        {
            ApplicationServices.Destroy();
        }

        /// <summary>
        /// Counts OnStarted calls on the calculation service, so the test can tell whether Execute
        /// started a calculation.
        /// </summary>
        private class StartedListener : ICalculationStartedListener
        {
            public int Started;

            public void OnStarted(object sender, EventArgs e)
            {
                Started++;
            }
        }

        [Fact]
        public void CalculationStartsOnTheCurrentPositionOnlyWhileItsInputIsValid()
        {
            var command = new CalculationCommand();
            ICalculationService service = ApplicationServices.getService<ICalculationService>();
            var listener = new StartedListener();
            service.attach(listener);
            IPosition position = service.Position;

            // An Error message makes the input invalid, so CanExecute is false and Execute is
            // expected to start nothing; the counter stays 0.
            position.Results.AddMsg(EValidationMessageType.Error, EValidationMessageID.MINTHICK, "too thin");
            Assert.False(command.CanExecute(position));
            command.Execute(position);
            Assert.Equal(0, listener.Started);

            // Removing the message with the same type, ID and text makes the input valid again, so
            // one Execute call gives exactly one start.
            position.Results.RemoveMsg(EValidationMessageType.Error, EValidationMessageID.MINTHICK, "too thin");
            Assert.True(command.CanExecute(position));
            command.Execute(position);
            Assert.Equal(1, listener.Started);
        }
    }
}
