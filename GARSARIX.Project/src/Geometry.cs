/*
 * Holds the geometry of an anchor group: the linear measurements R1, R2, C1 to C4, APt, CBt and
 * Lever, a grid size ARow × ACol, edge flags, and two lists, one of anchor points and one of
 * per-anchor hole offsets. Every setter raises a change notification with old and new values, and
 * the measurement setters also re-raise changes that come from inside the measurement objects.
 * Assigning AnchorGroupLayoutNr drives the rest of the state: it rebuilds the hole offsets and
 * sets the grid size, and when the switch leaves an anchor family it regenerates the anchor points
 * on a 150 spacing. State is saved and restored in two ways, through binary serialization
 * (GetObjectData and the matching constructor) and through a hand-built XML string that
 * SetXMLValues reads back; Equals compares two geometries by that string.
 */
using GARSARIX.Contracts;
using SellaVia;
using SellaVia.Data;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Xml;

namespace GARSARIX.Project
{
    /// <summary>
    /// Design of experiment library.
    /// Describes geometry of design to build a Experiment Set faster.
    /// </summary>
    /// <remarks>
    /// [rows, cols]
    /// </remarks>
    [Serializable]
    class Geometry : NotifyPropertyChanged, IGeometry, System.Runtime.Serialization.ISerializable
    {
        #region IGeometry implementation

        /// <summary>
        /// Create geometry and fill neccessary information
        /// </summary>
        public Geometry()
        {
            // Init measurement values
            R1 = new MeasurementProperty<Linear>("R1");
            // Each measurement is assigned through its setter rather than its field, so the setter
            // subscribes OnPropertyChanged to it and later changes inside the measurement are
            // re-raised by this geometry.
            R2 = new MeasurementProperty<Linear>("R2");
            C1 = new MeasurementProperty<Linear>("C1");
            C2 = new MeasurementProperty<Linear>("C2");
            C3 = new MeasurementProperty<Linear>("C3");
            C4 = new MeasurementProperty<Linear>("C4");
            APt = new MeasurementProperty<Linear>("APt");
            CBt = new MeasurementProperty<Linear>("CBt");
            // Row and Column data
            ARow = 2;
            // ARow already holds 2 from its field initializer, so the assignment above raises
            // nothing; acol starts at 3, so this assignment raises an ACol change.
            ACol = 2;
            // Left is the only edge flag set by default, so GetMinC at first looks only at C4,
            // which is given 100 mm below.
            Edges = Side.Left;
            // The layout field already holds Anchor_4 from its initializer, so the setter's
            // inequality test fails and it generates nothing. That is why the anchor and hole
            // lists are built by hand just below.
            AnchorGroupLayoutNr = AnchorGroupLayout.Anchor_4;


            // Four anchors on a 2 × 2 grid spaced 150 apart, listed column by column. The layout
            // setter's regeneration loop produces Anchor_4 points in this same order. The capacity
            // is 4 because acol and arow are both 2 at this point.
            anchorPts = new List<Point>(arow * acol);
            anchorPts.Add(new Point(0, 0));
            anchorPts.Add(new Point(0, 150));
            anchorPts.Add(new Point(150, 0));
            anchorPts.Add(new Point(150, 150));

            // One zero offset per anchor. This matches the all-zero pattern that the layout setter
            // writes for Anchor_4, and it gives the hole list the same length as the anchor list.
            holePts = new List<Vector>(arow * acol);
            holePts.Add(new Vector(0, 0));
            holePts.Add(new Vector(0, 0));
            holePts.Add(new Vector(0, 0));
            holePts.Add(new Vector(0, 0));
            // Lever is created after the lists and set to 10 mm. SetXMLValues falls back to 0 when
            // the Lever element is missing, so a loaded geometry can differ from a new one here.
            Lever = new MeasurementProperty<Linear>("Lever");
            Lever[Linear.mm] = 10;
            // Both flags are written to their fields directly, so neither default raises a change
            // notification.
            isStandOff = false;
            isFreeRotate = true;

            // R1 and R2 start at 50 mm, the same value the layout setter restores whenever it
            // finds either of them negative.
            R1[Linear.mm] = 50;
            R2[Linear.mm] = 50;

            // -1 marks a side height as unset. C4, which GetMinC pairs with the Left edge, is the
            // only side given a real value, and Left is the default edge. GetMinC returns these
            // heights as they are, so a selected side left at -1 yields -1.
            C1[Linear.mm] = -1;
            C2[Linear.mm] = -1;
            C3[Linear.mm] = -1;
            C4[Linear.mm] = 100;

            // ImagePath starts as an empty string; XCanvas is not set and stays null.
            ImagePath = "";
        }

        /// <summary>
        /// Rebuilds a geometry from the keys written by GetObjectData, so every key name and type
        /// must match that method. Values go through the public setters, which wires up the
        /// measurement subscriptions. Order matters: the measurements come first because the
        /// AnchorGroupLayoutNr setter reads R1 and R2, and AnchorPts and HolePts come after it so
        /// the stored lists replace whatever that setter generated.
        /// </summary>
        protected Geometry(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            R1 = (IMeasurementProperty<Linear>)info.GetValue("R1", typeof(IMeasurementProperty<Linear>));
            R2 = (IMeasurementProperty<Linear>)info.GetValue("R2", typeof(IMeasurementProperty<Linear>));
            C1 = (IMeasurementProperty<Linear>)info.GetValue("C1", typeof(IMeasurementProperty<Linear>));
            C2 = (IMeasurementProperty<Linear>)info.GetValue("C2", typeof(IMeasurementProperty<Linear>));
            C3 = (IMeasurementProperty<Linear>)info.GetValue("C3", typeof(IMeasurementProperty<Linear>));
            C4 = (IMeasurementProperty<Linear>)info.GetValue("C4", typeof(IMeasurementProperty<Linear>));
            APt = (IMeasurementProperty<Linear>)info.GetValue("APt", typeof(IMeasurementProperty<Linear>));
            CBt = (IMeasurementProperty<Linear>)info.GetValue("CBt", typeof(IMeasurementProperty<Linear>));
            // The stored row and column counts are applied here, but the layout setter below may
            // overwrite them. The AnchorPts setter then recomputes them from the distinct point
            // coordinates, so the stored counts survive only if they agree with the stored points.
            ARow = (int)info.GetValue("ARow", typeof(int));
            ACol = (int)info.GetValue("ACol", typeof(int));
            // Edges is stored as a plain int flag set and read back as one.
            Edges = (int)info.GetValue("Edges", typeof(int));
            // At this point holePts and anchorPts are still null. If the stored layout is not
            // Anchor_4, the setter runs: it skips orientation detection because there is no hole
            // list, creates both lists and fills a 150-spaced grid. If the stored layout is
            // Anchor_4, nothing runs and the lists stay null until the next two lines.
            AnchorGroupLayoutNr = (AnchorGroupLayout)info.GetValue("AnchorGroupLayoutNr", typeof(AnchorGroupLayout));
            // The AnchorPts setter derives acol and arow from the number of distinct X and Y
            // values in the stored points.
            AnchorPts = (IList<Point>)info.GetValue("AnchorPts", typeof(List<Point>));
            // The stored offsets replace the list the layout setter may have built. Their count is
            // whatever was saved.
            HolePts = (IList<Vector>)info.GetValue("HolePts", typeof(List<Vector>));
            Lever = (IMeasurementProperty<Linear>)info.GetValue("Lever", typeof(IMeasurementProperty<Linear>));
            IsStandOff = (bool)info.GetValue("IsStandOff", typeof(bool));
            IsFreeRotate = (bool)info.GetValue("IsFreeRotate", typeof(bool));
            // ImagePath and XCanvas travel only through this binary path; GetXMLValues does not
            // write them.
            ImagePath = info.GetString("ImagePath");
            XCanvas = info.GetString("XCanvas");
        }

        /// <summary>
        /// Holds the current Lever measurement. The Lever setter keeps the change subscription on
        /// whichever object this field points to.
        /// </summary>
        private IMeasurementProperty<Linear> lever = null;
        /// <summary>
        /// Lever to Standoff.
        /// This gets into consideration when reading Ex position.
        /// This can get calibrated and transferred to all Geometries, but still a own parameter for each geometry to guarantee freedom of choice.
        /// </summary>
        public IMeasurementProperty<Linear> Lever
        {
            get { return lever; }
            set
            {
                // The comparison is by reference: assigning the same object does nothing, while a
                // different object with equal values still counts as a change.
                if (value != this.lever)
                {
                    var oldValue = lever;
                    var newValue = value;
                    // The getter still returns the outgoing measurement here, so the forwarding
                    // handler is removed from the old object before the field is overwritten.
                    // Without this step the old object would keep raising events through this
                    // geometry.
                    if (Lever != null)
                        Lever.PropertyChanged -= OnPropertyChanged;
                    lever = newValue;
                    // The getter now returns the new object, which receives the forwarding
                    // handler. A null value simply ends up with no subscription.
                    if (Lever != null)
                        Lever.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged("Lever", oldValue, newValue);
                }
            }
        }

        private bool isFreeRotate = false;
        /// <summary>
        /// Freedom of choice for free rotation
        /// </summary>
        public bool IsFreeRotate
        {
            get { return isFreeRotate; }
            set
            {
                // There is no equality test, so every assignment raises IsFreeRotate, even when
                // the value does not change.
                var oldValue = isFreeRotate;
                var newValue = value;
                isFreeRotate = newValue;
                this.firePropertyChanged<bool>("IsFreeRotate", oldValue, newValue);
            }
        }

        /// <summary>
        /// Changes the flag without any notification, unlike the IsFreeRotate setter. Bound
        /// listeners keep the old value until something makes them read it again.
        /// </summary>
        public void SetIsFreeRotateInternal(bool isFree)
        {
            isFreeRotate = isFree;
        }

        private bool isStandOff = false;
        /// <summary>
        /// Freedom of choice for only standoff (plate rotates only angular)
        /// </summary>
        public bool IsStandOff
        {
            get { return isStandOff; }
            set
            {
                // Like IsFreeRotate, this setter raises a change on every assignment, whether or
                // not the value differs.
                var oldValue = isStandOff;
                var newValue = value;
                isStandOff = newValue;
                this.firePropertyChanged<bool>("IsStandOff", oldValue, newValue);
            }
        }

        /// <summary>
        /// The initializer matches the constructor's choice. This is what makes the constructor's
        /// assignment of Anchor_4 a no-op.
        /// </summary>
        private AnchorGroupLayout anchorGroupLayoutNr = AnchorGroupLayout.Anchor_4;
        /// <summary>
        /// Takes a shape and calulates the anchor points.
        /// If it doesn't bring up a user defined anchor point definition in the calculated way.
        /// </summary>
        public AnchorGroupLayout AnchorGroupLayoutNr
        {
            get { return anchorGroupLayoutNr; }
            set
            {
                // Assigning the current layout again does nothing, so re-setting it never
                // regenerates anchors or resets hole offsets.
                if (value != anchorGroupLayoutNr)
                {
                    //Upgrade Holepts with current data before change
                    var oldValue = anchorGroupLayoutNr;
                    // The old grid size is saved so that a switch within the same anchor family
                    // can put it back after the switch statement below overwrites acol and arow.
                    var oldAcol = acol;
                    var oldArow = arow;
                    // Rotated records which orientation the outgoing layout was in, read back from
                    // its hole offsets: 0 is the default, and 1 to 3 are the variants that the
                    // target cases write. For example, an Anchor_3_1 list (0,1),(0,0),(0,0) has
                    // holePts[0].Y = 1 > 0.1, so Rotated becomes 1. The list (1,0),(0,0),(0,0)
                    // gives 2 through holePts[0].X, and (0,0),(0,0),(0,1) gives 3 through
                    // holePts[2].Y.
                    int Rotated = 0;
                    // Detection reads fixed indexes, up to 7 for the eight-anchor layouts, so the
                    // hole list must still have the length of the outgoing layout. With no list at
                    // all, Rotated stays 0.
                    if (holePts != null)
                    {
                        // For the plain layouts, orientation comes from the grid rather than the
                        // offsets: two anchors in a single column count as Rotated 1.
                        if (oldValue == AnchorGroupLayout.Anchor_2 && oldAcol == 1)
                            Rotated = 1;
                        else if (oldValue == AnchorGroupLayout.Anchor_2_1)
                        {
                            // The entries are tested in order and the first one above 0.1 decides,
                            // so only one orientation is reported. The default (0,0),(1,0) passes
                            // every test and gives 0, while (0,1),(0,0) gives 1.
                            if (Math.Abs(holePts[0].Y) > 0.1)
                                Rotated = 1;
                            else if (Math.Abs(holePts[0].X) > 0.1)
                                Rotated = 2;
                            else if (Math.Abs(holePts[1].Y) > 0.1)
                                Rotated = 3;
                        }
                        else if (oldValue == AnchorGroupLayout.Anchor_3 && oldAcol == 1)
                            Rotated = 1;
                        else if (oldValue == AnchorGroupLayout.Anchor_3_1 || oldValue == AnchorGroupLayout.Anchor_3_2)
                        {
                            // For Anchor_3_2 the default (0,0),(1,0),(1,0) gives 0. Its rotated
                            // lists (0,1),(0,1),(0,0), then (1,0),(1,0),(0,0), then
                            // (0,0),(0,1),(0,1) give 1, 2 and 3 through holePts[0].Y, holePts[0].X
                            // and holePts[2].Y.
                            if (Math.Abs(holePts[0].Y) > 0.1)
                                Rotated = 1;
                            else if (Math.Abs(holePts[0].X) > 0.1)
                                Rotated = 2;
                            else if (Math.Abs(holePts[2].Y) > 0.1)
                                Rotated = 3;
                        }
                        else if (oldValue == AnchorGroupLayout.Anchor_3_2a)
                        {
                            // Only two orientations can be told apart here. The Rotated 2 list
                            // written for Anchor_3_2a below equals its default (1,0),(0,0),(1,0),
                            // and its Rotated 3 list equals its Rotated 1 list.
                            if (Math.Abs(holePts[0].Y) > 0.1)
                                Rotated = 1;
                        }
                        else if (oldValue == AnchorGroupLayout.Anchor_6 && oldAcol == 2)
                            Rotated = 1;
                        else if (oldValue == AnchorGroupLayout.Anchor_6_2 || oldValue == AnchorGroupLayout.Anchor_6_4)
                        {
                            // For Anchor_6_2 and Anchor_6_4 the first entry separates orientations
                            // 1 and 2, and the last entry, index 5, carries the (0,1) mark only in
                            // orientation 3. Both defaults leave index 0 at (0,0) and index 5
                            // without a Y offset, so they give 0.
                            if (Math.Abs(holePts[0].Y) > 0.1)
                                Rotated = 1;
                            else if (Math.Abs(holePts[0].X) > 0.1)
                                Rotated = 2;
                            else if (Math.Abs(holePts[5].Y) > 0.1)
                                Rotated = 3;
                        }
                        else if (oldValue == AnchorGroupLayout.Anchor_6_4a)
                        {
                            // As with Anchor_3_2a, the Anchor_6_4a Rotated 2 list equals its
                            // default and its Rotated 3 list equals its Rotated 1 list, so only 0
                            // and 1 are detected.
                            if (Math.Abs(holePts[0].Y) > 0.1)
                                Rotated = 1;
                        }
                        else if (oldValue == AnchorGroupLayout.Anchor_6_3)
                        {
                            // The Anchor_6_3 default already carries Y offsets at index 0, so
                            // holePts[0].Y cannot mark a rotation. The checks use holePts[0].X and
                            // index 5 instead: (1,0) first means 1, (0,1) last means 2, and (1,0)
                            // last means 3.
                            if (Math.Abs(holePts[0].X) > 0.1)
                                Rotated = 1;
                            else if (Math.Abs(holePts[5].Y) > 0.1)
                                Rotated = 2;
                            else if (Math.Abs(holePts[5].X) > 0.1)
                                Rotated = 3;
                        }
                        else if (oldValue == AnchorGroupLayout.Anchor_8_3 || oldValue == AnchorGroupLayout.Anchor_8_5)
                        {
                            // For Anchor_8_3 and Anchor_8_5, index 0 separates orientations 1 and
                            // 2 and index 7 marks orientation 3. Both defaults have (0,0) first
                            // and (1,0) last, which gives 0.
                            if (Math.Abs(holePts[0].Y) > 0.1)
                                Rotated = 1;
                            else if (Math.Abs(holePts[0].X) > 0.1)
                                Rotated = 2;
                            else if (Math.Abs(holePts[7].Y) > 0.1)
                                Rotated = 3;
                        }
                    }

                    var newValue = value;
                    anchorGroupLayoutNr = newValue;

                    // Generation is the default. A case clears this flag only when the old layout
                    // belongs to the same family, and the existing anchor points are then kept as
                    // the user arranged them.
                    bool freshGenerate = true;

                    //Clear HolePts
                    if (holePts != null)
                        holePts.Clear();
                    else
                        holePts = new List<Vector>();

                    // A negative R1 or R2, such as the -1 written by Anchor_0, goes back to 50 mm
                    // before the new layout is applied, so leaving Anchor_0 restores usable
                    // heights.
                    if (R1[Linear.mm] < 0)
                        R1[Linear.mm] = 50;
                    if (R2[Linear.mm] < 0)
                        R2[Linear.mm] = 50;

                    // Each case sets the grid for a fresh layout and appends that layout's default
                    // offsets, one per anchor, where a nonzero entry is a unit vector along X or
                    // Y. If the old layout shares the family, the case clears freshGenerate and,
                    // for most families, restores the old acol and arow. In the rotating variants
                    // a nonzero Rotated replaces the default offsets with the matching rotated
                    // pattern.
                    switch (anchorGroupLayoutNr)
                    {
                        // This is the only layout that switches R1 and R2 off, writing -1 to both
                        // right after the reset above.
                        case AnchorGroupLayout.Anchor_0:
                            acol = 1;
                            arow = 1;
                            if (holePts != null)
                                holePts.Add(new Vector(0, 0));
                            R1[Linear.mm] = -1;
                            R2[Linear.mm] = -1;
                            break;

                        // A single anchor with no offset; unlike Anchor_0 it keeps the R1 and R2
                        // heights.
                        case AnchorGroupLayout.Anchor_1:
                            acol = 1;
                            arow = 1;
                            if (holePts != null)
                                holePts.Add(new Vector(0, 0));
                            break;

                        // A fresh Anchor_2 is one row of two anchors. Returning from Anchor_2_1
                        // keeps the old anchors and grid, so a vertical pair (1 column, 2 rows)
                        // stays vertical, while its offsets go back to zeros.
                        case AnchorGroupLayout.Anchor_2:
                            acol = 2;
                            arow = 1;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                            }

                            if (oldValue == AnchorGroupLayout.Anchor_2_1)
                            {
                                freshGenerate = false;
                                acol = oldAcol;
                                arow = oldArow;
                            }
                            break;

                        // The default marks the second anchor with (1,0) and lays the pair out as
                        // two columns in one row.
                        case AnchorGroupLayout.Anchor_2_1:
                            {
                                acol = 2;
                                arow = 1;
                                if (holePts != null)
                                {
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(1, 0));
                                }

                                // From Anchor_2 the anchors are kept. If the pair stood vertical
                                // (oldAcol 1), the mark moves to the first anchor as (0,1) and the
                                // 1 × 2 grid is restored. A horizontal pair keeps the default
                                // marks and the 2 × 1 grid set just above.
                                if (oldValue == AnchorGroupLayout.Anchor_2)
                                {
                                    freshGenerate = false;
                                    if (oldAcol == 1 && holePts != null)
                                    {
                                        holePts.Clear();
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        acol = oldAcol;
                                        arow = oldArow;
                                    }
                                }
                            }
                            break;

                        // A fresh Anchor_3 is three anchors in one row, all without offset.
                        case AnchorGroupLayout.Anchor_3:
                            {
                                acol = 3;
                                arow = 1;
                                if (holePts != null)
                                {
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(0, 0));
                                }

                                // From any marked three-anchor layout the anchors and grid are
                                // kept and the marks are dropped, leaving three zero offsets.
                                if (oldValue == AnchorGroupLayout.Anchor_3_1 || oldValue == AnchorGroupLayout.Anchor_3_2 || oldValue == AnchorGroupLayout.Anchor_3_2a)
                                {
                                    freshGenerate = false;
                                    acol = oldAcol;
                                    arow = oldArow;
                                }
                            }
                            break;

                        // The default marks the third anchor with (1,0).
                        case AnchorGroupLayout.Anchor_3_1:
                            {
                                acol = 3;
                                arow = 1;
                                if (holePts != null)
                                {
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(1, 0));
                                }

                                // From another three-anchor layout the anchors are kept, and the
                                // mark follows the detected orientation. For example, an Anchor_3
                                // column (oldAcol 1) gives Rotated 1, which produces
                                // (0,1),(0,0),(0,0) with the 1 × 3 grid restored.
                                if (oldValue == AnchorGroupLayout.Anchor_3 || oldValue == AnchorGroupLayout.Anchor_3_2 || oldValue == AnchorGroupLayout.Anchor_3_2a)
                                {
                                    freshGenerate = false;
                                    if (holePts != null)
                                    {
                                        // When Rotated is 0 the list is not cleared, so the
                                        // default pattern appended above stays in place.
                                        if (Rotated != 0)
                                            holePts.Clear();
                                        if (Rotated == 1)
                                        {
                                            holePts.Add(new Vector(0, 1));
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 0));
                                        }
                                        else if (Rotated == 2)
                                        {
                                            holePts.Add(new Vector(1, 0));
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 0));
                                        }
                                        else if (Rotated == 3)
                                        {
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 1));
                                        }
                                        acol = oldAcol;
                                        arow = oldArow;
                                    }
                                }
                            }
                            break;

                        // The default marks the second and third anchors with (1,0).
                        case AnchorGroupLayout.Anchor_3_2:
                            {
                                acol = 3;
                                arow = 1;
                                if (holePts != null)
                                {
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(1, 0));
                                    holePts.Add(new Vector(1, 0));
                                }

                                // The marks follow the detected orientation. For example, leaving
                                // an Anchor_3_1 in orientation 2, (1,0),(0,0),(0,0), gives
                                // (1,0),(1,0),(0,0) here. Rotated 0 again keeps the default
                                // appended above.
                                if (oldValue == AnchorGroupLayout.Anchor_3 || oldValue == AnchorGroupLayout.Anchor_3_1 || oldValue == AnchorGroupLayout.Anchor_3_2a)
                                {
                                    freshGenerate = false;
                                    if (holePts != null)
                                    {
                                        if (Rotated != 0)
                                            holePts.Clear();
                                        if (Rotated == 1)
                                        {
                                            holePts.Add(new Vector(0, 1));
                                            holePts.Add(new Vector(0, 1));
                                            holePts.Add(new Vector(0, 0));
                                        }
                                        else if (Rotated == 2)
                                        {
                                            holePts.Add(new Vector(1, 0));
                                            holePts.Add(new Vector(1, 0));
                                            holePts.Add(new Vector(0, 0));
                                        }
                                        else if (Rotated == 3)
                                        {
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 1));
                                            holePts.Add(new Vector(0, 1));
                                        }
                                        acol = oldAcol;
                                        arow = oldArow;
                                    }
                                }
                            }
                            break;

                        // The default marks both outer anchors with (1,0) and leaves the middle
                        // one at zero.
                        case AnchorGroupLayout.Anchor_3_2a:
                            {
                                acol = 3;
                                arow = 1;
                                if (holePts != null)
                                {
                                    holePts.Add(new Vector(1, 0));
                                    holePts.Add(new Vector(0, 0));
                                    holePts.Add(new Vector(1, 0));

                                }

                                // The marks follow the detected orientation. Its Rotated 2 list
                                // equals the default and its Rotated 3 list equals its Rotated 1
                                // list, so only a vertical or horizontal choice survives.
                                if (oldValue == AnchorGroupLayout.Anchor_3 || oldValue == AnchorGroupLayout.Anchor_3_1 || oldValue == AnchorGroupLayout.Anchor_3_2)
                                {
                                    freshGenerate = false;
                                    if (holePts != null)
                                    {
                                        if (Rotated != 0)
                                            holePts.Clear();
                                        if (Rotated == 1)
                                        {
                                            holePts.Add(new Vector(0, 1));
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 1));
                                        }
                                        else if (Rotated == 2)
                                        {
                                            holePts.Add(new Vector(1, 0));
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(1, 0));
                                        }
                                        else if (Rotated == 3)
                                        {
                                            holePts.Add(new Vector(0, 1));
                                            holePts.Add(new Vector(0, 0));
                                            holePts.Add(new Vector(0, 1));
                                        }

                                        acol = oldAcol;
                                        arow = oldArow;
                                    }
                                }
                            }
                            break;

                        // Anchor_4 and Anchor_4_2 share a 2 × 2 grid. Switching between them keeps
                        // the anchors, but no orientation is carried over, so each always gets its
                        // own default offsets.
                        case AnchorGroupLayout.Anchor_4:
                            acol = 2;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                            }

                            if (oldValue == AnchorGroupLayout.Anchor_4_2)
                                freshGenerate = false;

                            break;

                        // Marks the last two anchors with (1,0). In the column-by-column order of
                        // a generated grid, these are the two anchors of the second column.
                        case AnchorGroupLayout.Anchor_4_2:
                            acol = 2;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                            }
                            if (oldValue == AnchorGroupLayout.Anchor_4)
                                freshGenerate = false;
                            break;

                        // A fresh Anchor_6 is 3 columns × 2 rows with zero offsets. From any
                        // six-anchor variant the anchors and grid are kept, so a 2 × 3 arrangement
                        // survives.
                        case AnchorGroupLayout.Anchor_6:
                            acol = 3;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                            }

                            if (oldValue == AnchorGroupLayout.Anchor_6_2 || oldValue == AnchorGroupLayout.Anchor_6_3 || oldValue == AnchorGroupLayout.Anchor_6_4 || oldValue == AnchorGroupLayout.Anchor_6_4a)
                            {
                                freshGenerate = false;
                                acol = oldAcol;
                                arow = oldArow;
                            }
                            break;

                        // The default marks the last two anchors with (1,0).
                        case AnchorGroupLayout.Anchor_6_2:
                            acol = 3;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                            }

                            // From another six-anchor layout the anchors and grid are kept and the
                            // marks follow the detected orientation; Rotated 0 keeps the default
                            // pattern.
                            if (oldValue == AnchorGroupLayout.Anchor_6 || oldValue == AnchorGroupLayout.Anchor_6_3 || oldValue == AnchorGroupLayout.Anchor_6_4 || oldValue == AnchorGroupLayout.Anchor_6_4a)
                            {
                                freshGenerate = false;
                                if (holePts != null)
                                {
                                    if (Rotated != 0)
                                        holePts.Clear();
                                    if (Rotated == 1)
                                    {
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 2)
                                    {
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 3)
                                    {
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                    }
                                    acol = oldAcol;
                                    arow = oldArow;
                                }
                            }
                            break;

                        // The default alternates (0,1) and (0,0), unlike the other six-anchor
                        // layouts, which start with zero offsets.
                        case AnchorGroupLayout.Anchor_6_3:
                            acol = 3;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 1));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 1));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 1));
                                holePts.Add(new Vector(0, 0));
                            }

                            // The marks follow the detected orientation. For example, Rotated 1
                            // produces (1,0) on the first three anchors and zero on the last
                            // three.
                            if (oldValue == AnchorGroupLayout.Anchor_6 || oldValue == AnchorGroupLayout.Anchor_6_2 || oldValue == AnchorGroupLayout.Anchor_6_4 || oldValue == AnchorGroupLayout.Anchor_6_4a)
                            {
                                freshGenerate = false;

                                if (holePts != null)
                                {
                                    if (Rotated != 0)
                                        holePts.Clear();
                                    if (Rotated == 1)
                                    {
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 2)
                                    {
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                    }
                                    else if (Rotated == 3)
                                    {
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                    }

                                    acol = oldAcol;
                                    arow = oldArow;
                                }
                            }
                            break;

                        // The default marks the last four anchors with (1,0).
                        case AnchorGroupLayout.Anchor_6_4:
                            acol = 3;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                            }

                            // The marks follow the detected orientation; Rotated 0 keeps the
                            // default pattern.
                            if (oldValue == AnchorGroupLayout.Anchor_6 || oldValue == AnchorGroupLayout.Anchor_6_2 || oldValue == AnchorGroupLayout.Anchor_6_3 || oldValue == AnchorGroupLayout.Anchor_6_4a)
                            {
                                freshGenerate = false;

                                if (holePts != null)
                                {
                                    if (Rotated != 0)
                                        holePts.Clear();
                                    if (Rotated == 1)
                                    {
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 2)
                                    {
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 3)
                                    {
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                    }

                                    acol = oldAcol;
                                    arow = oldArow;
                                }
                            }
                            break;

                        // The default marks the first two and last two anchors with (1,0) and
                        // leaves the middle two at zero.
                        case AnchorGroupLayout.Anchor_6_4a:
                            acol = 3;
                            arow = 2;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                            }
                            // The marks follow the detected orientation; Rotated 0 keeps the
                            // default pattern.
                            if (oldValue == AnchorGroupLayout.Anchor_6 || oldValue == AnchorGroupLayout.Anchor_6_2 || oldValue == AnchorGroupLayout.Anchor_6_4 ||
                                oldValue == AnchorGroupLayout.Anchor_6_3)
                            {
                                freshGenerate = false;
                                if (holePts != null)
                                {
                                    if (Rotated != 0)
                                        holePts.Clear();
                                    if (Rotated == 1)
                                    {
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                    }
                                    else if (Rotated == 2)
                                    {
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                    }
                                    else if (Rotated == 3)
                                    {
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                    }
                                    acol = oldAcol;
                                    arow = oldArow;
                                }
                            }
                            break;

                        // Eight anchors on a 3 × 3 grid with the centre left out by the generation
                        // loop. Coming from Anchor_8_3 or Anchor_8_5 keeps the anchors and resets
                        // the offsets to zero.
                        case AnchorGroupLayout.Anchor_8:
                            acol = 3;
                            arow = 3;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                            }

                            if (oldValue == AnchorGroupLayout.Anchor_8_3 || oldValue == AnchorGroupLayout.Anchor_8_5)
                                freshGenerate = false;
                            break;

                        // The default marks the last three anchors with (1,0). Every eight-anchor
                        // case sets the grid to 3 × 3, so there is no old size to restore.
                        case AnchorGroupLayout.Anchor_8_3:
                            acol = 3;
                            arow = 3;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                            }

                            // From Anchor_8 or Anchor_8_5 the anchors are kept and the marks
                            // follow the detected orientation; Rotated 0 keeps the default
                            // pattern.
                            if (oldValue == AnchorGroupLayout.Anchor_8_5 || oldValue == AnchorGroupLayout.Anchor_8)
                            {
                                freshGenerate = false;

                                if (holePts != null)
                                {
                                    if (Rotated != 0)
                                        holePts.Clear();
                                    if (Rotated == 1)
                                    {
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 2)
                                    {
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 3)
                                    {
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                    }
                                }
                            }
                            break;

                        // The default marks the last five anchors with (1,0).
                        case AnchorGroupLayout.Anchor_8_5:
                            acol = 3;
                            arow = 3;
                            if (holePts != null)
                            {
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(0, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                                holePts.Add(new Vector(1, 0));
                            }

                            // From Anchor_8 or Anchor_8_3 the anchors are kept and the marks
                            // follow the detected orientation; Rotated 0 keeps the default
                            // pattern.
                            if (oldValue == AnchorGroupLayout.Anchor_8 || oldValue == AnchorGroupLayout.Anchor_8_3)
                            {
                                freshGenerate = false;

                                if (holePts != null)
                                {
                                    if (Rotated != 0)
                                        holePts.Clear();
                                    if (Rotated == 1)
                                    {
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 2)
                                    {
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(1, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 0));
                                    }
                                    else if (Rotated == 3)
                                    {
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 0));
                                        holePts.Add(new Vector(0, 1));
                                        holePts.Add(new Vector(0, 1));
                                    }
                                }
                            }

                            break;

                        // Any other layout value leaves the hole list empty and the grid size as
                        // it was, and then falls through to fresh generation.
                        default:
                            break;
                    }

                    // A missing anchor list, as in the deserialization constructor before
                    // AnchorPts is restored, forces generation even within a family.
                    if (anchorPts == null)
                    {
                        anchorPts = new List<Point>();
                        freshGenerate = true;
                    }
                    // Points are generated column by column, 150 apart. For 3 × 2 the order is
                    // (0,0), (0,150), (150,0), (150,150), (300,0), (300,150). The loop reads ACol
                    // and ARow, which return the acol and arow just written. Those fields were set
                    // directly, so no ARow or ACol notification is raised for the new size.
                    if (freshGenerate)
                    {
                        anchorPts.Clear();
                        for (int c = 0; c < ACol; c++)
                        {
                            for (int r = 0; r < ARow; r++)
                            {
                                // On a 3 × 3 grid the centre (150,150) is skipped, leaving eight
                                // points to match the eight offsets of the Anchor_8 layouts.
                                if (ARow == 3 && ACol == 3 && c == 1 && r == 1)
                                {
                                    //Middle anchor is for TriTriRectangle not taken
                                }
                                else
                                    anchorPts.Add(new Point(c * 150, r * 150));
                            }
                        }
                    }

                    // Only the layout change is announced. Listeners must read AnchorPts, HolePts,
                    // ARow and ACol again, because the lists were changed in place and the sizes
                    // were written straight to their fields.
                    this.firePropertyChanged<AnchorGroupLayout>("AnchorGroupLayoutNr", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Anchor positions. Generated lists are ordered column by column, and the layout setter
        /// writes a hole list of the same count.
        /// </summary>
        private IList<Point> anchorPts;
        /// <summary>
        /// Anchor points of set
        /// </summary>
        /// <value>
        /// The anchor pts.
        /// </value>
        public IList<Point> AnchorPts
        {
            get
            {
                return anchorPts;
            }
            set
            {
                // Replacing the list with the same reference does nothing; a list changed in place
                // is not noticed here.
                if (value != this.anchorPts)
                {
                    var oldValue = anchorPts;
                    var newValue = value;
                    anchorPts = newValue;
                    //Retrieve size
                    acol = anchorPts.GroupBy(pt => pt.X).Count();
                    arow = anchorPts.GroupBy(pt => pt.Y).Count();

                    this.firePropertyChanged<IList<Point>>("AnchorPts", oldValue, newValue);
                }
            }
        }

        private IList<Vector> holePts;
        /// <summary>
        /// Offset per position. If it doesn't match the ACol/ARow it will get to Holes are present.
        /// </summary>
        /// <value>
        /// The anchor offset.
        /// </value>
        public IList<Vector> HolePts
        {
            get
            {
                return holePts;
            }
            set
            {
                if (value != this.holePts)
                {
                    var oldValue = holePts;
                    var newValue = value;
                    // Only the reference is replaced. The new list's length is not checked against
                    // the anchor list, yet the layout setter's orientation detection later indexes
                    // into whatever is stored here.
                    holePts = newValue;

                    this.firePropertyChanged<IList<Vector>>("HolePts", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Gets the xmin.
        /// </summary>
        /// <value>
        /// From Anchor Pts it is calculated
        /// </value>
        public double Xmin
        {
            get
            {
                // Finds the smallest nonzero X gap over every pair of anchors, treating pairs
                // within 0.01 as the same column. For (0,0),(0,150),(150,0),(150,150) the gaps are
                // only 0 and 150, so the result is 150. With one anchor, or all anchors in one
                // column, no pair qualifies and double.MaxValue is returned. The work grows with
                // the square of the anchor count.
                double min = double.MaxValue;
                for (int i = 0; i < anchorPts.Count; i++)
                {
                    for (int j = i + 1; j < anchorPts.Count; j++)
                    {
                        // Gaps up to and including 0.01 are skipped here, whereas Ymin skips only
                        // gaps strictly below 0.01.
                        if (Math.Abs(anchorPts[j].X - anchorPts[i].X) <= 0.01)
                            continue;
                        else if (Math.Abs(anchorPts[j].X - anchorPts[i].X) < min)
                            min = Math.Abs(anchorPts[j].X - anchorPts[i].X);
                    }
                }
                return min;
            }
        }

        /// <summary>
        /// Gets the ymin.
        /// </summary>
        /// <value>
        /// From Anchor Pts it is calculated
        /// </value>
        public double Ymin
        {
            get
            {
                // The same pairwise search along Y. For a 3 × 3 ring with rows at 0, 150 and 300
                // it returns 150, and with all anchors in one row it returns double.MaxValue.
                double min = double.MaxValue;
                for (int i = 0; i < anchorPts.Count; i++)
                {
                    for (int j = i + 1; j < anchorPts.Count; j++)
                    {
                        if (Math.Abs(anchorPts[j].Y - anchorPts[i].Y) < 0.01)
                            continue;
                        else if (Math.Abs(anchorPts[j].Y - anchorPts[i].Y) < min)
                            min = Math.Abs(anchorPts[j].Y - anchorPts[i].Y);
                    }
                }
                return min;
            }
        }



        /// <summary>
        /// Backing field for R1. The layout setter reads and writes it in millimetres, and -1 means
        /// switched off.
        /// </summary>
        private IMeasurementProperty<Linear> r1 = null;
        /// <summary>
        /// Height of Vial Contact (Standoff pin)
        /// </summary>
        /// <value>
        /// R1 (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> R1
        {
            // DebuggerStepThrough makes the debugger step over this getter and the other getters
            // marked the same way.
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return r1;
            }
            set
            {
                // The same reference-swap pattern as Lever: remove the forwarding handler from the
                // old measurement through the getter, store the new one, attach the handler to it,
                // then raise R1.
                if (value != this.r1)
                {
                    var oldValue = r1;
                    var newValue = value;
                    if (R1 != null)
                        R1.PropertyChanged -= OnPropertyChanged;
                    r1 = newValue;
                    if (R1 != null)
                        R1.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("R1", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Backing field for R2, which the layout setter treats the same way as R1.
        /// </summary>
        private IMeasurementProperty<Linear> r2 = null;
        /// <summary>
        /// Height of Lid (Plate)
        /// </summary>
        /// <value>
        /// R2 (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> R2
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return r2;
            }
            set
            {
                // Same reference-swap pattern as R1: the handler moves from the old measurement to
                // the new one before R2 is raised.
                if (value != this.r2)
                {
                    var oldValue = r2;
                    var newValue = value;
                    if (R2 != null)
                        R2.PropertyChanged -= OnPropertyChanged;
                    r2 = newValue;
                    if (R2 != null)
                        R2.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("R2", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Backing field for C1. GetMinC pairs C1 with the Bottom edge flag.
        /// </summary>
        private IMeasurementProperty<Linear> c1 = null;
        /// <summary>
        /// Height of Vial C1
        /// </summary>
        /// <value>
        /// C1 (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> C1
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return c1;
            }
            set
            {
                // Same reference-swap pattern; a different object with equal values still raises
                // C1.
                if (value != this.c1)
                {
                    var oldValue = c1;
                    var newValue = value;
                    if (C1 != null)
                        C1.PropertyChanged -= OnPropertyChanged;
                    c1 = newValue;
                    if (C1 != null)
                        C1.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("C1", oldValue, newValue);
                }
            }
        }


        /// <summary>
        /// Backing field for C2. GetMinC pairs C2 with the Right edge flag.
        /// </summary>
        private IMeasurementProperty<Linear> c2 = null;
        /// <summary>
        /// Height of Vial C2
        /// </summary>
        /// <value>
        /// C2 (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> C2
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return c2;
            }
            set
            {
                // Same reference-swap pattern as the other measurement setters.
                if (value != this.c2)
                {
                    var oldValue = c2;
                    var newValue = value;
                    if (C2 != null)
                        C2.PropertyChanged -= OnPropertyChanged;
                    c2 = newValue;
                    if (C2 != null)
                        C2.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("C2", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Backing field for C3. GetMinC pairs C3 with the Top edge flag.
        /// </summary>
        private IMeasurementProperty<Linear> c3 = null;
        /// <summary>
        /// Height of Vial C3
        /// </summary>
        /// <value>
        /// C3 (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> C3
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return c3;
            }
            set
            {
                // Same reference-swap pattern as the other measurement setters.
                if (value != this.c3)
                {
                    var oldValue = c3;
                    var newValue = value;
                    if (C3 != null)
                        C3.PropertyChanged -= OnPropertyChanged;
                    c3 = newValue;
                    if (C3 != null)
                        C3.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("C3", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Backing field for C4. GetMinC pairs C4 with the Left edge flag, and it is the only side
        /// height with a real default.
        /// </summary>
        private IMeasurementProperty<Linear> c4 = null;
        /// <summary>
        /// Height of Vial C4
        /// </summary>
        /// <value>
        /// C4 (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> C4
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return c4;
            }
            set
            {
                // Same reference-swap pattern as the other measurement setters.
                if (value != this.c4)
                {
                    var oldValue = c4;
                    var newValue = value;
                    if (C4 != null)
                        C4.PropertyChanged -= OnPropertyChanged;
                    c4 = newValue;
                    if (C4 != null)
                        C4.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("C4", oldValue, newValue);
                }
            }
        }


        /// <summary>
        /// Backing field for APt. The constructor gives it no value, and SetXMLValues falls back to
        /// 0 for it.
        /// </summary>
        private IMeasurementProperty<Linear> apt = null;
        /// <summary>
        /// Offset in X direction of A anchor
        /// </summary>
        /// <value>
        /// APt (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> APt
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return apt;
            }
            set
            {
                // Same reference-swap pattern as the other measurement setters.
                if (value != this.apt)
                {
                    var oldValue = apt;
                    var newValue = value;
                    if (APt != null)
                        APt.PropertyChanged -= OnPropertyChanged;
                    apt = newValue;
                    if (APt != null)
                        APt.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("APt", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Backing field for CBt. The constructor gives it no value, and SetXMLValues falls back to
        /// 0 for it.
        /// </summary>
        private IMeasurementProperty<Linear> cbt = null;
        /// <summary>
        /// Offset in Y direction of C anchor
        /// </summary>
        /// <value>
        /// CBt (Linear property)
        /// </value>
        public IMeasurementProperty<Linear> CBt
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return cbt;
            }
            set
            {
                // Same reference-swap pattern as the other measurement setters.
                if (value != this.cbt)
                {
                    var oldValue = cbt;
                    var newValue = value;
                    if (CBt != null)
                        CBt.PropertyChanged -= OnPropertyChanged;
                    cbt = newValue;
                    if (CBt != null)
                        CBt.PropertyChanged += OnPropertyChanged;
                    this.firePropertyChanged<IMeasurementProperty<Linear>>("CBt", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// The field starts at 2 while acol starts at 3, and the constructor sets both to 2. The
        /// layout setter, the AnchorPts setter and SetXMLValues all write the field directly,
        /// bypassing the setter below.
        /// </summary>
        private int arow = 2;
        /// <summary>
        /// ARow part of [ARow, ACol]
        /// </summary>
        /// <value>
        /// ARow property
        /// </value>
        public int ARow
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return arow;
            }
            set
            {
                // Changing ARow alone neither regenerates the anchor points nor resizes the hole
                // list; only the layout setter does that.
                if (value != this.arow)
                {
                    var oldValue = arow;
                    var newValue = value;
                    arow = newValue;
                    this.firePropertyChanged<int>("ARow", oldValue, newValue);
                }
            }
        }

        private int acol = 3;
        /// <summary>
        /// ACol part of [ARow, ACol]
        /// </summary>
        /// <value>
        /// ACol property
        /// </value>
        public int ACol
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return acol;
            }
            set
            {
                // As with ARow, the setter only stores and announces the value; the anchor and
                // hole lists are left untouched.
                if (value != this.acol)
                {
                    var oldValue = acol;
                    var newValue = value;
                    acol = newValue;
                    this.firePropertyChanged<int>("ACol", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// A set of Side flags combined with OR. GetMinC tests it for Bottom, Right, Top and Left.
        /// </summary>
        private int edges = 0;
        /// <summary>
        /// Side the material gets entered
        /// </summary>
        /// <value>
        /// Sides flag
        /// </value>
        public int Edges
        {
            [System.Diagnostics.DebuggerStepThrough]
            get
            {
                return edges;
            }
            set
            {
                if (value != this.edges)
                {
                    var oldValue = edges;
                    var newValue = value;
                    edges = newValue;
                    this.firePropertyChanged<int>("Edges", oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Gets the minimum c.
        /// </summary>
        public double GetMinC()
        {
            // Takes the smallest height among the sides whose flag is set in Edges, starting from
            // double.MaxValue: Bottom uses C1, Right C2, Top C3 and Left C4. For example, Edges =
            // Left | Top with C3 = 40 and C4 = 100 gives 40.
            bool isLeft;
            bool isRight;
            bool isTop;
            // Each flag counts only when all of its bits are set in Edges.
            isLeft = ((Edges & (short)Side.Left) == (short)Side.Left);
            isRight = ((Edges & (short)Side.Right) == (short)Side.Right);
            isTop = ((Edges & (short)Side.Top) == (short)Side.Top);

            double minCh = ((Edges & (short)Side.Bottom) == (short)Side.Bottom ? C1[Linear.mm] : double.MaxValue);
            minCh = (isRight ? Math.Min(C2[Linear.mm], minCh) : minCh);
            minCh = (isTop ? Math.Min(C3[Linear.mm], minCh) : minCh);
            minCh = (isLeft ? Math.Min(C4[Linear.mm], minCh) : minCh);
            // With no flag set, the start value survives and -1 is returned. That is the same
            // value as an unset height, so a caller sees -1 both when no edge is chosen and when
            // the lowest chosen height is -1.
            if (minCh < double.MaxValue)
                return minCh;
            return -1;
        }

        /// <summary>
        /// Backing field for XCanvas. It takes part only in binary serialization, not in the XML
        /// string or in Equals.
        /// </summary>
        private string m_xcanvas;
        public string XCanvas
        {
            get
            {
                return m_xcanvas;
            }
            set
            {
                // The string != operator compares contents, so assigning an equal string raises
                // nothing.
                if (value != m_xcanvas)
                {
                    var oldValue = m_xcanvas;
                    m_xcanvas = value;
                    this.firePropertyChanged("XCanvas", oldValue, value);
                }
            }
        }
        
        /// <summary>
        /// Backing field for ImagePath. Like XCanvas, it is saved only by GetObjectData.
        /// </summary>
        private string m_imagepaths;
        public string ImagePath
        {
            get
            {
                return m_imagepaths;
            }
            set
            {
                if (value != m_imagepaths)
                {
                    var oldValue = m_imagepaths;
                    m_imagepaths = value;
                    this.firePropertyChanged("ImagePath", oldValue, value);
                }
            }
        }

        public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            // SetType records the runtime type, so a subclass is rebuilt as itself through its own
            // constructor that takes SerializationInfo and StreamingContext.
            info.SetType(GetType());
            // These key names are the contract with the protected constructor. The measurement
            // objects are stored whole, so their own types must be serializable as well.
            info.AddValue("R1", R1);
            info.AddValue("R2", R2);
            info.AddValue("C1", C1);
            info.AddValue("C2", C2);
            info.AddValue("C3", C3);
            info.AddValue("C4", C4);
            info.AddValue("APt", APt);
            info.AddValue("CBt", CBt);
            info.AddValue("ARow", ARow);
            info.AddValue("ACol", ACol);
            info.AddValue("Edges", Edges);
            info.AddValue("AnchorGroupLayoutNr", AnchorGroupLayoutNr);
            // The lists are stored as they are, and the constructor reads them back as List<Point>
            // and List<Vector>.
            info.AddValue("AnchorPts", AnchorPts);
            info.AddValue("HolePts", HolePts);
            info.AddValue("Lever", Lever);
            info.AddValue("IsStandOff", IsStandOff);
            info.AddValue("IsFreeRotate", IsFreeRotate);
            info.AddValue("ImagePath", ImagePath);
            info.AddValue("XCanvas", XCanvas);
            
        }
        
        public string GetXMLValues()
        {
            // Builds the Geometry element by concatenation, reading the fields directly, so r1 to
            // cbt and lever must be non-null. Lengths are written in millimetres with the format
            // 0.##, which keeps at most two decimals: 12.3456 becomes 12.35 and 50 becomes 50.
            var s = new System.Text.StringBuilder();
            s.Append("<Geometry>");
            s.Append(SellaVia.XML.ValueString("R1", r1[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("R2", r2[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("C1", c1[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("C2", c2[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("C3", c3[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("C4", c4[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("APt", apt[Linear.mm].ToString("0.##")));
            s.Append(SellaVia.XML.ValueString("CBt", cbt[Linear.mm].ToString("0.##")));
            // The grid size is written as stored, not recomputed from the anchor points.
            s.Append(SellaVia.XML.ValueString("ARow", arow.ToString()));
            s.Append(SellaVia.XML.ValueString("ACol", acol.ToString()));
            s.Append(SellaVia.XML.ValueString("Edges", edges.ToString()));
            // The layout is written by its enum name. The older numeric AnchorGroupNr element is
            // never written, only read.
            s.Append(SellaVia.XML.ValueString("AnchorGroupLayoutNr", anchorGroupLayoutNr.ToString()));

            // Each anchor becomes a Point element with X and Y children, the shape SetXMLValues
            // expects for every child of AnchorPts.
            s.Append("<AnchorPts>");
            for (int i = 0; i < anchorPts.Count; i++)
            {
                s.Append("<Point>");
                s.Append(SellaVia.XML.ValueString("X", anchorPts[i].X.ToString("0.##")));
                s.Append(SellaVia.XML.ValueString("Y", anchorPts[i].Y.ToString("0.##")));
                s.Append("</Point>");
            }
            s.Append("</AnchorPts>");

            // Offsets are written in list order, so their pairing with the anchors above depends
            // on both lists keeping the same order.
            s.Append("<HolePts>");
            for (int i = 0; i < holePts.Count; i++)
            {
                s.Append("<Vector>");
                s.Append(SellaVia.XML.ValueString("X", holePts[i].X.ToString("0.##")));
                s.Append(SellaVia.XML.ValueString("Y", holePts[i].Y.ToString("0.##")));
                s.Append("</Vector>");
            }
            s.Append("</HolePts>");

            s.Append(SellaVia.XML.ValueString("Lever", lever[Linear.mm].ToString("0.##")));
            // bool.ToString writes True or False.
            s.Append(SellaVia.XML.ValueString("IsStandOff", isStandOff.ToString()));
            s.Append(SellaVia.XML.ValueString("IsFreeRotate", isFreeRotate.ToString()));
            s.Append("</Geometry>");
            return s.ToString();
        }
        
        public void SetXMLValues(XmlNode xmlNode)
        {
            // Expects the node that contains the Geometry element, not that element itself, and
            // returns silently when either node is missing.
            if (xmlNode == null)
                return;
            xmlNode = xmlNode.SelectSingleNode("Geometry");
            if (xmlNode == null)
                return;

            // Values are written into the existing measurement objects and into plain fields, so
            // the layout setter's regeneration never runs here. R1 and R2 fall back to 30 mm,
            // while the constructor uses 50. C1 to C4 fall back to -1 (unset), and APt and CBt
            // fall back to 0.
            r1[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("R1"), "value", 30);
            r2[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("R2"), "value", 30);
            c1[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("C1"), "value", -1);
            c2[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("C2"), "value", -1);
            c3[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("C3"), "value", -1);
            c4[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("C4"), "value", -1);
            apt[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("APt"), "value", 0);
            cbt[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("CBt"), "value", 0);

            // The grid size comes straight from the file and is not checked against the anchor
            // points read below. None of these field writes raises a notification.
            arow = SellaVia.XML.GetAttributes<int>(xmlNode.SelectSingleNode("ARow"), "value", 2);
            acol = SellaVia.XML.GetAttributes<int>(xmlNode.SelectSingleNode("ACol"), "value", 2);
            edges = SellaVia.XML.GetAttributes<int>(xmlNode.SelectSingleNode("Edges"), "value", 0);

            //Backwards compatibility
            int anchorGroupNr = SellaVia.XML.GetAttributes<int>(xmlNode.SelectSingleNode("AnchorGroupNr"), "value", 4);
            // Older files stored a plain number in AnchorGroupNr. It is mapped to a layout and
            // used only as the fallback when AnchorGroupLayoutNr is absent. For example,
            // AnchorGroupNr 5 with no AnchorGroupLayoutNr gives Anchor_6, while an unknown number
            // or a missing element gives Anchor_4.
            AnchorGroupLayout anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_4;
            switch (anchorGroupNr)
            {
                case 0:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_0;
                    break;
                case 1:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_1;
                    break;
                case 2:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_2;
                    break;
                case 3:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_3;
                    break;
                case 4:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_4;
                    break;
                case 5:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_6;
                    break;
                case 6:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_8;
                    break;
                default:
                    anchorGroupLayoutNrOld = AnchorGroupLayout.Anchor_4;
                    break;
            }
            // Assigned to the field, so the anchor and hole lists are not regenerated here; they
            // are read from the file below.
            anchorGroupLayoutNr = SellaVia.XML.ParseEnum<AnchorGroupLayout>(xmlNode.SelectSingleNode("AnchorGroupLayoutNr"), "value", anchorGroupLayoutNrOld);

            var anchorPtsNode = xmlNode.SelectSingleNode("AnchorPts");
            if (anchorPtsNode != null)
            {
                // The list is cleared in place, so the list object from construction must already
                // exist. Every child node of AnchorPts becomes one point, with 0 for a missing X
                // or Y.
                anchorPts.Clear();
                for (int i = 0; i < anchorPtsNode.ChildNodes.Count; i++)
                {
                    Point pt = new Point();
                    pt.X = SellaVia.XML.GetAttributes<double>(anchorPtsNode.ChildNodes[i].SelectSingleNode("X"), "value", 0);
                    pt.Y = SellaVia.XML.GetAttributes<double>(anchorPtsNode.ChildNodes[i].SelectSingleNode("Y"), "value", 0);
                    anchorPts.Add(pt);
                }
                
            }
            // Holes must be read after the anchors. When the file has no HolePts element, one zero
            // offset is created per loaded anchor, which keeps the two lists the same length.
            var holePtsNode = xmlNode.SelectSingleNode("HolePts");

            if (holePtsNode != null)
            {
                // Every child of HolePts becomes one offset, and its count is not compared with
                // the anchor count.
                holePts.Clear();
                for (int i = 0; i < holePtsNode.ChildNodes.Count; i++)
                {
                    Vector pt = new Vector();
                    pt.X = SellaVia.XML.GetAttributes<double>(holePtsNode.ChildNodes[i].SelectSingleNode("X"), "value", 0);
                    pt.Y = SellaVia.XML.GetAttributes<double>(holePtsNode.ChildNodes[i].SelectSingleNode("Y"), "value", 0);
                    holePts.Add(pt);
                }
            }
            else
            {
                //Generate HoleOffsets
                holePts.Clear();
                for (int i = 0; i < anchorPts.Count; i++)
                    holePts.Add(new Vector(0, 0));
            }

            // Lever falls back to 0, IsStandOff to false and IsFreeRotate to true. ImagePath and
            // XCanvas are not in the XML and keep their current values.
            lever[Linear.mm] = SellaVia.XML.GetAttributes<double>(xmlNode.SelectSingleNode("Lever"), "value", 0);
            isStandOff = SellaVia.XML.GetAttributes<bool>(xmlNode.SelectSingleNode("IsStandOff"), "value", false);
            isFreeRotate = SellaVia.XML.GetAttributes<bool>(xmlNode.SelectSingleNode("IsFreeRotate"), "value", true);
        }

        public bool Equals(IGeometry obj)
        {
            // A null argument returns false before any XML is built.
            if (ReferenceEquals(obj, null))
                return false;

            // Two geometries count as equal when their XML strings match. Lengths that agree to
            // two decimals therefore compare equal, and ImagePath and XCanvas are ignored.
            return string.Equals(GetXMLValues(), obj.GetXMLValues());
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // This is the handler each measurement setter attaches. It re-raises the inner event
            // under the measurement's own property name, not under the name of the Geometry
            // property that holds the measurement.
            firePropertyChanged(e.PropertyName, e);
        }
        #endregion
    }
}
