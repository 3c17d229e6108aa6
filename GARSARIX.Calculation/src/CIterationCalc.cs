/*
 * Designs an anchor plate under an axial force and bending about one or both axes, using nested
 * iterative searches on one shared cross-section model, m_pCS. Initialize must run first. It
 * copies loads and geometry into m_pCS, builds the plate rectangle from the anchor bounding box,
 * sorts the bending case into nBiegemoment and places plate vertices and bolts rotated by the load
 * angle. MainCalculation then chooses uniform compression, an equal share of tension per bolt, or
 * CalculateEquilibriumM. That method searches a concrete strain and a rotation angle, and calls
 * CalculateEquilibriumN at every trial strain to balance the axial force.
 * GetResultsOfAnchorReactions afterwards copies bolt forces, concrete values and resultant points
 * into an IResults object.
 */
namespace GARSARIX.Calculation
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Windows;
    using GARSARIX.Calculation.Resources;
    using GARSARIX.Contracts;
    using SellaVia.Measurement;

    /// <summary>Klasse zur Bemessung der Ankerplatte mit exzentrischen Drehmomenten</summary>
    internal class CIterationCalc
    {
        #region Attributes

        /// <summary>
        /// ClearResults resets this to E_NO_ERROR and MainCalculation sets E_NO_EXTERN_FORCES when
        /// there is no load. It is passed by reference to MomentsByConcrete and
        /// NormalForcesinConcrete, which can write to it.
        /// </summary>
        private CALCULATION_ERRORS_ENUM m_nErrorCode;
        /// <summary>
        /// Cross-section model created in the constructor. It holds loads, material values, plate
        /// vertices, bolts, the trial angle m_alpha0 and all intermediate and final results, so the
        /// methods here exchange data through it rather than through return values.
        /// </summary>
        private CCrossSectionCalc2 m_pCS;
        /// <summary>
        /// Bounding box of the anchor points, built in Initialize; it is only used to derive
        /// PlateRC.
        /// </summary>
        private Rect anchorRC = default;
        /// <summary>
        /// Plate outline: anchorRC widened by R1 on the left and right and by R2 on the top and
        /// bottom. It is passed to AddVertex every time the trial angle changes, so every rotated
        /// plate comes from this one rectangle.
        /// </summary>
        private Rect PlateRC = default;
        /// <summary>
        /// Copy of the anchor coordinates made in Initialize. The searches in CalculateEquilibriumM
        /// rebuild every bolt from these points whenever the angle changes, and the rebuilt bolts
        /// follow this list's order.
        /// </summary>
        private List<Point> AnchorPts;
        private IDataBaseService dataBaseService = null;
        /// <summary>
        /// Bending case set by Initialize from the overturning moments: -1 means no load at all, 0
        /// means only the x component is non-zero, 1 means only the y component is non-zero, and 2
        /// means both. MainCalculation uses -1 to select the pure axial cases, and
        /// CalculateEquilibriumM picks its angle-update branch from 0, 1 or 2. Until Initialize
        /// runs it holds 1.
        /// </summary>
        private int nBiegemoment = 1; //Gibt an, ob Biegemoment um x- oder y- Achse wirkt

        /// <summary>Gewählter Ankerdurchmesser</summary>
        private double mDAbs = 84;
        #endregion

        #region Constructor

        /// <summary>
        /// Starts with an empty cross-section model. Initialize has to be called before
        /// MainCalculation, because the calculation methods read loads and geometry from m_pCS.
        /// </summary>
        public CIterationCalc(IDataBaseService ds)
        {
            this.m_pCS = new CCrossSectionCalc2();
            this.dataBaseService = ds;
        }

        #endregion

        #region Methods

        /// <summary>Berechnet die Platte, welche druckbeansprucht ist</summary>
        private void CalculateCompressionForceOnly()
        {
            // With the whole plate in compression, one uniform strain is used: N / (width · height
            // · Ec). For example, N = -300000 on a 200 × 300 plate with Ec = 30000 gives -300000 /
            // (60000 · 30000) ≈ -1.67e-4. MainCalculation calls this only for N ≤ 0, so the strain
            // is never positive.
            m_pCS.ConcreteStrain = m_pCS.DesignNormalForce / (m_pCS.PlateWidth * m_pCS.PlateHeight * m_pCS.ConcreteModulus);
            // No bolt carries load under pure compression, so the strain and force of each bolt
            // are set to zero.
            for (int i = 0; i < m_pCS.m_arrBolts.Count; i++)
            {
                m_pCS.m_arrBolts[i].BoltStrain = 0;
                m_pCS.m_arrBolts[i].BoltForce = 0;
            }

            // The concrete resultant equals the full design force and acts at the plate centre,
            // taken as the midpoint of plate vertices 0 and 2.
            m_pCS.m_Ncres = m_pCS.DesignNormalForce;
            m_pCS.ResultantCompressionPoint.X = (m_pCS.platePts[0].X + m_pCS.platePts[2].X) / 2;
            m_pCS.ResultantCompressionPoint.Y = (m_pCS.platePts[0].Y + m_pCS.platePts[2].Y) / 2;
        }

        /// <summary>Berechnet Randspannungen bei vorhandener Biegung</summary>
        private void CalculateEquilibriumM()
        {
            // index serves as the bolt loop counter in the final blocks and as the step direction
            // (+1 or -1) of the angle-stepping searches.
            int index;
            // m1 and m2 bound the concrete strain being searched; m1 starts at
            // ConcreteUltimateStrain and m2 at 0. n1 and n2 are the moment residuals at the two
            // trial strains, dnlGr1 and dnlGr2 are the matching neutral axis depths, and dnr is
            // the bracket width at which the search stops.
            double dnr = 0, m2 = 0, m1 = 0, dnlGr1 = 0, dnlGr2 = 0;
            double n2 = 0, n1 = 0, eps = 0, conc = 0, bolt = 0;
            // epsCo and epsCn are the trial strains at 10 % and 90 % of the way from m2 to m1.
            // After the searches they decide which state is restored at the end.
            double Mo = 0, Mu = 0, epsCo = 0, epsCn = 0, forceSum = 0;
            bool toleranceSuccess3 = false, toleranceSuccess1 = false,
            toleranceSuccess2 = false;

            double momentX = m_pCS.MomentX;
            double momentY = m_pCS.MomentY;

            // alpha0Minus and alpha0Plus bound the trial angle m_alpha0. Both start at the current
            // angle and are reshaped by the branch that matches nBiegemoment.
            double alpha0Plus = m_pCS.m_alpha0;
            double alpha0Minus = m_pCS.m_alpha0;
            double aGR = 0;
            double bGR = 0;
            double eC1 = 0, eC2 = 0, eC3 = 0, eC4 = 0;
            // Offsets of the anchor group's centre of gravity from its midpoint, with y negated.
            // The axial force times these lever arms is added to the external moments, as in
            // Initialize. For example, Mx = 1e6, N = 1000 and cg.Y − mid.Y = 10 give negativeYcord
            // = -10 and overturningResX = 1e6 + 10000 = 1.01e6.
            double xCordGR = m_pCS.cgAnchorGr.X - m_pCS.midAnchorGr.X;
            double negativeYcord = -(m_pCS.cgAnchorGr.Y - m_pCS.midAnchorGr.Y);
            double overturningResX = momentX - m_pCS.DesignNormalForce * negativeYcord;
            double overturningResY = momentY + m_pCS.DesignNormalForce * xCordGR;

            double tan_alpha = overturningResX != 0 ? (Math.Abs(overturningResY / overturningResX)) :
            overturningResY > 0 ? Math.PI / 2 : 3 * Math.PI / 2;
            double tan_alpha2 = tan_alpha;
            /* tan(beta): von x-Achse bis a*/
            double tan_beta = Math.Atan(overturningResY / overturningResX);

            // Math.Atan returns values in (-π/2, π/2); these shifts move the angle into [0, 2π)
            // according to the quadrant. Y = 1 with X = -1 gives -π/4 + π = 3π/4. Y = -1 with X =
            // 1 gives -π/4 + 2π = 7π/4. Both negative gives π/4 + π = 5π/4.
            if (overturningResY > 0 && overturningResX < 0)
                tan_beta += Math.PI;

            else if (overturningResY < 0 && overturningResX > 0)
                tan_beta += 2 * Math.PI;

            else if (overturningResY < 0 && overturningResX < 0)
                tan_beta += Math.PI;

            /* TanTheta: Angriffspunct*/
            double tanTheta = momentX != 0 ? Math.Atan(momentY / momentX) :
                momentY > 0 ? Math.PI / 2 : 3 * Math.PI / 2;

            // The same quadrant mapping, applied to the direction of the external moments alone.
            // The combined-bending branch compares this tanTheta with beta, the direction of the
            // computed internal moments.
            if (momentY > 0 && momentX < 0)
                tanTheta += Math.PI;

            else if (momentY < 0 && momentX > 0)
                tanTheta += 2 * Math.PI;

            else if (momentY <= 0 && momentX < 0)
                tanTheta += Math.PI;
            else if (momentY == 0 && momentX < 0)
                tanTheta = Math.PI;
            else if (momentY == 0 && momentX > 0)
            {
                // With only Mx positive, 0 and 2π name the same direction. The sign of
                // overturningResY chooses between them, and that choice decides whether tanTheta
                // counts as larger or smaller than beta further down.
                if (overturningResY > 0)
                    tanTheta = 0;
                else
                    tanTheta = 2 * Math.PI;
            }
            else if (momentY > 0 && momentX == 0)
                tanTheta = Math.PI / 2;
            else if (momentY < 0 && momentX == 0)
                tanTheta = 3 * Math.PI / 2;

            // Direction of the computed internal moment vector. It is set in the combined-bending
            // branch each time the components miss the external ones.
            double beta = 0;
            /* find tan(alpha) <-> alpha */
            eps = 10;
            // Initial strain bracket runs from ConcreteUltimateStrain to 0. With the -0.1 that
            // Initialize sets, the first trial strains are epsCo = -0.01 and epsCn = -0.09.
            m1 = m_pCS.ConcreteUltimateStrain;
            m2 = 0;
            // The strain bracket counts as collapsed once its width is 1e-25 or less.
            dnr = 1e-25;
            epsCo = 0;
            epsCn = 0;
            index = 1;
            // Scales the tolerances. A residual is accepted at eps · factor / 10 (10 with eps =
            // 10), the moment components must agree within eps · factor (100), and a collapsed
            // bracket is judged with eps · factor / 1000 (0.1).
            int iterationToleranceFactor = 10;
            double alphpPre = m_pCS.m_alpha0;
            //find the alpha angle in the case of M;
            m_pCS.m_bEquilibriumM = false;
            toleranceSuccess3 = false;
            // Stays true until the combined-bending branch has built its first angle bracket;
            // after that, that branch bisects instead.
            bool equilibriumPlus = true;
            int iterations = 0;

            // Each pass evaluates two trial strains between m2 and m1. It either narrows that
            // bracket or, once the moment magnitude fits, compares the x and y components and
            // moves to a new angle if they differ.
            do
            {
                // The cap of 10000 passes applies per angle, because the counter is reset to 0
                // each time a new angle is set.
                iterations++;
                /* for avoid infinity loop*/
                if (iterations > 10000)
                    break;
                /* Init variables*/
                /* number of acting vector*/
                dnlGr1 = 0;
                dnlGr2 = 0;
                /* assine equilibrium normal variable*/
                toleranceSuccess1 = false;
                toleranceSuccess2 = false;
                /* the unbalance values*/
                n1 = 0;
                n2 = 0;
                /* moments inside concrete */
                Mu = 0;
                bolt = 0;
                Mo = 0;
                conc = 0;
                eC1 = 0;
                eC2 = 0;
                eC3 = 0;
                eC4 = 0;
                // Lower trial point, 10 % of the way from m2 towards m1. Its state is evaluated
                // first and then overwritten in m_pCS by the upper trial point.
                epsCo = m2 + 0.1 * (m1 - m2);
                m_pCS.ConcreteStrain = epsCo;

                // Finds the neutral axis depth that balances the axial force for this fixed
                // concrete strain. MomentsByConcrete and MomentsByBolts must run after it, because
                // they read the depth and strains it leaves in m_pCS.
                CalculateEquilibriumN(false, 0, 0);
                dnlGr1 = m_pCS.NeutralAxisDepth;
                /* Check if equilibrium of normal force has been found*/
                toleranceSuccess1 = m_pCS.m_bEquilibriumN;
                var diff = m_pCS.m_Ncres + m_pCS.m_Nsres - m_pCS.DesignNormalForce;
                /* Moments of the concrete compression zone */
                conc = m_pCS.MomentsByConcrete(ref m_nErrorCode);
                /* Moments of the bolts */
                bolt = m_pCS.MomentsByBolts();
                // Internal moment components about x and y, summed from the steel and concrete
                // parts just stored by the two moment calls. n2 compares their vector length with
                // |DesignMoment|, so a positive n2 means the internal moment is larger than the
                // design moment.
                eC1 = m_pCS.SteelMomentX + m_pCS.ConcreteMomentX;
                eC2 = m_pCS.m_Msresy + m_pCS.m_Mcresy;
                /* Tolerances values for the lower strain */
                n2 = Math.Sqrt(Math.Pow(eC1, 2) + Math.Pow(eC2, 2))
                    - Math.Abs(m_pCS.DesignMoment);
                // Upper trial point at 90 % of the bracket; the same three steps produce eC3, eC4
                // and the residual n1.
                epsCn = m2 + 0.9 * (m1 - m2);
                m_pCS.ConcreteStrain = epsCn;
                CalculateEquilibriumN(false, 0, 0);
                dnlGr2 = m_pCS.NeutralAxisDepth;
                /* Check if equilibrium of normal force has been found*/
                toleranceSuccess2 = m_pCS.m_bEquilibriumN;
                diff = m_pCS.m_Ncres + m_pCS.m_Nsres - m_pCS.DesignNormalForce;
                /* Moments of the concrete compression zone */
                Mo = m_pCS.MomentsByConcrete(ref m_nErrorCode);
                /* Moments of the bolts */
                Mu = m_pCS.MomentsByBolts();

                eC3 = m_pCS.SteelMomentX + m_pCS.ConcreteMomentX;
                eC4 = m_pCS.m_Msresy + m_pCS.m_Mcresy;
                n1 = Math.Sqrt(Math.Pow(eC3, 2) + Math.Pow(eC4, 2))
                    - Math.Abs(m_pCS.DesignMoment);

                /* Suche beendet, wenn die Summe der Biegemomente
                 * mit dem Außenmoment übereinstimmt oder das
                 * Intervall kleiner als dnr ist*/
                if (Math.Abs(n1) <= eps * iterationToleranceFactor / 10 ||
                    Math.Abs(n2) <= eps * iterationToleranceFactor / 10 ||
                    Math.Abs(m1 - m2) <= dnr)
                {
                    // The pass is accepted when either residual is within eps · factor / 10 or the
                    // strain bracket has collapsed; the flag can still be withdrawn below.
                    toleranceSuccess3 = true;
                    m_pCS.m_bEquilibriumM = true;

                    // A collapsed bracket where axial balance was found but both residuals exceed
                    // eps · factor / 1000 means no strain in it fits. The continue jumps to the
                    // while test, which sees toleranceSuccess3 true, so the loop ends with
                    // m_bEquilibriumM false.
                    if (Math.Abs(m1 - m2) <= dnr &&
                        (toleranceSuccess1 || toleranceSuccess2) &&
                        Math.Abs(n1) > eps * iterationToleranceFactor / 1000 &&
                        Math.Abs(n2) > eps * iterationToleranceFactor / 1000)
                    {
                        /* the interval dont contain solution
                         * exit from no loops
                         */
                        m_pCS.m_bEquilibriumM = false;
                        continue;
                    }

                    /* Vergleich des Ergebnisse */
                    if (Math.Abs(n1) < Math.Abs(n2))
                    {
                        // The trial point with the smaller residual supplies the moment
                        // components. With equal residuals, aGR and bGR keep the values of an
                        // earlier pass, which are 0 on the first.
                        aGR = eC3;
                        bGR = eC4;
                    }
                    else if (Math.Abs(n2) < Math.Abs(n1))
                    {
                        aGR = eC1;
                        bGR = eC2;
                    }

                    // Matching magnitude is not enough: each component must match MomentX and
                    // MomentY within eps · factor. Otherwise the strain bracket is reset and the
                    // angle changed.
                    if (Math.Abs((aGR - m_pCS.MomentX)) > eps * iterationToleranceFactor ||
                        Math.Abs((bGR - m_pCS.MomentY)) > eps * iterationToleranceFactor)
                    {
                        // A new angle needs a fresh strain search over the full initial bracket.
                        m1 = m_pCS.ConcreteUltimateStrain;
                        m2 = 0;
                        toleranceSuccess3 = false;
                        int caseN = m_pCS.caseNr;
                        /*if we need one turn, because of the signs of tan_alpha
                         * if all momente are different to 0
                         * if calculated momentes different to external momentes
                         */
                        if (nBiegemoment == 1 && Math.Abs(aGR) > eps)
                        {
                            // Bending about y only, solved by bisection of the angle. While
                            // m_alpha0 equals exactly π/2 or 3π/2, a quarter-turn bracket next to
                            // it is set; otherwise the current angle replaces one bound, chosen by
                            // the sign of aGR. Example: m_alpha0 = π/2 with aGR > 0 and momentY >
                            // 0 gives bounds π and π/2 and a new angle of 3π/4. A further positive
                            // aGR keeps π and moves the other bound to 3π/4, giving 7π/8.
                            if (aGR > 0)
                            {
                                if (momentY > 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == Math.PI / 2) ? 1 * Math.PI :
                                        (alpha0Minus);
                                    alpha0Plus = (m_pCS.m_alpha0 == Math.PI / 2) ? Math.PI / 2 :
                                    (m_pCS.m_alpha0);
                                }
                                else if (momentY < 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                        (3 * Math.PI / 2) : (m_pCS.m_alpha0);
                                    alpha0Plus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ? Math.PI
                                        : (alpha0Plus);
                                }
                            }
                            else
                            {
                                // A negative aGR moves the angle the other way: from π/2 with
                                // momentY > 0, the bounds become π/2 and 0, giving π/4.
                                if (momentY > 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == Math.PI / 2) ? Math.PI / 2 :
                                        (m_pCS.m_alpha0);
                                    alpha0Plus = (m_pCS.m_alpha0 == Math.PI / 2) ? 0 : (alpha0Plus);
                                }
                                else if (momentY < 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                        (2 * Math.PI) : (alpha0Minus);
                                    alpha0Plus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                        (3 * Math.PI / 2) : (m_pCS.m_alpha0);
                                }
                            }
                            // The new angle is the midpoint of the updated bounds.
                            m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                            m_pCS.m_bEquilibriumM = false;
                        }
                        else if (nBiegemoment == 0 && Math.Abs(bGR) > eps)
                        {
                            // Bending about x only, solved by the same bisection, driven by the
                            // sign of bGR with 0 and π as the starting directions. From m_alpha0 =
                            // 0 with bGR < 0 and momentX ≥ 0, the bounds become π/2 and 0, so the
                            // next angle is π/4.
                            if (bGR < 0)
                            {
                                if (momentX < 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == Math.PI) ? (Math.PI) :
                                        (m_pCS.m_alpha0);
                                    alpha0Plus = (m_pCS.m_alpha0 == Math.PI) ? (Math.PI / 2) :
                                        (alpha0Plus);
                                }
                                else
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == 0) ? (Math.PI / 2) :
                                        (alpha0Minus);
                                    alpha0Plus = (m_pCS.m_alpha0 == 0) ? (0) : (m_pCS.m_alpha0);
                                }
                            }
                            else if (momentX < 0)
                            {
                                // Here bGR ≥ 0. From π the bounds become 3π/2 and π, giving 5π/4.
                                // From 0 with momentX ≥ 0 they become 2π and 3π/2, giving 7π/4.
                                alpha0Minus = (m_pCS.m_alpha0 == Math.PI) ? (1.5 * Math.PI) :
                                    (alpha0Minus);
                                alpha0Plus = (m_pCS.m_alpha0 == Math.PI) ? (Math.PI) :
                                    (m_pCS.m_alpha0);
                            }
                            else
                            {
                                alpha0Minus = (m_pCS.m_alpha0 == 0) ? (2 * Math.PI) :
                                    (m_pCS.m_alpha0);
                                alpha0Plus = (m_pCS.m_alpha0 == 0) ? (1.5 * Math.PI) :
                                    (alpha0Plus);
                            }
                            m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                            m_pCS.m_bEquilibriumM = false;
                        }
                        else if (nBiegemoment == 2 && (Math.Abs(aGR - m_pCS.MomentX) > eps *
                            iterationToleranceFactor ||
                            Math.Abs(bGR - m_pCS.MomentY) > eps * iterationToleranceFactor))
                        {
                            //neuer beta-Winkel
                            beta = Math.Atan(bGR / aGR);
                            // beta is the direction of the computed internal moment, mapped into
                            // [0, 2π) in the same way as tanTheta.
                            if (bGR > 0 && aGR < 0)
                                beta += Math.PI;
                            else if (bGR < 0 && aGR > 0)
                                beta += 2 * Math.PI;
                            else if (bGR < 0 && aGR < 0)
                                beta += Math.PI;

                            // On the first miss, the bracket is built from tanTheta and
                            // m_pCS.caseNr selects the formula. A caseNr outside 0 to 3 leaves the
                            // bounds unchanged.
                            if (equilibriumPlus)
                            {
                                /* set new tanTheta*/
                                if (tanTheta > beta)
                                {
                                    /* tanTheta greater beta*/

                                    switch (m_pCS.caseNr)
                                    {
                                        // When tanTheta is above beta, the bounds are tanTheta and
                                        // k·π − tanTheta, so the midpoint is fixed per case: 3π/2
                                        // for case 0, π for case 1, π/2 for case 2 and 2π for case
                                        // 3. Example: case 0 with tanTheta = π/4 gives bounds
                                        // 11π/4 and π/4 and the midpoint 3π/2.
                                        case 0:
                                            alpha0Minus = 3 * Math.PI - tanTheta;
                                            alpha0Plus = tanTheta;
                                            break;

                                        case 1:
                                            alpha0Minus = 2 * Math.PI - tanTheta;
                                            alpha0Plus = tanTheta;
                                            break;

                                        case 2:
                                            alpha0Minus = (Math.PI - tanTheta);
                                            alpha0Plus = tanTheta;
                                            break;

                                        case 3:
                                            alpha0Minus = 4 * Math.PI - tanTheta;
                                            alpha0Plus = tanTheta;
                                            break;
                                    }
                                }
                                else
                                {
                                    /* tanTheta less beta*/
                                    switch (m_pCS.caseNr)
                                    {
                                        // When tanTheta is at or below beta, the bounds are again
                                        // tanTheta and k·π − tanTheta. The midpoint is π for case
                                        // 0, π/2 for case 1, 0 for case 2 and 3π/2 for case 3.
                                        case 0:
                                            alpha0Plus = (2 * Math.PI - tanTheta);
                                            alpha0Minus = tanTheta;
                                            break;

                                        case 1:
                                            alpha0Plus = (Math.PI - tanTheta);
                                            alpha0Minus = tanTheta;
                                            break;

                                        case 2:
                                            alpha0Plus = (-tanTheta);
                                            alpha0Minus = tanTheta;
                                            break;

                                        case 3:
                                            alpha0Plus = 3 * Math.PI - tanTheta;
                                            alpha0Minus = tanTheta;
                                            break;
                                    }
                                }

                                // If both formulas give the same value, the bracket is widened to
                                // tanTheta ± π/2, so its midpoint is tanTheta itself. Example:
                                // case 1 with tanTheta = π/2 at or below beta gives π − π/2 = π/2
                                // for both bounds.
                                if (alpha0Minus == alpha0Plus)
                                {
                                    alpha0Minus = tanTheta + Math.PI / 2;
                                    alpha0Plus = tanTheta - Math.PI / 2;
                                }

                                m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                                // Later misses go to the else branch, which halves the bracket
                                // instead of rebuilding it.
                                equilibriumPlus = false;
                            }
                            else
                            {
                                // The current angle replaces alpha0Plus or alpha0Minus, chosen by
                                // whether tanTheta is above beta. A midpoint of exactly 2π or an
                                // angle of exactly 0 gets its own rule, because 0 and 2π name the
                                // same direction.
                                if (tanTheta > beta)
                                {
                                    if (((alpha0Minus + alpha0Plus) / 2) == 2 * Math.PI)

                                        alpha0Minus = 2 * Math.PI;
                                    else if (m_pCS.m_alpha0 == 0)
                                        if (tanTheta > 0 && beta < Math.PI)
                                            alpha0Plus = 0;
                                        else
                                            alpha0Minus = 0;
                                    else
                                    {
                                        // beta ist between i*pi/2 and 2*pi
                                        if (tanTheta == 2 * Math.PI && beta > 0 && beta < Math.PI)

                                            alpha0Minus = m_pCS.m_alpha0;
                                        else
                                            alpha0Plus = m_pCS.m_alpha0;
                                    }
                                }
                                else
                                {
                                    if (((alpha0Minus + alpha0Plus) / 2) == 2 * Math.PI)

                                        alpha0Minus = 2 * Math.PI;
                                    else if (m_pCS.m_alpha0 == 0)
                                        if (tanTheta > 0 && beta < Math.PI)
                                            alpha0Minus = 0;
                                        else
                                            alpha0Plus = 0;
                                    else
                                    {
                                        // A bound that has gone past 2π is brought back by one
                                        // full turn before it is compared and replaced.
                                        if (alpha0Plus > 2 * Math.PI)
                                            alpha0Plus -= 2 * Math.PI;

                                        // tanTheta between i*pi/2 and 2*pi
                                        if (tanTheta == 0 && beta > Math.PI && beta < 2 * Math.PI)

                                            alpha0Plus = m_pCS.m_alpha0;
                                        else
                                            alpha0Minus = m_pCS.m_alpha0;
                                    }
                                }
                                // Midpoint of the narrowed bracket.
                                m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                            }
                            m_pCS.m_bEquilibriumM = false;
                        }

                        // Runs only when the angle changed: the search stops if the bracket has
                        // shrunk to 1e-14, and otherwise the rotated model is rebuilt.
                        if (m_pCS.m_bEquilibriumM == false)
                        {
                            // The break leaves the do loop with m_bEquilibriumM false. The later
                            // blocks then decide what happens next, based on nBiegemoment,
                            // toleranceSuccess1, N and that flag.
                            if (Math.Abs(alpha0Minus - alpha0Plus) <= 0.00000000000001)
                            /* the interval dont contain solution
                             * exit from no loops
                             */
                            {
                                break;
                            }

                            // Rebuild order: clear the vertex and anchor point lists, add plate
                            // vertices for the new angle, clear the bolts, then add one bolt per
                            // stored anchor point. The next pass then works on the rotated model.
                            m_pCS.m_arrPPoints.Clear();
                            m_pCS.anchorPts.Clear();
                            m_pCS.AddVertex(PlateRC, m_pCS.m_alpha0);
                            m_pCS.ClearBolts();

                            for (int i = 0; i < AnchorPts.Count; i++)
                            {
                                m_pCS.AddBolt(mDAbs, AnchorPts[i], m_pCS.m_alpha0);
                            }
                            m_pCS.m_bEquilibriumM = false;

                            /* Because we change tan alpha, we need to this loop, until
                             * one of changings he true solution for tan_alpha.
                             */
                            iterations = 0;
                        }
                    }
                    else
                    {
                        // Both components agree, so this is success; toleranceSuccess3 stays true
                        // and the loop ends.
                        m_pCS.m_bEquilibriumM = true;
                    }
                }
                else if (n1 > eps && n2 > eps)
                {
                    // Both residuals are positive, so the internal moment is too large at both
                    // points. m1 moves to epsCo and the bracket shrinks towards m2; from [-0.1, 0]
                    // it becomes [-0.01, 0].
                    toleranceSuccess3 = false;
                    m1 = epsCo;
                }
                else if (n1 > eps && n2 < -eps)
                {
                    // The sign changes between the two points, so the bracket becomes epsCo to
                    // epsCn: -0.01 to -0.09 on the first pass.
                    toleranceSuccess3 = false;
                    m2 = epsCo;
                    m1 = epsCn;
                }
                else if (n1 < -eps && n2 < -eps)
                {
                    // Both residuals are negative, so m2 moves to epsCn and the bracket shrinks
                    // towards m1; from [-0.1, 0] it becomes [-0.1, -0.09].
                    toleranceSuccess3 = false;
                    m2 = epsCn;
                }
                else if (n1 < -eps && n2 > eps)
                {
                    // The opposite sign change is handled the same way: the bracket becomes epsCo
                    // to epsCn.
                    toleranceSuccess3 = false;
                    m2 = epsCo;
                    m1 = epsCn;
                }
            } while (!toleranceSuccess3);
            // Second search for combined bending when the first found no matching angle. The model
            // is rotated to the direction of the overturning moments, eps is loosened to 1000, and
            // the angle is stepped in small increments inside a window chosen by caseNr instead of
            // being bisected.
            if (m_pCS.m_bEquilibriumM == false && nBiegemoment == 2)
            {
                // we look in the second case
                double theta = 0.0;
                // Moments smaller than 1e-6 count as zero when theta is chosen.
                double eps_5 = 0.000001;

                // Axis cases get exact angles (π/2, 3π/2, 0 or π); all other cases use the
                // quadrant-corrected arctangent.
                if (Math.Abs(overturningResX) < eps_5 && Math.Abs(overturningResY) > eps_5)
                {
                    //90
                    theta = overturningResY > 0 ? Math.PI / 2 : 3 * Math.PI / 2;
                }
                else if (Math.Abs(overturningResX) > eps_5 && Math.Abs(overturningResY) < eps_5)
                {
                    //180
                    theta = overturningResX > 0 ? 0 : Math.PI;
                }
                else
                {
                    theta = Math.Atan(overturningResY / overturningResX);
                    if (overturningResY > 0 && overturningResX < 0)
                        theta += Math.PI;
                    else if (overturningResY < 0 && overturningResX > 0)
                        theta += 2 * Math.PI;
                    else if (overturningResY < 0 && overturningResX < 0)
                        theta += Math.PI;
                }
                // Same rebuild order as inside the loops, this time for theta.
                m_pCS.m_arrPPoints.Clear();
                m_pCS.anchorPts.Clear();
                m_pCS.AddVertex(PlateRC, theta);
                m_pCS.ClearBolts();
                bool check1, check2;
                for (int i = 0; i < AnchorPts.Count; i++)
                {
                    m_pCS.AddBolt(mDAbs, AnchorPts[i], theta);
                }
                /* find tan(alpha) <-> alpha */
                eps = 1000;
                // index is the step direction: +1 lowers m_alpha0 at each step and -1 raises it.
                index = 1;
                // The factor grows 10 → 100 → 1000 each time both bounds have been reached,
                // loosening the acceptance threshold eps · factor / 10 from 1000 to 100000.
                iterationToleranceFactor = 10;
                // Remembers the angle now held in m_pCS.m_alpha0. The stepping returns to it
                // whenever a bound is reached, and the window is built around it.
                alphpPre = m_pCS.m_alpha0;
                equilibriumPlus = true;
                m1 = m_pCS.ConcreteUltimateStrain;
                m2 = 0;
                dnr = 1e-25;
                epsCo = 0;
                epsCn = 0;
                toleranceSuccess3 = false;
                iterations = 0;
                // check1 and check2 record whether the stepping has reached alpha0Minus and
                // alpha0Plus; both must be true before the tolerance is loosened.
                check1 = false;
                check2 = false;
                do
                {
                    // As before, the 10000 cap counts passes since the last angle change.
                    iterations++;
                    /* for avoid infinity loop*/
                    if (iterations > 10000)
                    {
                        // Debug.Assert(false) only stops debug builds; release builds simply leave
                        // the loop.
                        Debug.Assert(false);
                        break;
                    }
                    /* Init variables*/
                    /* number of acting vector*/
                    dnlGr1 = 0;
                    dnlGr2 = 0;
                    /* assine equilibrium normal variable*/
                    toleranceSuccess1 = false;
                    toleranceSuccess2 = false;
                    /* the unbalance values*/
                    n1 = 0;
                    n2 = 0;
                    /* moments inside concrete */
                    Mu = 0;
                    bolt = 0;
                    Mo = 0;
                    conc = 0;
                    eC1 = 0;
                    eC2 = 0;
                    eC3 = 0;
                    eC4 = 0;
                    // The same two trial strains and moment residuals as in the first search, now
                    // judged against eps = 1000.
                    epsCo = m2 + 0.1 * (m1 - m2);
                    m_pCS.ConcreteStrain = epsCo;

                    CalculateEquilibriumN(false, 0, 0);
                    dnlGr1 = m_pCS.NeutralAxisDepth;
                    /* Check if equilibrium of normal force has been found*/
                    toleranceSuccess1 = m_pCS.m_bEquilibriumN;
                    var diff = m_pCS.m_Ncres + m_pCS.m_Nsres - m_pCS.DesignNormalForce;
                    /* Moments of the concrete compression zone */
                    conc = m_pCS.MomentsByConcrete(ref m_nErrorCode);
                    /* Moments of the bolts */
                    bolt = m_pCS.MomentsByBolts();
                    eC1 = m_pCS.SteelMomentX + m_pCS.ConcreteMomentX;
                    eC2 = m_pCS.m_Msresy + m_pCS.m_Mcresy;
                    /* Tolerances values for the lower strain */
                    n2 = Math.Sqrt(Math.Pow(eC1, 2) + Math.Pow(eC2, 2))
                        - Math.Abs(m_pCS.DesignMoment);
                    epsCn = m2 + 0.9 * (m1 - m2);

                    m_pCS.ConcreteStrain = epsCn;

                    CalculateEquilibriumN(false, 0, 0);
                    dnlGr2 = m_pCS.NeutralAxisDepth;
                    /* Check if equilibrium of normal force has been found*/
                    toleranceSuccess2 = m_pCS.m_bEquilibriumN;
                    diff = m_pCS.m_Ncres + m_pCS.m_Nsres - m_pCS.DesignNormalForce;
                    /* Moments of the concrete compression zone */
                    Mo = m_pCS.MomentsByConcrete(ref m_nErrorCode);
                    /* Moments of the bolts */
                    Mu = m_pCS.MomentsByBolts();

                    eC3 = m_pCS.SteelMomentX + m_pCS.ConcreteMomentX;
                    eC4 = m_pCS.m_Msresy + m_pCS.m_Mcresy;
                    n1 = Math.Sqrt(Math.Pow(eC3, 2) + Math.Pow(eC4, 2))
                        - Math.Abs(m_pCS.DesignMoment);

                    /* Suche beendet, wenn die Summe der Biegemomente
                     * mit dem Außenmoment übereinstimmt oder das
                     * Intervall kleiner als dnr ist
                     */
                    if (Math.Abs(n1) <= eps * iterationToleranceFactor / 10 ||
                        Math.Abs(n2) <= eps * iterationToleranceFactor / 10 ||
                        Math.Abs(m1 - m2) <= dnr)
                    {
                        /* Bedingung für Beenden des Iterationsverfahren*/
                        toleranceSuccess3 = true;
                        m_pCS.m_bEquilibriumM = true;

                        // A collapsed bracket without a solution: as in the first search, the
                        // continue ends the loop with m_bEquilibriumM false.
                        if (Math.Abs(m1 - m2) <= dnr &&
                            (toleranceSuccess1 || toleranceSuccess2) &&
                            Math.Abs(n1) > eps * iterationToleranceFactor / 1000 &&
                            Math.Abs(n2) > eps * iterationToleranceFactor / 1000)
                        {
                            /* the interval dont contain solution
                             * exit from no loops
                             */
                            m_pCS.m_bEquilibriumM = false;
                            continue;
                        }

                        /* Vergleich des Ergebnisse */
                        if (Math.Abs(n1) < Math.Abs(n2))/*m1==epsCn case*/
                        {
                            aGR = eC3;
                            bGR = eC4;
                        }
                        else if (Math.Abs(n2) < Math.Abs(n1))/*m=epsCo case*/
                        {
                            aGR = eC1;
                            bGR = eC2;
                        }
                        // Components must match within eps · factor, which is 10000, 100000 or 1e6
                        // as the factor grows.
                        if (Math.Abs(aGR - m_pCS.MomentX) > eps * iterationToleranceFactor || Math.Abs(bGR - m_pCS.MomentY) > eps * iterationToleranceFactor)
                        {
                            // A new angle restarts the strain search over the full initial
                            // bracket.
                            m1 = m_pCS.ConcreteUltimateStrain;
                            m2 = 0.0;
                            /* Non equilibrium of moment */
                            toleranceSuccess3 = false;
                            var caseN = m_pCS.caseNr;

                            /* Fall 1:
                             * Kann nur noch bei einer Biegung auftauchen, zb.  Mx > 0; My = 0 oder My < 0
                             * und Mx = 0
                             */
                            if (nBiegemoment == 1 && Math.Abs(aGR) > eps)
                            {
                                if (aGR > 0)
                                {
                                    if (momentY > 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == Math.PI / 2) ? 1 * Math.PI :
                                            (alpha0Minus);
                                        alpha0Plus = (m_pCS.m_alpha0 == Math.PI / 2) ? Math.PI / 2 :
                                            (m_pCS.m_alpha0);
                                    }
                                    else if (momentY < 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                            (3 * Math.PI / 2) : (m_pCS.m_alpha0);
                                        alpha0Plus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                            Math.PI : (alpha0Plus);
                                    }
                                }
                                else
                                {
                                    if (momentY > 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == Math.PI / 2) ?
                                            (Math.PI / 2) : (m_pCS.m_alpha0);
                                        alpha0Plus = (m_pCS.m_alpha0 == Math.PI / 2) ? 0 :
                                            (alpha0Plus);
                                    }
                                    else if (momentY < 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                            (2 * Math.PI) : (alpha0Minus);
                                        alpha0Plus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                            (3 * Math.PI / 2) : (m_pCS.m_alpha0);
                                    }
                                }
                                m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                                m_pCS.m_bEquilibriumM = false;
                            }
                            else if (nBiegemoment == 0 && Math.Abs(bGR) > eps)
                            {
                                if (bGR < 0)
                                {
                                    if (momentX < 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == Math.PI) ? (Math.PI) :
                                            (m_pCS.m_alpha0);
                                        alpha0Plus = (m_pCS.m_alpha0 == Math.PI) ? (Math.PI / 2) :
                                            (alpha0Plus);
                                    }
                                    else
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == 0) ? (Math.PI / 2) :
                                            (alpha0Minus);
                                        alpha0Plus = (m_pCS.m_alpha0 == 0) ? (0) :
                                            (m_pCS.m_alpha0);
                                    }
                                }
                                else if (momentX < 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == Math.PI) ? (3 * Math.PI /
                                        2) : (alpha0Minus);
                                    alpha0Plus = (m_pCS.m_alpha0 == Math.PI) ? (Math.PI) :
                                        (m_pCS.m_alpha0);
                                }
                                else
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == 0) ? (2 * Math.PI) :
                                        (m_pCS.m_alpha0);
                                    alpha0Plus = (m_pCS.m_alpha0 == 0) ? (3 * Math.PI / 2) :
                                        (alpha0Plus);
                                }

                                m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                                m_pCS.m_bEquilibriumM = false;
                            }
                            /* Fall 2:
                             * Realisierter Fall für die Winkeleinstellung
                             */
                            else if (nBiegemoment == 2)
                            {
                                /* alpha von positiv Moment*/
                                if (equilibriumPlus)
                                {
                                    /* delete alpha0 from alpha*/
                                    double constVal = 0.1;
                                    // delVal defaults to 0.1; otherwise it is the signed gap
                                    // between the start angle and the nearer edge of its quarter
                                    // turn.
                                    double delVal = constVal;

                                    // On the first miss, a window around the start angle is set
                                    // per caseNr. index becomes -1 when the start lies in the
                                    // upper half of the quarter, so the angle is then stepped
                                    // upwards. Example for case 0: alphpPre = 1.3π (above 5π/4)
                                    // gives delVal = 1.5π − 1.3π = 0.2π, bounds π and 1.7π, and
                                    // index -1. With alphpPre = 1.1π, delVal = -0.1π, the bounds
                                    // are 0.9π and 1.5π, and index stays +1.
                                    switch (m_pCS.caseNr)
                                    {
                                        case 0:

                                            if (alphpPre > 5 * Math.PI / 4)
                                            {
                                                delVal = Math.Abs((3 * Math.PI / 2) - alphpPre)
                                                > constVal ?
                                                (3 * Math.PI / 2 - alphpPre) : constVal;

                                                alpha0Plus = Math.PI;
                                                alpha0Minus = delVal + 3 * Math.PI / 2;
                                                index = -1;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs(Math.PI - alphpPre)
                                                > constVal ?
                                                (Math.PI - alphpPre) : -constVal;

                                                alpha0Plus = delVal + Math.PI;
                                                alpha0Minus = 3 * Math.PI / 2;
                                            }
                                            /* if break*/
                                            break;

                                        case 1:
                                            if (alphpPre > 3 * Math.PI / 4)
                                            {
                                                delVal = Math.Abs(Math.PI -
                                                alphpPre) > constVal ?
                                                (Math.PI - alphpPre) : constVal;

                                                alpha0Plus = Math.PI / 2;
                                                alpha0Minus = delVal + Math.PI;
                                                index = -1;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs((Math.PI / 2) - alphpPre) >
                                                    constVal ?
                                                    (Math.PI / 2 - alphpPre) : -constVal;

                                                alpha0Plus = delVal + Math.PI / 2;
                                                alpha0Minus = Math.PI;
                                            }
                                            /* if break */
                                            break;

                                        case 2:
                                            if (alphpPre > (Math.PI / 4))
                                            {
                                                delVal = Math.Abs((Math.PI / 2) - alphpPre)
                                                > constVal ?
                                                (Math.PI / 2 - alphpPre) : constVal;

                                                alpha0Plus = 0;
                                                alpha0Minus = delVal + Math.PI / 2;
                                                index = -1;
                                            }
                                            else
                                            {
                                                // Near 0 in case 2, the lower bound becomes
                                                // -alphpPre or -0.1, so it can lie below 0.
                                                delVal = Math.Abs((alphpPre)) > constVal ? (alphpPre) :
                                                constVal;
                                                alpha0Plus = -delVal;
                                                alpha0Minus = Math.PI / 2;
                                            }
                                            /* if break */
                                            break;

                                        case 3:
                                            if ((alphpPre) > (7 * Math.PI / 4))
                                            {
                                                delVal = Math.Abs((2 * Math.PI) -
                                                alphpPre) > constVal ?
                                                (2 * Math.PI - alphpPre) : constVal;

                                                alpha0Plus = 3 * Math.PI / 2;
                                                alpha0Minus = delVal + 2 * Math.PI;
                                                index = -1;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs((3 * Math.PI / 2) - alphpPre)
                                                    > constVal ?
                                                    (3 * Math.PI / 2 - alphpPre)
                                                    : -constVal;

                                                alpha0Plus = delVal + 3 * Math.PI / 2;
                                                alpha0Minus = 2 * Math.PI;
                                            }
                                            /* if break*/
                                            break;
                                    }

                                    // The window is set once per tolerance level; equilibriumPlus
                                    // becomes true again only when the tolerance is loosened.
                                    equilibriumPlus = false;
                                }

                                // The step is 0.001 rad, or 0.0001 at the loosest tolerance, and
                                // the sign of index chooses the direction. From alphpPre = 1.1π
                                // with index +1, the angle runs down towards 0.9π in about 628
                                // steps.
                                if (iterationToleranceFactor == 1000)
                                    m_pCS.m_alpha0 -= (index * 0.0001);
                                else
                                    m_pCS.m_alpha0 -= (index * 0.001);

                                m_pCS.m_bEquilibriumM = false;
                            }

                            /* If something was changed above, start the calculation
                             * process by recalculating the bolt positions.
                             */
                            if (m_pCS.m_bEquilibriumM == false)
                            {

                                // check1 is set once the angle is within 0.001 of alpha0Minus, or
                                // of alpha0Minus one full turn lower; check2 once it is within
                                // 0.001 of alpha0Plus.
                                if ((Math.Abs(alpha0Minus - m_pCS.m_alpha0) <=
                                    0.001) ||
                                    (Math.Abs(alpha0Minus - m_pCS.m_alpha0 - 2 * Math.PI)
                                        <= 0.001))
                                    check1 = true;

                                if (Math.Abs(alpha0Plus - m_pCS.m_alpha0) <=
                                    0.001)
                                    check2 = true;

                                // At either bound the direction flips and the angle jumps back to
                                // alphpPre to sweep the other side. When both sides have been
                                // swept without success, the factor rises tenfold and the window
                                // is rebuilt. At factor 1000 the break leaves the loop with
                                // m_bEquilibriumM false.
                                if ((Math.Abs(alpha0Plus - m_pCS.m_alpha0) <=
                                        0.001 ||
                                     Math.Abs(alpha0Minus - m_pCS.m_alpha0) <=
                                        0.001) ||
                                    (Math.Abs(alpha0Minus - m_pCS.m_alpha0 - 2 * Math.PI) <=
                                        0.001))
                                {
                                    index *= -1;
                                    if (check1 && check2)
                                    {
                                        check2 = false;
                                        check1 = false;
                                        if (iterationToleranceFactor == 1000)
                                            /* the interval dont contain alpha' solutions angle
                                             * ('Intervall enthält die gesuchte Lösung nicht und
                                             * kein Winkel liefert eine Lösung')
                                             */
                                            break;

                                        /* Steigern der Iteration um einen Faktor 10*/
                                        iterationToleranceFactor *= 10;
                                        equilibriumPlus = true;
                                        m_pCS.m_alpha0 = alphpPre;
                                    }
                                    else
                                        m_pCS.m_alpha0 = alphpPre;
                                }

                                /* New calculation of bolt positions */
                                m_pCS.m_arrPPoints.Clear();
                                m_pCS.anchorPts.Clear();
                                m_pCS.AddVertex(PlateRC, m_pCS.m_alpha0);
                                m_pCS.ClearBolts();

                                // Rebuild with the stepped or reset angle; the strain search then
                                // starts again on the next pass.
                                for (int i = 0; i < AnchorPts.Count; i++)
                                {
                                    m_pCS.AddBolt(mDAbs, AnchorPts[i], m_pCS.m_alpha0);
                                }
                                m_pCS.m_bEquilibriumM = false;

                                /* Because we change tan alpha, we need to this loop,
                                 * until one of changings he true solution for tan_alpha.
                                 */
                                iterations = 0;
                            }
                        }
                        else
                        {
                            // Both components agree at this angle, so this is success.
                            m_pCS.m_bEquilibriumM = true;
                        }
                    }
                    else if (n1 > eps && n2 > eps)
                    {
                        // The strain bracket updates are the same as in the first search.
                        toleranceSuccess3 = false;
                        m1 = epsCo;
                    }
                    else if (n1 > eps && n2 < -eps)
                    {
                        toleranceSuccess3 = false;
                        m2 = epsCo;
                        m1 = epsCn;
                    }
                    else if (n1 < -eps && n2 < -eps)
                    {
                        toleranceSuccess3 = false;
                        m2 = epsCn;
                    }
                    else if (n1 < -eps && n2 > eps)
                    {
                        toleranceSuccess3 = false;
                        m2 = epsCo;
                        m1 = epsCn;
                    }
                } while (!toleranceSuccess3);
            }

            /* find bolt possision if it was not find
             * only for N > 0
             */
            if (toleranceSuccess1 == false && m_pCS.DesignNormalForce > 0)
            {
                // Third search, for a tensile N when the last axial-force search did not balance.
                // The strain bracket runs from 0 up to N / Σ(m_ABolt · Es), the common strain at
                // which the bolts together carry N. Four bolts with m_ABolt = 100 and Es = 210000
                // give forceSum = 8.4e7, and N = 84000 then gives m2 = 0.001.
                m1 = 0.0;
                forceSum = 0;
                /* Sum of E-Modules A i */
                for (index = 0; index < m_pCS.m_arrBolts.Count; index++)
                {
                    forceSum += m_pCS.m_arrBolts[index].m_ABolt * m_pCS.SteelModulus;
                }
                m2 = (m_pCS.DesignNormalForce) / forceSum;

                double alpha0 = 0;

                /*set temp_alpha and alpha to alpha0 before the calculation*/
                double eps_5 = 0.000001;

                // Starting angle from the overturning moments, chosen the same way as theta in the
                // second search.
                if (Math.Abs(overturningResX) < eps_5 && Math.Abs(overturningResY) > eps_5)
                {
                    alpha0 = overturningResY > 0 ? Math.PI / 2 : 3 * Math.PI / 2;         //90
                }
                else if (Math.Abs(overturningResX) > eps_5 && Math.Abs(overturningResY) < eps_5)
                {
                    alpha0 = overturningResX > 0 ? 0 : Math.PI;  //180
                }
                else
                {
                    alpha0 = Math.Atan(overturningResY / overturningResX);
                    if (overturningResY > 0 && overturningResX < 0)
                        alpha0 += Math.PI;
                    else if (overturningResY < 0 && overturningResX > 0)
                        alpha0 += 2 * Math.PI;
                    else if (overturningResY < 0 && overturningResX < 0)
                        alpha0 += Math.PI;
                }

                // Rebuild of the model for this starting angle, in the usual order.
                m_pCS.m_arrPPoints.Clear();
                m_pCS.anchorPts.Clear();
                m_pCS.AddVertex(PlateRC, alpha0);
                m_pCS.ClearBolts();
                double boltRes;
                bool check1, check2;
                for (int i = 0; i < AnchorPts.Count; i++)
                {
                    m_pCS.AddBolt(mDAbs, AnchorPts[i], alpha0);
                }
                /* +- Var*/
                index = 1;
                iterationToleranceFactor = 10;
                alphpPre = m_pCS.m_alpha0;
                equilibriumPlus = true;
                // This bracket collapses at 1e-18. eps is not reset here: it is 1000 if the second
                // search ran and 10 otherwise.
                dnr = 1e-18;
                boltRes = m2 * m_pCS.m_arrBolts[0].m_ABolt * m_pCS.SteelModulus;
                epsCo = 0;
                epsCn = 0;
                toleranceSuccess3 = false;
                iterations = 0;
                check1 = false;
                check2 = false;
                do
                {
                    iterations++;
                    // for avoid infinity loop
                    if (iterations > 10000)
                    {
                        Debug.Assert(false);
                        break;
                    }
                    // Variablen Initialisierung*
                    // number of acting vector
                    dnlGr1 = 0;
                    dnlGr2 = 0;
                    // assine equilibrium normal variable
                    toleranceSuccess1 = false;
                    toleranceSuccess2 = false;
                    // the unbalance values
                    n1 = 0;
                    n2 = 0;
                    // moments inside concrete
                    Mu = 0;
                    bolt = 0;
                    Mo = 0;
                    conc = 0;
                    // With m1 = 0 and m2 = 0.001, the first trial strains are epsCo = 0.0009 and
                    // epsCn = 0.0001. Both are positive, so CalculateEquilibriumN takes its
                    // positive-strain branch.
                    epsCo = m2 + 0.1 * (m1 - m2);
                    m_pCS.ConcreteStrain = epsCo;

                    CalculateEquilibriumN(false, 0, 0);
                    dnlGr1 = m_pCS.NeutralAxisDepth;
                    /* Check if equilibrium of normal force has been found*/
                    toleranceSuccess1 = m_pCS.m_bEquilibriumN;
                    var diff = m_pCS.m_Ncres + m_pCS.m_Nsres - m_pCS.DesignNormalForce;
                    // Here the residual is a scalar. The external moment is |N · (midD −
                    // CenterOfGravityDistance)| plus Mx · cos α + My · sin α for the current angle
                    // α, and n2 and n1 subtract it from the sums returned by MomentsByConcrete and
                    // MomentsByBolts. At α = 0 only Mx contributes; at α = π/2 only My does.
                    double dMResGR = Math.Abs(m_pCS.DesignNormalForce * (m_pCS.midD - m_pCS.CenterOfGravityDistance));
                    double cGR = momentX * Math.Cos(m_pCS.m_alpha0);
                    double dGR = momentY * Math.Sin(m_pCS.m_alpha0);
                    /* The right side of the equilibrium (external moments)*/
                    double externalMoment = dMResGR + cGR + dGR;
                    /* Moments of the concrete compression zone */
                    conc = m_pCS.MomentsByConcrete(ref m_nErrorCode);
                    /* Moments of the bolts */
                    bolt = m_pCS.MomentsByBolts();
                    n2 = conc + bolt - externalMoment;
                    // The components are still recorded for the later check against MomentX and
                    // MomentY.
                    eC1 = m_pCS.SteelMomentX + m_pCS.ConcreteMomentX;
                    eC2 = m_pCS.m_Msresy + m_pCS.m_Mcresy;
                    epsCn = m2 + 0.9 * (m1 - m2);
                    m_pCS.ConcreteStrain = epsCn;

                    CalculateEquilibriumN(false, 0, 0);
                    dnlGr2 = m_pCS.NeutralAxisDepth;
                    /* Check if equilibrium of normal force has been found*/
                    toleranceSuccess2 = m_pCS.m_bEquilibriumN;
                    diff = m_pCS.m_Ncres + m_pCS.m_Nsres - m_pCS.DesignNormalForce;
                    /* Moments of the concrete compression zone */
                    Mo = m_pCS.MomentsByConcrete(ref m_nErrorCode);
                    /* Moments of the bolts */
                    Mu = m_pCS.MomentsByBolts();
                    // The external moment computed at the lower trial point is reused for the
                    // upper one.
                    n1 = Mo + Mu - externalMoment;
                    eC3 = m_pCS.SteelMomentX + m_pCS.ConcreteMomentX;
                    eC4 = m_pCS.m_Msresy + m_pCS.m_Mcresy;

                    /* Suche beendet, wenn die Summe der Biegemomente
                     * mit dem Außenmoment übereinstimmt oder das
                     * Intervall kleiner als dnr ist
                     */

                    if (Math.Abs(n1) <= eps * iterationToleranceFactor / 10 ||
                        Math.Abs(n2) <= eps * iterationToleranceFactor / 10 ||
                        Math.Abs(m1 - m2) <= dnr || (iterations == 1000 && iterationToleranceFactor < 1000))
                    {
                        // Besides the usual tests, reaching exactly 1000 passes forces a decision
                        // while the factor is below 1000.
                        toleranceSuccess3 = true;
                        m_pCS.m_bEquilibriumM = true;

                        // A collapsed bracket with both residuals above eps · factor / 10 clears
                        // the flag. There is no continue here, so the component comparison below
                        // still runs, and its else branch can set the flag to true again.
                        if (Math.Abs(m1 - m2) <= dnr &&
                            (Math.Abs(n1) > eps * iterationToleranceFactor / 10 &&
                             Math.Abs(n2) > eps * iterationToleranceFactor / 10))
                        {
                            /* the interval dont contain solution
                             * exit from no loops
                             */
                            m_pCS.m_bEquilibriumM = false;
                        }

                        /* Vergleich des Ergebnisse */
                        if (Math.Abs(n1) < Math.Abs(n2))/*m1==epsCn case*/
                        {
                            aGR = eC3;
                            bGR = eC4;
                        }
                        else if (Math.Abs(n2) < Math.Abs(n1))/*m=epsCo case*/
                        {
                            aGR = eC1;
                            bGR = eC2;
                        }
                        if (Math.Abs(aGR - m_pCS.MomentX) > eps * iterationToleranceFactor ||
                            Math.Abs(bGR - m_pCS.MomentY) > eps * iterationToleranceFactor)
                        {
                            // A new angle restarts the tensile strain bracket from 0 to N /
                            // forceSum.
                            m1 = 0.0;
                            m2 = m_pCS.DesignNormalForce / forceSum;
                            toleranceSuccess3 = false;
                            var caseN = m_pCS.caseNr;

                            // Bending about one axis uses the same bisection as the first search.
                            if (nBiegemoment == 1 && (Math.Abs(aGR) > eps))
                            {
                                if (aGR > 0)
                                {
                                    if (momentY > 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == Math.PI / 2) ?
                                        (1 * Math.PI) : (alpha0Minus);

                                        alpha0Plus = (m_pCS.m_alpha0 == Math.PI / 2) ?
                                    (Math.PI / 2) : (m_pCS.m_alpha0);
                                    }
                                    else if (momentY < 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                        (3 * Math.PI / 2) : (m_pCS.m_alpha0);

                                        alpha0Plus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                        (Math.PI) : (alpha0Plus);
                                    }
                                }
                                else
                                {
                                    if (momentY > 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == Math.PI / 2) ?
                                        (Math.PI / 2) : (m_pCS.m_alpha0);

                                        alpha0Plus = (m_pCS.m_alpha0 == Math.PI / 2) ?
                                    (0) : (alpha0Plus);
                                    }
                                    else if (momentY < 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                                (2 * Math.PI) : (alpha0Minus);

                                        alpha0Plus = (m_pCS.m_alpha0 == 3 * Math.PI / 2) ?
                                        (3 * Math.PI / 2) : (m_pCS.m_alpha0);
                                    }
                                }
                                m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                                m_pCS.m_bEquilibriumM = false;
                            }
                            else if (nBiegemoment == 0 && (Math.Abs(bGR) > eps))
                            {
                                if (bGR < 0)
                                {
                                    if (momentX < 0)
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == Math.PI) ?
                                        (Math.PI) : (m_pCS.m_alpha0);

                                        alpha0Plus = (m_pCS.m_alpha0 == Math.PI) ?
                                    (Math.PI / 2) : (alpha0Plus);
                                    }
                                    else
                                    {
                                        alpha0Minus = (m_pCS.m_alpha0 == 0) ?
                                        (Math.PI / 2) : (alpha0Minus);

                                        alpha0Plus = (m_pCS.m_alpha0 == 0) ?
                                    (0) : (m_pCS.m_alpha0);
                                    }
                                }
                                else if (momentX < 0)
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == Math.PI) ?
                                        (3 * Math.PI / 2) : (alpha0Minus);

                                    alpha0Plus = (m_pCS.m_alpha0 == Math.PI) ?
                                        (Math.PI) : (m_pCS.m_alpha0);
                                }
                                else
                                {
                                    alpha0Minus = (m_pCS.m_alpha0 == 0) ?
                                    (2 * Math.PI) : (m_pCS.m_alpha0);

                                    alpha0Plus = (m_pCS.m_alpha0 == 0) ?
                                (3 * Math.PI / 2) : (alpha0Plus);
                                }
                                m_pCS.m_alpha0 = ((alpha0Minus + alpha0Plus) / 2);
                                m_pCS.m_bEquilibriumM = false;
                            }
                            else if (nBiegemoment == 2)
                            {
                                /* alpha von positiv Moment*/
                                if (equilibriumPlus)
                                {
                                    /* delete alpha0 from alpha*/
                                    double constVal = 0.1;
                                    double delVal = constVal;

                                    // The same windows as in the second search, except that index
                                    // is never set here, so the direction changes only when a
                                    // bound is reached.
                                    switch (m_pCS.caseNr)
                                    {
                                        case 0:

                                            if (alphpPre > (5 * Math.PI / 4))
                                            {
                                                delVal = Math.Abs((3 * Math.PI / 2) -
                                                    alphpPre) > constVal ?
                                                (3 * Math.PI / 2 - alphpPre) :
                                                constVal;

                                                alpha0Plus = Math.PI;
                                                alpha0Minus = delVal + 3 * Math.PI / 2;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs(Math.PI -
                                                alphpPre) > constVal ?
                                                (Math.PI - alphpPre) : -constVal;

                                                alpha0Plus = delVal + Math.PI;
                                                alpha0Minus = 3 * Math.PI / 2;
                                            }
                                            /* if break*/
                                            break;

                                        case 1:

                                            if (alphpPre > (3 * Math.PI / 4))
                                            {
                                                delVal = Math.Abs(Math.PI -
                                                    alphpPre) > constVal ?
                                                (Math.PI - alphpPre) :
                                                constVal;

                                                alpha0Plus = Math.PI / 2;
                                                alpha0Minus = delVal + Math.PI;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs((Math.PI / 2) - alphpPre)
                                                > constVal ? (Math.PI / 2 - alphpPre) :
                                                -constVal;
                                                alpha0Plus = delVal + Math.PI / 2;
                                                alpha0Minus = Math.PI;
                                            }
                                            /* if break */
                                            break;

                                        case 2:

                                            if (alphpPre > (Math.PI / 4))
                                            {
                                                delVal = Math.Abs((Math.PI / 2) - alphpPre) > constVal ?
                                                (Math.PI / 2 - alphpPre) : constVal;

                                                alpha0Plus = 0;
                                                alpha0Minus = delVal + Math.PI / 2;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs((alphpPre)) > constVal ?
                                                (alphpPre) : constVal;
                                                alpha0Plus = -delVal;
                                                alpha0Minus = Math.PI / 2;
                                            }
                                            /* if break */
                                            break;

                                        case 3:
                                            if ((alphpPre) > (7 * Math.PI / 4))
                                            {
                                                delVal = Math.Abs((2 * Math.PI) -
                                                alphpPre) > constVal ?
                                                (2 * Math.PI - alphpPre) : constVal;

                                                alpha0Plus = 3 * Math.PI / 2;
                                                alpha0Minus = delVal + 2 * Math.PI;
                                            }
                                            else
                                            {
                                                delVal = Math.Abs((3 * Math.PI / 2) - alphpPre) >
                                                constVal ?
                                                (3 * Math.PI / 2 - alphpPre) : -constVal;

                                                alpha0Plus = delVal + 3 * Math.PI / 2;
                                                alpha0Minus = 2 * Math.PI;
                                            }
                                            /* if break*/
                                            break;
                                    }
                                    equilibriumPlus = false;
                                }

                                // Same step sizes as in the second search.
                                if (iterationToleranceFactor == 1000)
                                    m_pCS.m_alpha0 -= (index * 0.0001);
                                else
                                    m_pCS.m_alpha0 -= (index * 0.001);

                                m_pCS.m_bEquilibriumM = false;
                            }

                            /* If something was changed above, start the calculation
                             * process by recalculating the bolt positions.
                             */
                            if (m_pCS.m_bEquilibriumM == false)
                            {
                                // The same bound checks, direction flips and tolerance loosening
                                // as in the second search; factor 1000 with both bounds reached
                                // ends the loop.
                                if ((Math.Abs(alpha0Minus - m_pCS.m_alpha0) <= 0.001) ||
                                (Math.Abs(alpha0Minus - m_pCS.m_alpha0 - 2 * Math.PI) <= 0.001))
                                    check1 = true;

                                if ((Math.Abs(alpha0Plus - m_pCS.m_alpha0) <= 0.001))
                                    check2 = true;

                                if ((Math.Abs(alpha0Plus - m_pCS.m_alpha0) <= 0.001 ||
                                    Math.Abs(alpha0Minus - m_pCS.m_alpha0) <= 0.001) ||
                                    (Math.Abs(alpha0Minus - m_pCS.m_alpha0 - 2 * Math.PI)
                                    <= 0.001))
                                {
                                    index *= -1;
                                    if (check1 && check2)
                                    {
                                        check2 = false;
                                        check1 = false;
                                        if (iterationToleranceFactor == 1000)
                                        {
                                            /* the interval dont contain solution
                                             * exit from no loops
                                             */
                                            break;
                                        }
                                        /* Increasing the iteration*/
                                        iterationToleranceFactor *= 10;
                                        equilibriumPlus = true;
                                        m_pCS.m_alpha0 = alphpPre;
                                    }
                                    else
                                        m_pCS.m_alpha0 = alphpPre;
                                }

                                /* New calculation of bolt positions */
                                m_pCS.m_arrPPoints.Clear();
                                m_pCS.anchorPts.Clear();
                                m_pCS.AddVertex(PlateRC, m_pCS.m_alpha0);
                                m_pCS.ClearBolts();

                                for (int i = 0; i < AnchorPts.Count; i++)
                                {
                                    m_pCS.AddBolt(mDAbs, AnchorPts[i], m_pCS.m_alpha0);
                                }
                                m_pCS.m_bEquilibriumM = false;

                                /* Because we change tan alpha, we need to this loop,
                                 * until one of changings he true solution for tan_alpha.
                                 */
                                iterations = 0;
                            }
                        }
                        else
                        {
                            // Both components agree at this angle, so this is success.
                            m_pCS.m_bEquilibriumM = true;
                        }
                    }
                    else if (n1 > eps && n2 > eps)
                    {
                        // The strain bracket updates are the same as in the first search.
                        toleranceSuccess3 = false;
                        m1 = epsCo;
                    }
                    else if (n1 > eps && n2 < -eps)
                    {
                        toleranceSuccess3 = false;
                        m2 = epsCo;
                        m1 = epsCn;
                    }
                    else if (n1 < -eps && n2 < -eps)
                    {
                        toleranceSuccess3 = false;
                        m2 = epsCn;
                    }
                    else if (n1 < -eps && n2 > eps)
                    {
                        toleranceSuccess3 = false;
                        m2 = epsCo;
                        m1 = epsCn;
                    }
                } while (!toleranceSuccess3);
            }

            // No search succeeded. Forces are evaluated once more from the last trial state, then
            // strain, depth and every bolt are set to zero. The exception carrying the
            // NoEquilibrium resource text ends the calculation.
            if (m_pCS.m_bEquilibriumM == false)
            {
                forceSum = m_pCS.NormalForcesinConcrete(ref m_nErrorCode);
                forceSum = m_pCS.NormalForcesinBolts();

                /* Set normal values to their evaluated value*/
                m_pCS.ConcreteStrain = 0;
                m_pCS.NeutralAxisDepth = 0;
                for (index = 0; index < m_pCS.m_arrBolts.Count; index++)
                {
                    m_pCS.m_arrBolts[index].BoltStrain = 0;
                    m_pCS.m_arrBolts[index].BoltForce = 0;
                }

                throw new Exception(CalcResource.NoEquilibrium);
            }
            else
            {
                // Success. The model holds the state of whichever evaluation ran last, so the
                // better of the two trial points is put back. For epsCo the strain and depth are
                // restored and concrete and bolt forces recomputed; for epsCn the bolt forces are
                // recomputed. With equal residuals the model is left as it is.
                if (Math.Abs(n2) < Math.Abs(n1))
                {
                    m_pCS.ConcreteStrain = epsCo;
                    m_pCS.NeutralAxisDepth = dnlGr1;
                    m_pCS.NormalForcesinConcrete(ref m_nErrorCode);
                    forceSum = m_pCS.NormalForcesinBolts();
                }
                else if (Math.Abs(n1) < Math.Abs(n2))
                {
                    m_pCS.ConcreteStrain = epsCn;
                    m_pCS.NeutralAxisDepth = dnlGr2;
                    forceSum = m_pCS.NormalForcesinBolts();
                }
            }
        }

        /// <summary>Sucht die Höhe der Druckzone, bei der das Normalkraftgleichgewicht erfüllt ist</summary>
        /// <param name="bWithSteel">true: Betondehnung wird aus der Stahldehnung epsS ermittelt</param>
        /// <param name="epsS">Stahldehnung</param>
        /// <param name="dBolt">Abstand des Ankers</param>
        private void CalculateEquilibriumN(bool bWithSteel, double epsS, double dBolt)
        {
            // Bisection state for the neutral axis depth: the bracket bounds, the depth of the
            // last pass that moved a bound, and the force residual.
            double depthTolerance = 0;
            double depthLower = 0;
            double depthUpper = 0;
            double previousDepth = 0;
            double forceResidual = 0;
            double forceTolerance = 0;
            bool toleranceSuccess1 = false;
            double concreteForce = 0;
            double boltForce = 0;
            // Axial balance is accepted within 0.1 of the design force.
            forceTolerance = 0.1;
            depthLower = 0;
            // The depth bracket runs from 0 up to a million plate heights.
            depthUpper = 1000000 * m_pCS.PlateHeight;
            previousDepth = 0;
            // The search also stops when the depth moves by no more than 1e-6 from the last
            // recorded depth.
            depthTolerance = 0.000001;
            // Reset before searching, so the caller reads the outcome of this call only.
            m_pCS.m_bEquilibriumN = false;
            int nLoop = 0;
            do
            {
                nLoop++;
                // Caps the bisection at 10000 passes; the assert stops only debug builds.
                if (nLoop > 10000)
                {
                    Debug.Assert(false);
                    break;
                }
                /* Init variables*/
                forceResidual = 0;
                boltForce = 0;
                concreteForce = 0;
                // Midpoint of the current bracket [depthLower, depthUpper]. Each pass halves the
                // bracket, so about 50 passes shrink 3e8 below 1e-6.
                m_pCS.NeutralAxisDepth = (depthLower + depthUpper) / 2;
                /* Bolts were calculated WITH steel */
                if (bWithSteel)
                {
                    // In steel-driven mode, a depth past the bolt distance moves the upper bound
                    // to dBolt. The continue goes to the loop test, which repeats because
                    // toleranceSuccess1 is still false.
                    if (dBolt - m_pCS.NeutralAxisDepth < 0)
                    {
                        depthUpper = dBolt;
                        continue;
                    }

                    if (!CalcUtils.AreEqual(dBolt, m_pCS.NeutralAxisDepth))
                    {
                        // Concrete strain comes from a straight strain line through zero at the
                        // neutral axis: -epsS · x / (dBolt − x). epsS = 0.002, dBolt = 200 and x =
                        // 50 give -0.002 · 50 / 150 ≈ -0.00067. A value below
                        // ConcreteUltimateStrain raises the lower bound to this depth.
                        m_pCS.ConcreteStrain = (-epsS * m_pCS.NeutralAxisDepth) / (dBolt - m_pCS.NeutralAxisDepth);
                        if (m_pCS.ConcreteStrain < m_pCS.ConcreteUltimateStrain)
                        {
                            depthLower = m_pCS.NeutralAxisDepth;
                            continue;
                        }
                    }
                    else
                    {
                        /* This means that the bolt force becomes 0, thus the normal
                     * force equilibrium can not be reached.
                     */
                        toleranceSuccess1 = true;
                        // The loop ends because toleranceSuccess1 is true, while m_bEquilibriumN
                        // stays false.
                        m_pCS.m_bEquilibriumN = false;
                        continue;
                    }
                }

                /* Calculate deformation of the steel from the concrete deformation */
                if (m_pCS.ConcreteStrain < 0)
                {
                    // Steel strain on the same straight line, using BoltTensionDistance: εc − εc ·
                    // d / x for negative strain and εc + εc · d / x for positive strain. εc =
                    // -0.001, d = 250 and x = 50 give -0.001 + 0.005 = 0.004. With εc = 0 neither
                    // branch runs, and SteelStrain keeps its previous value.
                    m_pCS.SteelStrain = m_pCS.ConcreteStrain - (m_pCS.ConcreteStrain * m_pCS.BoltTensionDistance / m_pCS.NeutralAxisDepth);
                }
                else if (m_pCS.ConcreteStrain > 0)
                {
                    m_pCS.SteelStrain = m_pCS.ConcreteStrain + (m_pCS.ConcreteStrain * m_pCS.BoltTensionDistance / m_pCS.NeutralAxisDepth);
                }
                /* The axial force equilbrium is calculated with updated deformation */
                concreteForce = m_pCS.NormalForcesinConcrete(ref m_nErrorCode);
                // Both force calls read the depth, concrete strain and steel strain set above.
                boltForce = m_pCS.NormalForcesinBolts();

                // Positive forceResidual means the internal forces exceed the design force. The lower
                // bound then moves to this depth; a negative forceResidual moves the upper bound
                // instead.
                forceResidual = concreteForce + boltForce - m_pCS.DesignNormalForce;
                // Ends on a small enough residual or a stalled depth. previousDepth starts at 0,
                // so on the first pass only the residual can end the loop, unless the midpoint is
                // within 1e-6 of 0.
                if (Math.Abs(forceResidual) <= forceTolerance || System.Math.Abs(previousDepth - m_pCS.NeutralAxisDepth) <= depthTolerance)
                {
                    /* Loop ends when equilibrium is found or no improvement is achieved */
                    toleranceSuccess1 = true;
                    m_pCS.m_bEquilibriumN = true;
                    // A stalled depth with a residual above 0.1 still ends the loop, but reports
                    // no equilibrium.
                    if (Math.Abs(previousDepth - m_pCS.NeutralAxisDepth) < depthTolerance && Math.Abs(forceResidual) > forceTolerance)
                    {
                        m_pCS.m_bEquilibriumN = false;
                    }
                    else if (Math.Abs(previousDepth - m_pCS.NeutralAxisDepth) < depthTolerance && Math.Abs(forceResidual) < forceTolerance)
                    {
                        m_pCS.m_bEquilibriumN = true;
                    }
                }
                else if (forceResidual > forceTolerance && depthTolerance < Math.Abs(previousDepth - m_pCS.NeutralAxisDepth))
                {
                    /* assign located X to previousDepth and depthLower*/
                    previousDepth = m_pCS.NeutralAxisDepth;
                    depthLower = m_pCS.NeutralAxisDepth;
                    toleranceSuccess1 = false;
                }
                else if (forceResidual < -forceTolerance && depthTolerance < Math.Abs(previousDepth - m_pCS.NeutralAxisDepth))
                {
                    /* assign located X to previousDepth and depthUpper*/
                    previousDepth = m_pCS.NeutralAxisDepth;
                    // previousDepth changes only in these two branches, so the stall test compares
                    // against the last depth that moved a bound.
                    depthUpper = m_pCS.NeutralAxisDepth;
                    toleranceSuccess1 = false;
                }
            } while (toleranceSuccess1 == false);
        }

        /// <summary>Berechnet die Platte, welche zugbeansprucht ist</summary>
        private void CalculateTensionForceOnly()
        {
            // Pure tension: each bolt takes an equal share of N, and its strain is force /
            // (m_ABolt · Es). N = 40000 on four bolts gives 10000 each; with m_ABolt = 100 and Es
            // = 210000 the strain is 10000 / 2.1e7 ≈ 4.8e-4. With no bolts the loop does nothing.
            for (int i = 0; i < m_pCS.m_arrBolts.Count; i++)
            {
                m_pCS.m_arrBolts[i].BoltForce = m_pCS.DesignNormalForce / m_pCS.m_arrBolts.Count;
                m_pCS.m_arrBolts[i].BoltStrain = m_pCS.m_arrBolts[i].BoltForce /
                    (m_pCS.m_arrBolts[i].m_ABolt * m_pCS.SteelModulus);
            }

            // The concrete carries nothing under pure tension.
            m_pCS.ConcreteStrain = 0;
        }

        /// <summary>Löscht alle Memberfunktionswerte</summary>
        private void ClearAll()
        {
            // Clears the result values first, then everything held by the model.
            ClearResults();
            m_pCS.ClearAll();
        }

        /// <summary>Löscht alle Wert, die immer vor neuer Berechnung gelöscht werden</summary>
        public void ClearResults()
        {
            // MainCalculation calls this at its start, so the error code and bolt results of a
            // previous run do not carry over.
            m_nErrorCode = CALCULATION_ERRORS_ENUM.E_NO_ERROR;
            m_pCS.ClearBoltsValues();
        }

        /// <summary>
        /// Copies the state MainCalculation left in m_pCS into pResult, clearing RSNedList first.
        /// </summary>
        public void GetResultsOfAnchorReactions(IResults pResult)
        {
            int i;
            CBoltCalc pBolt;
            int count = m_pCS.m_arrBolts.Count;

            pResult.RSNedList.Clear();
            for (i = 0; i < count; i++)
            {
                pBolt = m_pCS.m_arrBolts[i];
                // Bolt forces are held in N internally and listed divided by 1000, in kN, in bolt
                // order.
                pResult.RSNedList.Add(pBolt.BoltForce / 1000);
            }

            // Concrete values are filled only when the concrete strain is negative (compression);
            // otherwise they are set to zero.
            if (m_pCS.ConcreteStrain < 0)
            {
                // The strain is reported with its sign flipped and multiplied by 1000, and the
                // stress as -ε · Ec. ε = -0.0005 with Ec = 30000 gives RSEpsilonB = 0.5 and
                // RSSigmaB = 15.
                pResult.RSEpsilonB = -m_pCS.ConcreteStrain * 1000;
                pResult.RSSigmaB = -m_pCS.ConcreteStrain * m_pCS.ConcreteModulus;
                pResult.RSCompX = m_pCS.NeutralAxisDepth;
                pResult.RSNedCon = m_pCS.m_Ncres / 1000;
                // Resultant compression point relative to the anchor group midpoint, with y
                // measured the other way. A point at (120, 80) with the midpoint at (100, 100)
                // gives (20, 20).
                pResult.RSRCFPt = new Point(m_pCS.ResultantCompressionPoint.X - m_pCS.midAnchorGr.X, m_pCS.midAnchorGr.Y - m_pCS.ResultantCompressionPoint.Y);
            }
            else
            {
                pResult.RSEpsilonB = 0;
                pResult.RSSigmaB = 0;
                pResult.RSCompX = 0;
                pResult.RSRCFPt = new Point(0, 0);
            }

            /* Summary */
            pResult.RSNedGroup = 0;
            pResult.RSNedBoltMax = 0;
            double sum = 0, meanX = 0, meanY = 0;
            int acount = 0;

            // RSNedGroup and sum both add up the signed bolt forces. RSNedBoltMax starts at 0, so
            // it stays 0 when no bolt is in tension. Only bolts with a positive force count
            // towards the mean position.
            for (i = 0; i < pResult.RSNedList.Count; i++)
            {
                pResult.RSNedGroup = pResult.RSNedGroup + pResult.RSNedList[i];
                sum = sum + pResult.RSNedList[i];

                // bestimmung der groesten Kraft im Anker
                pResult.RSNedBoltMax = Math.Max(pResult.RSNedBoltMax, pResult.RSNedList[i]);

                if (pResult.RSNedList[i] > 0)
                {
                    // m_pCS.anchorPts is indexed in step with RSNedList, one point per bolt in the
                    // same order.
                    meanX += m_pCS.anchorPts[i].X;
                    meanY += m_pCS.anchorPts[i].Y;
                    acount++;
                }
            }

            // With no tensioned bolt, acount is 0 and both double divisions give NaN. The means
            // are read only in the non-zero-sum branch below.
            meanX = meanX / acount;
            meanY = meanY / acount;
            m_pCS.m_Nsres = pResult.RSNedGroup * 1000;      // nur zur Sicherheit nun nochmal neu berechnen
            // m_Nsres is rebuilt in N from the listed kN values, and MomentsByBolts is called
            // again before its moment values are read below.
            m_pCS.MomentsByBolts();

            if (!CalcUtils.AreEqual(sum, 0))  //nur bei Zugkraft im Anker -> Punktlast
            {
                // The tension resultant point is the bolt moments divided by the bolt resultant:
                // (−m_Msresy / N, SteelMomentX / N). The eccentricities are this point minus the
                // mean position of the tensioned bolts.
                pResult.RSRTFPt = new Point(
                    -m_pCS.m_Msresy / m_pCS.m_Nsres,
                    m_pCS.SteelMomentX / m_pCS.m_Nsres);
                pResult.RSeNx = pResult.RSRTFPt.X - meanX;   //Angriffsexzentrizitäten der Schrauben
                pResult.RSeNy = pResult.RSRTFPt.Y - meanY;   //Angriffsexzentrizitäten der Schrauben
            }
            else
            {
                // Without any net bolt force, there is no tension resultant, so the point and
                // eccentricities are zero.
                pResult.RSeNx = 0;
                pResult.RSeNy = 0;
                pResult.RSRTFPt = new Point(0, 0);
            }
        }


        /// <summary>Belastungen und Geometrie in die internen Membervariablen übergeben. Die Lasten
        /// werden dabei in N bzw. Nmm umgerechnet und stehen so der Berechnungsfunktion zur Verfügung</summary>
        public void Initialize(IPosition Position, IDesignLoad activLoad, Point midAnchorGr, Point cgAnchorGr)
        {
            try
            {
                // Loads smaller than 1e-6 in magnitude count as zero when the bending case is
                // chosen.
                double eps = 0.000001;

                // Starts as a zero-size rectangle at the first anchor point and grows by Union to
                // include every point; index 0 requires at least one anchor point.
                anchorRC = new Rect(Position.Geometry.AnchorPts[0], Position.Geometry.AnchorPts[0]);
                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    anchorRC.Union(Position.Geometry.AnchorPts[i]);
                }

                // Kept so that CalculateEquilibriumM can rebuild the bolts for every new angle.
                AnchorPts = new List<Point>();
                AnchorPts.AddRange(Position.Geometry.AnchorPts);

                var dTheta = 0.0;

                // Material values are set on every call; ConcreteUltimateStrain also bounds the
                // strain search in CalculateEquilibriumM.
                m_pCS.ConcreteModulus = 30000;
                m_pCS.ConcreteUltimateStrain = -0.1;
                m_pCS.SteelModulus = 210000;
                m_pCS.DesignNormalForce = activLoad.Nd[Pointload.N];
                // Lever arms of N from the anchor group midpoint to its centre of gravity, with y
                // negated. CalculateEquilibriumM derives the same overturning moments again from
                // the values stored here.
                var xCord = cgAnchorGr.X - midAnchorGr.X;
                var yCord = -(cgAnchorGr.Y - midAnchorGr.Y);

                var MxaxisRes = activLoad.Mx[PointMoment.Nmm];
                var MyaxisRes = activLoad.My[PointMoment.Nmm];

                var overturningResX = activLoad.Mx[PointMoment.Nmm] -
                    (activLoad.Nd[Pointload.N] * yCord);

                var overturningResY = activLoad.My[PointMoment.Nmm] +
                    (activLoad.Nd[Pointload.N] * xCord);

                m_pCS.MomentX = MxaxisRes;
                m_pCS.MomentY = MyaxisRes;

                // The design moment is the vector length of Mx and My, without the N contribution:
                // Mx = 3e6 and My = 4e6 give 5e6.
                m_pCS.DesignMoment = Math.Sqrt(Math.Pow(MxaxisRes, 2) + Math.Pow(MyaxisRes, 2));
                m_pCS.midAnchorGr = midAnchorGr;
                m_pCS.cgAnchorGr = cgAnchorGr;

                /* Init: This means no external loads*/
                if ((Math.Abs(MxaxisRes) < eps) && (Math.Abs(MyaxisRes) < eps) &&
                    (Math.Abs(overturningResX) < eps) && (Math.Abs(overturningResY) < eps))
                {
                    // No bending acts and N has no lever arm, so MainCalculation handles N alone.
                    nBiegemoment = -1;
                    dTheta = 0;
                }
                else if ((Math.Abs(overturningResX) < eps) && (Math.Abs(overturningResY) > eps))
                {
                    /* Bending around Y-Axis*/
                    nBiegemoment = 1;
                    // Only the y component remains, so the angle points straight up or down: π/2
                    // or 3π/2 by sign.
                    dTheta = overturningResY > 0 ? (Math.PI / 2) :
                        (3 * Math.PI / 2);
                }
                else if ((Math.Abs(overturningResX) > eps) && (Math.Abs(overturningResY) < eps))
                {
                    /* Bending around X-Axis*/
                    nBiegemoment = 0;
                    // Only the x component remains, so the angle is 0 or π by sign.
                    dTheta = overturningResX > 0 ? 0 : Math.PI;
                }
                else
                {
                    /* Bending combined*/
                    nBiegemoment = 2;
                    // Combined bending uses the quadrant-corrected arctangent. For example, X =
                    // 1e6 and Y = -1e6 give -π/4 + 2π = 7π/4.
                    dTheta = Math.Atan(overturningResY / overturningResX);
                    if (overturningResY > 0 && overturningResX < 0)
                        dTheta += Math.PI;
                    else if (overturningResY < 0 && overturningResX > 0)
                        dTheta += 2 * Math.PI;
                    else if (overturningResY < 0 && overturningResX < 0)
                        dTheta += Math.PI;
                }

                // Negative edge distances are clamped to 0. Anchors spanning (0, 0) to (100, 80)
                // with R1 = 50 and R2 = 40 give Rect(-50, -40, 200, 160).
                PlateRC = new Rect(
                    anchorRC.Left - Math.Max(0, Position.Geometry.R1[Linear.mm]),
                    anchorRC.Top - Math.Max(0, Position.Geometry.R2[Linear.mm]),
                    anchorRC.Width + (2 * Math.Max(0, Position.Geometry.R1[Linear.mm])),
                    anchorRC.Height + (2 * Math.Max(0, Position.Geometry.R2[Linear.mm])));

                // Geometry is placed at the load angle: vertices first, then the bolts are cleared
                // and one bolt per anchor point is added.
                m_pCS.AddVertex(PlateRC, dTheta);
                m_pCS.ClearBolts();

                // The anchor's AS value is used for every bolt, here and in every later rebuild.
                mDAbs = Position.GarsarixAnchor.AS;

                for (int i = 0; i < Position.Geometry.AnchorPts.Count; i++)
                {
                    m_pCS.AddBolt(mDAbs, Position.Geometry.AnchorPts[i], dTheta);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>Hauptberechnungsroutine</summary>
        public void MainCalculation()
        {
            try
            {
                ClearResults();
                m_pCS.ClearBoltsValues();

                /* Größten Ankerabstand bestimmen */
                for (int i = 0; i < m_pCS.m_arrBolts.Count; i++)
                {
                    // BoltTensionDistance takes the largest BoltDistance whenever that exceeds its
                    // current value. CalculateEquilibriumN uses it to derive the steel strain.
                    if (m_pCS.m_arrBolts[i].BoltDistance > m_pCS.BoltTensionDistance)
                    {
                        m_pCS.BoltTensionDistance = m_pCS.m_arrBolts[i].BoltDistance;
                    }
                }

                /* Without N and M*/
                if ((Math.Abs(m_pCS.DesignMoment) < CalcUtils.DOUBLE_ZERO) &&
                    (Math.Abs(m_pCS.DesignNormalForce) < CalcUtils.DOUBLE_ZERO))
                {
                    // With no load, nothing is computed and the error code reports the case.
                    m_pCS.ClearBoltsValues();
                    m_nErrorCode = CALCULATION_ERRORS_ENUM.E_NO_EXTERN_FORCES;
                }
                /* M = 0 and N != 0*/
                else if ((Math.Abs(m_pCS.DesignMoment) < CalcUtils.DOUBLE_ZERO) &&
                        (Math.Abs(m_pCS.DesignNormalForce) > 0) && (nBiegemoment < 0))
                {
                    // The pure axial case also requires nBiegemoment to be -1, meaning N produces
                    // no overturning moment either. N ≤ 0 is treated as compression and N > 0 as
                    // tension.
                    if (m_pCS.DesignNormalForce <= 0)
                    {
                        CalculateCompressionForceOnly();
                    }
                    else
                    {
                        CalculateTensionForceOnly();
                    }
                }
                else if ((Math.Abs(m_pCS.DesignMoment) > 0) || (nBiegemoment >= 0))
                {
                    // Any moment, or an N with a lever arm (nBiegemoment 0, 1 or 2 while
                    // DesignMoment is 0), goes to the full equilibrium search.
                    CalculateEquilibriumM();
                }
            }
            catch (Exception ex)
            {
                // Rewrapped with the same message and inner exception, so the NoEquilibrium text
                // from CalculateEquilibriumM reaches the caller.
                throw new Exception(ex.Message, ex.InnerException);
            }
        }
        #endregion
    }
}
