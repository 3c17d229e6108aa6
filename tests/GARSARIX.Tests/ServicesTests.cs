/*
 * Tests the project services as the program's start loads them: the data element service that
 * holds the project tree of positions, and the view controller that follows its selected position.
 * The constructor gives each test a fresh load of the services and its own temporary folder, and
 * Dispose destroys the services and deletes that folder, so no test sees another's project.
 * Positions added through the data service become the selected element; the view controller takes
 * that element as its Model and passes its property changes on to attached views and to its own
 * PropertyChanged listeners.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using GARSARIX.Contracts;
using GARSARIX.Project;
using GARSARIX.Services;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Measurement;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The services are registered as the program's start registers them. They are global, so the
    /// tests that load them run one after another.
    /// </summary>
    [Collection("ApplicationServices")]
    public class ServicesTests : IDisposable
    {
        /// <summary>
        /// The folder name is made unique by a GUID in "N" format (32 hex digits, no hyphens), so
        /// saved project files of different runs never meet.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "GARSARIX.Tests." + Guid.NewGuid().ToString("N"));
        private readonly IDataElementService data;
        private readonly GARSARIX.Contracts.IViewController viewController;

        public ServicesTests()
        {
            Directory.CreateDirectory(folder);
            // Only the factory, view controller and data element services are loaded, with no
            // calculation services, so no test here calculates.
            ApplicationServices.Load(new FactoryServiceFactory(), new ViewControllerFactory(), new DataElementServiceFactory());
            data = ApplicationServices.getService<IDataElementService>();
            viewController = ApplicationServices.getService<GARSARIX.Contracts.IViewController>();
        }

        public void Dispose()
        {
            ApplicationServices.Destroy();
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Relies on Add selecting the new element; the cast assumes the selected element is a
        /// position.
        /// </summary>
        private IPosition AddPosition(string name)
        {
            data.Add(data.Root.CreateElement());
            var position = (IPosition)data.Root.SelectedElement;
            position.Name = name;
            return position;
        }

        /// <summary>
        /// Records the property names it is told, in order, so a test can compare them with what
        /// the controller's own PropertyChanged listeners received.
        /// </summary>
        private class View : IView
        {
            public readonly List<string> Names = new List<string>();

            public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
            {
                Names.Add(e.PropertyName);
            }
        }

        // ---- the jobs ----

        [Fact]
        public void ProjectOfSeveralPositionsIsSavedAndOpenedAgain()
        {
            // The services start with one position, already selected.
            var first = (IPosition)data.Root.SelectedElement;
            first.Name = "Pos 1";
            first.Geometry.C1[Linear.mm] = 120;
            IPosition second = AddPosition("Pos 2");
            // A second design load is added, so Pointloads[1] exists for the fire duration.
            second.Loads.AddDesignLoad();
            second.Loads.Pointloads[1].Fireload.Duration = FireDuration.R90;
            second.SupReS.ReS_Ds = 12;
            string file = Path.Combine(folder, "project.dmu");

            // MainWindowViewModel.SaveFile and LoadFile (WPF, not run here) call Root.Save and Root.Load.
            data.Root.Save(file);
            data.Root.Load(file);

            var positions = data.Root.Elements.Cast<IPosition>().ToList();
            Assert.Equal(2, positions.Count);
            // Equals compares contents, while NotSame below shows that opening built new objects
            // rather than keeping the old ones.
            Assert.True(positions[0].Equals(first));
            Assert.True(positions[1].Equals(second));
            Assert.NotSame(first, positions[0]);
            Assert.Equal(FireDuration.R90, positions[1].Loads.Pointloads[1].Fireload.Duration);
            // After opening, the first position is selected and is the model, and the project
            // counts as unchanged.
            Assert.Same(positions[0], data.Root.SelectedElement);
            Assert.Same(positions[0], viewController.Model);
            Assert.False(data.Root.Changed);
        }

        [Fact]
        public void NewProjectStartsWithOneNewPositionThatTheViewsShow()
        {
            AddPosition("Pos 2");

            // MainWindowViewModel.NewCmd_Executed (WPF, not run here) calls these services.
            data.Root.Clear();
            viewController.Clear();
            data.Add(data.Root.CreateElement());

            var position = (IPosition)data.Root.Elements.Single();
            Assert.Same(position, data.Root.SelectedElement);
            Assert.Same(position, viewController.Model);
        }

        [Fact]
        public void ClosingAnUntouchedProjectAsksNothingAndTellsTheViewsNoModel()
        {
            // LoadSave.SecurityQuestion asks only about a changed project.
            Assert.False(data.Root.Changed);
            var view = new View();
            viewController.Attach(view);

            // MainWindowViewModel.Window_Closing (WPF, not run here) calls ApplicationServices.Destroy.
            ApplicationServices.Destroy();

            // Destroying the services tells the attached view nothing, not even a cleared model.
            Assert.Empty(view.Names);
        }

        [Fact]
        public void SelectedPositionBecomesTheModelAndItsChangesReachTheListeners()
        {
            var first = (IPosition)data.Root.SelectedElement;
            IPosition second = AddPosition("Pos 2");
            var names = new List<string>();
            ((INotifyPropertyChanged)viewController).PropertyChanged += (s, e) => names.Add(e.PropertyName);
            var view = new View();
            viewController.Attach(view);

            // Selecting first gives one "IModel"; the edit on second, which is no longer the
            // model, gives nothing; the edit on first gives "Geometry.C2". Hence exactly those two
            // names.
            data.Root.SelectedElement = (DataElement)first;
            second.Geometry.C2[Linear.mm] = 90;
            first.Geometry.C2[Linear.mm] = 80;

            Assert.Same(first, viewController.Model);
            Assert.Equal(new[] { "IModel", "Geometry.C2" }, names);
            Assert.Equal(names, view.Names);
        }

        // ---- the project tree and the view controller ----

        [Fact]
        public void ReplacingTheSelectedPositionMakesTheReplacementTheModel()
        {
            var first = (IPosition)data.Root.SelectedElement;
            var copy = first.Clone();
            copy.Geometry.C3[Linear.mm] = 75;

            // The copy takes the original's place in the tree, and the controller switches its
            // model to the copy.
            data.ReplaceDataElement((StructureElement)first, (StructureElement)copy);

            Assert.Same(copy, viewController.Model);
            Assert.Same(copy, data.Root.Elements.Single());
            Assert.False(data.Constains((DataElement)first));
            Assert.Same(copy, data.GetCurrentComponentElement((DataElement)copy));
        }

        [Fact]
        public void FileThatCannotBeReadLeavesTheProjectAsItWas()
        {
            string file = Path.Combine(folder, "broken.dmu");
            // The elements are never closed, so reading this file fails.
            File.WriteAllText(file, "<Project><Position>");
            var first = data.Root.SelectedElement;

            Assert.ThrowsAny<Exception>(() => data.Root.Load(file));

            // The failed load keeps the old position in the tree and as the model.
            Assert.Same(first, data.Root.Elements.Single());
            Assert.Same(first, viewController.Model);
        }

        [Fact]
        public void DisabledViewControllerPassesNothingOn()
        {
            var position = (IPosition)viewController.Model;
            var names = new List<string>();
            ((INotifyPropertyChanged)viewController).PropertyChanged += (s, e) => names.Add(e.PropertyName);

            // Once disabled, neither the model's edit nor clearing the model raises
            // PropertyChanged.
            viewController.Enabled = false;
            position.Geometry.C1[Linear.mm] = 70;
            viewController.Model = null;

            Assert.Empty(names);
        }
    }
}
