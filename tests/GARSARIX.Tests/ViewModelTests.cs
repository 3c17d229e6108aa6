using System;
using System.Collections.Generic;
using GARSARIX.Contracts;
using GARSARIX.Project;
using GARSARIX.Services;
using GARSARIX.ViewModel;
using SellaVia.Measurement;
using Xunit;

namespace GARSARIX.Tests
{
    /// <summary>
    /// The view models of GARSARIX.ViewModel whose work needs no WPF, over the services as the
    /// program's start registers them.
    /// </summary>
    [Collection("ApplicationServices")]
    public class ViewModelTests : IDisposable
    {
        public ViewModelTests()
        {
            ApplicationServices.Load(new FactoryServiceFactory(), new ViewControllerFactory(), new DataElementServiceFactory());
        }

        /// <summary>
        /// The view controller is disabled first, as the program does while it loads: the 3D pane
        /// view model takes no model of null.
        /// </summary>
        public void Dispose()
        {
            ApplicationServices.getService<GARSARIX.Contracts.IViewController>().Enabled = false;
            ApplicationServices.Destroy();
        }

        [Fact]
        public void The3DPaneEditsEdgesThicknessAndLeverThroughTheModel()
        {
            var model = new GraphicPane3DViewModel();
            var told = new List<string>();
            model.PropertyChanged += (sender, e) => told.Add(e.PropertyName);
            ApplicationServices.getService<GARSARIX.Contracts.IViewController>().Refresh();
            IPosition position = model.Position;
            Assert.Contains("IModel", told);

            // A distance typed on an open side switches that edge on in the model, and a cleared
            // one switches it off; switching the edge on again gives it R1 + 50.
            model.C1 = 200;
            Assert.Equal(2, position.Geometry.Edges & 2);
            model.C1 = -5;
            Assert.Equal(-1, position.Geometry.C1[Linear.mm]);
            Assert.Equal(0, model.Edges & 2);
            Assert.Equal(0, position.Geometry.Edges & 2);
            model.Edges |= 2;
            Assert.Equal(2, position.Geometry.Edges & 2);
            Assert.Equal(position.Geometry.R1[Linear.mm] + 50, position.Geometry.C1[Linear.mm]);

            model.BaseThick = 300;
            model.Lever = 25;
            Assert.Equal(300, position.Basement.Thickness[Linear.mm]);
            Assert.Equal(25, position.Geometry.Lever[Linear.mm]);
            Assert.Contains("Thickness", told);
            Assert.Contains("Lever", told);
        }

        [Fact]
        public void TheLoadGridHandsItsRowsBackToTheLoadCasesAndShowsTheColumnsOfTheDesignCode()
        {
            var grid = new InputControlViewModel();
            var told = new List<string>();
            grid.PropertyChanged += (sender, e) => told.Add(e.PropertyName);
            IPosition position = grid.Position;

            // An edited row reaches its load case only when the grid hands the rows back.
            LoadCase row = grid.LoadCases[1];
            row.Nd = 12.5;
            row.Type = ELoadType.FIRE;
            Assert.Equal(0, position.Loads.Pointloads[1].Nd[Pointload.kN]);
            grid.LoadCases = grid.LoadCases;
            Assert.Equal(12.5, position.Loads.Pointloads[1].Nd[Pointload.kN]);
            Assert.Equal(ELoadType.FIRE, position.Loads.Pointloads[1].Type);

            // A load changed elsewhere gives new rows.
            position.Loads.Pointloads[0].Vx[Pointload.kN] = 3;
            Assert.Contains("LoadCases", told);
            Assert.Equal(3, grid.LoadCases[0].Vx);

            // EN 1992-4 chooses the load type of each case, CEN/TS 1992-4 only marks fire cases.
            position.Common.DesignCode = EDesignCode.EN_1992_4;
            Assert.Contains("Common.DesignCode", told);
            Assert.True(grid.IsLoadToadTypeVis);
            Assert.False(grid.IsBurnVis);
            position.Common.DesignCode = EDesignCode.CENTS;
            Assert.False(grid.IsLoadToadTypeVis);
            Assert.True(grid.IsBurnVis);
        }

        [Fact]
        public void TheMessagePaneListsTheMessagesOfThePosition()
        {
            var page = new ClientPageViewModel();
            var told = new List<string>();
            page.PropertyChanged += (sender, e) => told.Add(e.PropertyName);

            page.Position.Results.AddMsg(EValidationMessageType.Error, EValidationMessageID.MINTHICK, "thickness");
            Assert.Contains("Messages", told);
            Assert.Contains(page.Messages, message => message.Message == "thickness");
        }
    }
}
