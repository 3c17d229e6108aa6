/*
 * Unit tests for the project model: positions, geometry, loads, results, anchors and common
 * values. Helpers build the objects under test, either as a whole position from the project tree
 * or as standalone parts from a shared factory service. Listen records PropertyChanged events, and
 * AsNode turns an XML string into the node that SetXMLValues reads. The tests check dotted
 * property names in change events, XML round trips, clone independence, validation messages and
 * values derived from geometry, loads and anchor data.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Xml;
using GARSARIX.Contracts;
using GARSARIX.Project;
using SellaVia.Measurement;
using Xunit;

namespace GARSARIX.Tests
{
    public class ProjectTests
    {
        /// <summary>
        /// The returned list is live: it fills as events fire and stays subscribed for the source's
        /// lifetime, so tests attach it before the changes they want to observe.
        /// </summary>
        private static List<PropertyChangedEventArgs> Listen(INotifyPropertyChanged source)
        {
            var events = new List<PropertyChangedEventArgs>();
            source.PropertyChanged += (s, e) => events.Add(e);
            return events;
        }

        /// <summary>
        /// One factory service for the whole class, created when the type is initialised; objects
        /// made from it stand alone and are not part of a position.
        /// </summary>
        private static readonly IFactoryService factory = (IFactoryService)new FactoryServiceFactory().CreateService();

        /// <summary>A new position, made by the project tree as the program makes it.</summary>
        private static IPosition NewPosition()
        {
            return (IPosition)((IDataElementService)new DataElementServiceFactory().CreateService()).Root.CreateElement();
        }

        /// <summary>
        /// Returns the root element, so callers wrap fragments such as GetXMLValues output in an
        /// outer element before passing them to SetXMLValues.
        /// </summary>
        private static XmlNode AsNode(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.DocumentElement;
        }

        // ---- the jobs ----

        [Fact]
        public void ChangingTheLayoutLaysOutTheAnchors()
        {
            IPosition position = NewPosition();
            var events = Listen(position);

            // Anchor_8 is expected to give a 3 by 3 grid at 150 spacing, from (0,0) to (300,300),
            // with (150,150) left out: 8 anchors, 8 holes and 3 columns and rows.
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_8;

            // A 3 by 3 grid, 150 apart, column by column, without its centre.
            Assert.Equal(8, position.Geometry.AnchorPts.Count);
            Assert.DoesNotContain(new Point(150, 150), position.Geometry.AnchorPts);
            Assert.Equal(new Point(300, 300), position.Geometry.AnchorPts.Last());
            Assert.Equal(8, position.Geometry.HolePts.Count);
            Assert.Equal(3, position.Geometry.ACol);
            Assert.Equal(3, position.Geometry.ARow);
            Assert.Contains(events, e => e.PropertyName == "Geometry.AnchorGroupLayoutNr");
        }

        [Fact]
        public void DeepChangeReachesThePositionUnderItsDottedName()
        {
            IPosition position = NewPosition();
            var events = Listen(position);

            // C1 is set through the millimetre indexer; the first event carries old value -1, the
            // unset marker, and the new value 80.
            position.Geometry.C1[Linear.mm] = 80;
            // The event name includes the load case index and ends in FireLoadDuration, not in the
            // path Fireload.Duration.
            position.Loads.Pointloads[1].Fireload.Duration = FireDuration.R90;

            var c1 = Assert.IsType<PropertyChangedEventArgs<double>>(events[0]);
            Assert.Equal("Geometry.C1", c1.PropertyName);
            Assert.Equal(-1, c1.OldValue);
            Assert.Equal(80, c1.NewValue);
            Assert.Equal("Loads.Pointloads[1].FireLoadDuration", events[1].PropertyName);
        }

        [Fact]
        public void PositionReadBackFromItsXmlEqualsTheOriginal()
        {
            IPosition position = NewPosition();
            position.Name = "Pos 1";
            position.Loads.AddDesignLoad();
            position.Loads.Pointloads[2].Nd[Pointload.kN] = 12.5;
            position.Loads.Pointloads[2].Mz[PointMoment.kNm] = 0.75;
            position.Loads.Pointloads[1].Vx[Pointload.kN] = 3;
            position.Loads.Pointloads[1].Fireload.Duration = FireDuration.R120;
            position.Loads.Pointloads[1].Fireload.Multiside = true;
            position.Basement.IsSupplementaryReinforced = true;
            position.SupReT.ReT_Ds = 12;
            position.SupReT.ReT_Fyk = 500;
            position.SupReT.ReT_Count = 4;
            position.SupReS.ReS_Ds = 10;
            position.Stampel.UID = "user";
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_6_2;
            // The characters < and & test that the remark is escaped when written and restored
            // when read.
            position.Common.Remark = "a < b & c";
            position.ScrewStrengthClass = "10.9";

            IPosition read = NewPosition();
            // The name is set directly on the copy; the test does not rely on the XML to carry it.
            read.Name = "Pos 1";
            // GetXMLValues gives the child elements only, so they are wrapped in a Position
            // element to form one root node.
            read.SetXMLValues(AsNode("<Position>" + position.GetXMLValues() + "</Position>"));

            Assert.True(read.Equals(position));
            Assert.Equal(3, read.Loads.Pointloads.Count);
            Assert.Equal(12.5, read.Loads.Pointloads[2].Nd[Pointload.kN]);
            Assert.Equal(FireDuration.R120, read.Loads.Pointloads[1].Fireload.Duration);
            Assert.True(read.Loads.Pointloads[1].Fireload.Multiside);
            Assert.Equal(4, read.SupReT.ReT_Count);
            Assert.Equal(10, read.SupReS.ReS_Ds);
            Assert.Equal(AnchorGroupLayout.Anchor_6_2, read.Geometry.AnchorGroupLayoutNr);
            Assert.Equal("a < b & c", read.Common.Remark);
            Assert.Equal("10.9", read.ScrewStrengthClass);
        }

        [Fact]
        public void CloneIsEqualAndIndependent()
        {
            IPosition position = NewPosition();
            position.Name = "Pos 1";
            position.Geometry.C2[Linear.mm] = 250;
            position.Loads.Pointloads[0].Mx[PointMoment.kNm] = 4;
            position.GarsarixAnchor.Hef = 12.34;

            // The clone is made before listeners are attached, so the event lists see only the
            // later edits.
            IPosition clone = position.Clone();
            var originalEvents = Listen(position);
            var cloneEvents = Listen(clone);

            Assert.True(clone.Equals(position));
            Assert.Equal(12.34, clone.GarsarixAnchor.Hef);
            // Editing the clone's geometry and load must leave the original's 250 and 4 unchanged,
            // so these parts are copied, not shared.
            clone.Geometry.C2[Linear.mm] = 300;
            clone.Loads.Pointloads[0].Mx[PointMoment.kNm] = 5;
            Assert.Equal(250, position.Geometry.C2[Linear.mm]);
            Assert.Equal(4, position.Loads.Pointloads[0].Mx[PointMoment.kNm]);
            Assert.False(clone.Equals(position));
            // The original raises no events for edits to the clone, and the clone reports its two
            // changes in order under dotted names.
            Assert.Empty(originalEvents);
            Assert.Equal(new[] { "Geometry.C2", "Loads.Pointloads[0].Mx" }, cloneEvents.Select(e => e.PropertyName));
        }

        [Fact]
        public void ValidationMessagesAreAddedAndRemovedAndAnErrorMakesTheInputInvalid()
        {
            IPosition position = NewPosition();
            var events = Listen(position);
            IResults results = position.Results;

            // A Warning alone keeps the input valid; only an Error makes it invalid.
            results.AddMsg(EValidationMessageType.Warning, EValidationMessageID.MINCOVER, "cover");
            Assert.True(results.IsInputValid);
            results.AddMsg(EValidationMessageType.Error, EValidationMessageID.MINTHICK, "thickness");
            // Adding the same type, ID and text twice still leaves two messages in total, so the
            // duplicate is not added again.
            results.AddMsg(EValidationMessageType.Error, EValidationMessageID.MINTHICK, "thickness");
            Assert.False(results.IsInputValid);
            Assert.Equal(2, results.MessageList.Count);
            Assert.Equal((int)EValidationMessageID.MINTHICK, results.MessageList[1].ID);

            // Removing the Error makes the input valid again, and the change is reported as
            // Results.MessageList.
            results.RemoveMsg(EValidationMessageType.Error, EValidationMessageID.MINTHICK, "thickness");
            Assert.True(results.IsInputValid);
            Assert.Single(results.MessageList);
            Assert.Equal("Results.MessageList", events.Last().PropertyName);
        }

        // ---- results and failure modes ----

        [Fact]
        public void ClearDropsOnlyTheMessagesOfTheCalculation()
        {
            IResults results = factory.createResults();
            results.AddMsg(EValidationMessageType.Error, EValidationMessageID.NOEQUILIBRIUM, "no equilibrium");
            results.AddMsg(EValidationMessageType.Warning, EValidationMessageID.VRTAF_LBD, "lbd");
            results.AddMsg(EValidationMessageType.Error, EValidationMessageID.MINC1, "c1");
            results.RSNedList = new List<double> { 1, 2 };

            // Clear is expected to drop the equilibrium error and the lbd warning and to empty
            // RSNedList, but to keep the MINC1 input message.
            results.Clear();

            Assert.Equal(new[] { (int)EValidationMessageID.MINC1 }, results.MessageList.Select(m => m.ID));
            Assert.Empty(results.RSNedList);
        }

        [Fact]
        public void BetaMaxTakesOnlyRelevantModesAndAnEdgeFailureWithoutDecisiveCase()
        {
            IResults results = factory.createResults();
            results.VSTF.Relevant = true;
            results.VSTF.Beta = 0.8;
            results.VPOF.Beta = 2.0;
            results.VCPF.Relevant = true;
            results.VCPF.Beta = 1.1;
            results.VCEF.Relevant = true;
            results.VCEF.Beta_Vh = 0.9;

            // BetaMax is the largest beta among the relevant modes: VSTF 0.8, VCPF 1.1 and VCEF's
            // Beta_Vh 0.9 give 1.1; VPOF's 2.0 is ignored because VPOF is not marked relevant. The
            // result at 1.1 is expected to be reported as failed.
            Assert.Equal(1.1, results.BetaMax);
            Assert.True(results.IsFailed);

            // Once VCEF has a decisive case, its Beta for that case (1.5) counts instead of
            // Beta_Vh, so BetaMax becomes 1.5.
            results.VCEF.DecisiveCase = 2;
            results.VCEF.Beta[2] = 1.5;
            Assert.Equal(1.5, results.BetaMax);
        }

        // ---- anchor ----

        [Fact]
        public void AnchorTypeGivesNameTableAndMaterial()
        {
            IGarsarixAnchor anchor = factory.createGarsarixAnchor();
            anchor.AnchorType = EAnchorType.BOLT_1988_A4_80_BOLT_A4;
            anchor.Thread = "M16";
            anchor.Length[Linear.mm] = 125;

            // The name is built from the type text, then thread and length as M16x125; the table
            // name and material also follow from the type.
            Assert.Equal("1988 A4-80 (bolt A4-80) M16x125", anchor.Name);
            Assert.Equal("TAB_1988_A4_80_BOLT_A4", anchor.TabName);
            Assert.Equal("A4", anchor.MatName);

            // With no anchor type, the name and table name are expected to be empty strings.
            anchor.AnchorType = EAnchorType.None;
            Assert.Equal("", anchor.Name);
            Assert.Equal("", anchor.TabName);
        }

        [Fact]
        public void SupplementaryReinforcementAnchorageLengthFollowsTheThreadTable()
        {
            IPosition position = NewPosition();
            position.GarsarixAnchor.Thread = "M16";
            position.GarsarixAnchor.Hef = 100;
            position.Basement.Cnom[Linear.mm] = 25;
            position.SupReT.ReT_Ds = 10;

            // For thread M16, hef 100, cover 25 and ds 10, the test expects dH 22, dR 36 and a
            // returned length of 51.
            double hR = position.SupReTAnchorageLength(out double dH, out double dR);

            Assert.Equal(22, dH);
            Assert.Equal(36, dR);
            Assert.Equal(51, hR);
        }

        // ---- geometry and edges ----

        [Fact]
        public void SwitchingBetweenRelatedLayoutsKeepsTheAnchors()
        {
            IGeometry geometry = NewPosition().Geometry;
            geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_2;
            geometry.AnchorPts = new List<Point> { new Point(0, 0), new Point(0, 200) };

            // Anchor_2 and Anchor_2_1 are related layouts, so the points set by hand are kept
            // rather than being laid out again.
            geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_2_1;

            Assert.Equal(new[] { new Point(0, 0), new Point(0, 200) }, geometry.AnchorPts);
            // One column: the slot turns to Y.
            Assert.Equal(new[] { new Vector(0, 1), new Vector(0, 0) }, geometry.HolePts);

            // Anchor_3 is not related to Anchor_2_1, so its own three points replace the two.
            geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_3;
            Assert.Equal(3, geometry.AnchorPts.Count);
        }

        [Fact]
        public void SingleAnchorClearsThePlateDistancesAndLeavingItRestoresThem()
        {
            IGeometry geometry = NewPosition().Geometry;

            // The single-anchor layout sets R1 to the unset marker -1 and leaves exactly one
            // anchor.
            geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_0;
            Assert.Equal(-1, geometry.R1[Linear.mm]);
            Assert.Single(geometry.AnchorPts);

            // Moving to Anchor_1 restores the plate distances R1 and R2 to 50 mm each.
            geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_1;
            Assert.Equal(50, geometry.R1[Linear.mm]);
            Assert.Equal(50, geometry.R2[Linear.mm]);
        }

        [Fact]
        public void EdgeBitsSelectTheEdgeDistancesAsTheCalculationReadsThem()
        {
            IPosition position = NewPosition();
            position.GarsarixAnchor.Hef = 80;
            position.GarsarixAnchor.Dnom = 12;
            position.Geometry.C1[Linear.mm] = 500;
            position.Geometry.C3[Linear.mm] = 80;

            // Bit 2 is C1 and bit 1 is C3 for the calculation.
            position.Geometry.Edges = 2 | 1;
            // With C1 (500) and C3 (80) both selected, GetMinC takes the smaller value, 80, and
            // the position counts as near an edge.
            Assert.Equal(80, position.Geometry.GetMinC());
            Assert.True(position.IsNearToEdge);

            position.Geometry.Edges = 2;
            // With only C1 selected, the minimum is 500, which is still near an edge for hef 80
            // and dnom 12.
            Assert.Equal(500, position.Geometry.GetMinC());
            Assert.True(position.IsNearToEdge);

            position.Geometry.C1[Linear.mm] = 800;
            // At 800 mm, C1 no longer counts as near; with no edge bits set, GetMinC returns -1.
            Assert.False(position.IsNearToEdge);
            position.Geometry.Edges = 0;
            Assert.Equal(-1, position.Geometry.GetMinC());
        }

        [Fact]
        public void NearToEdgeFireCountsOnlyForAnActiveFireLoad()
        {
            IPosition position = NewPosition();
            position.GarsarixAnchor.Hef = 100;
            position.Geometry.C4[Linear.mm] = 40;

            // C4 at 40 mm is close, but without a fire load the position is not near an edge for
            // fire.
            Assert.False(position.IsNearToEdgeFire);
            position.Loads.Pointloads[0].Type = ELoadType.FIRE;
            // Making load case 0 a fire load turns the check on.
            Assert.True(position.IsNearToEdgeFire);
            // A position read without load cases has no active load.
            position.Loads.SetXMLValues(AsNode("<Position/>"));
            Assert.False(position.IsNearToEdgeFire);
        }

        [Fact]
        public void FillHolesNearAnEdgeDependsOnTheSlotsAgainstTheShear()
        {
            IPosition position = NewPosition();
            position.GarsarixAnchor.Hef = 80;
            position.GarsarixAnchor.Dnom = 12;
            Assert.False(position.IsToFillHoles);

            // Slots in X and the C1 edge near: shear in X needs no filling, shear in Y does.
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_6_4;
            // Edge bit 2 selects C1, here 100 mm, as the near edge.
            position.Geometry.Edges = 2;
            position.Geometry.C1[Linear.mm] = 100;
            position.Loads.ActiveLoad.Vy[Pointload.kN] = 0;
            position.Loads.ActiveLoad.Vx[Pointload.kN] = 5;
            Assert.False(position.IsToFillHoles);
            position.Loads.ActiveLoad.Vy[Pointload.kN] = 5;
            position.Loads.ActiveLoad.Vx[Pointload.kN] = 0;
            Assert.True(position.IsToFillHoles);

            // This layout always needs filled holes near an edge.
            position.Loads.ActiveLoad.Vy[Pointload.kN] = 0;
            position.Loads.ActiveLoad.Vx[Pointload.kN] = 5;
            // Anchor_6_2 is expected to need filled holes even though the shear is in X.
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_6_2;
            Assert.True(position.IsToFillHoles);

            // Without load cases there is no shear that needs the slots filled.
            position.Geometry.AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_6_4;
            // Reading an empty Position element leaves no active load case, so no shear can
            // require filling.
            position.Loads.SetXMLValues(AsNode("<Position/>"));
            Assert.False(position.IsToFillHoles);
        }

        [Fact]
        public void OldFilesWithTheLayoutNumberReadTheLayout()
        {
            IGeometry geometry = NewPosition().Geometry;

            // Older files store a layout number instead of the layout; 5 is expected to read as
            // Anchor_6.
            geometry.SetXMLValues(AsNode("<Position><Geometry><AnchorGroupNr value=\"5\"/></Geometry></Position>"));

            Assert.Equal(AnchorGroupLayout.Anchor_6, geometry.AnchorGroupLayoutNr);
        }

        // ---- loads and common values ----

        [Fact]
        public void LoadIsSavedInKilonewtonsWithFireDataOnlyForFireCases()
        {
            IDesignLoad load = factory.createDesignLoad();
            // 2500 N is written as 2.5, so the XML value is in kilonewtons.
            load.Nd[Pointload.N] = 2500;
            load.Fireload.Duration = FireDuration.R60;

            Assert.Contains("<Nd value=\"2.5\"/>", load.GetXMLValues());
            // The fire duration is set but not written while the load is not a fire case; once the
            // type is FIRE, it is written by its enum name.
            Assert.DoesNotContain("FireLoad", load.GetXMLValues());
            load.Type = ELoadType.FIRE;
            Assert.Contains("<Duration value=\"R60\"/>", load.GetXMLValues());
        }

        [Fact]
        public void ActiveLoadCaseIsTheFirstActiveCaseCountedFromOne()
        {
            // PositionLoads is built directly here, without a position.
            IPositionLoads loads = new PositionLoads();
            loads.Pointloads[0].IsActiv = false;
            // With the first case switched off, no case is active and ActiveLoadCase is -1.
            Assert.Equal(-1, loads.ActiveLoadCase);

            loads.Pointloads[1].IsActiv = true;
            // Activating index 1 makes it case number 2, counted from one, and ActiveLoad returns
            // that same object.
            Assert.Equal(2, loads.ActiveLoadCase);
            Assert.Same(loads.Pointloads[1], loads.ActiveLoad);
        }

        [Fact]
        public void CommonWithoutDesignCodeReadsAsEnAndAnUnknownCodeAsCenTs()
        {
            ICommon common = NewPosition().Common;

            // A Common element without DesignCode reads as EN_1992_4, and the other values such as
            // Count are still read.
            common.SetXMLValues(AsNode("<P><Common><Count value=\"3\"/></Common></P>"));
            Assert.Equal(EDesignCode.EN_1992_4, common.DesignCode);
            Assert.Equal(3, common.Count);

            // An unrecognised design code text reads as CENTS.
            common.SetXMLValues(AsNode("<P><Common><DesignCode value=\"Eurocode\"/></Common></P>"));
            Assert.Equal(EDesignCode.CENTS, common.DesignCode);
        }
    }
}
