/*
 * Holds the result records of a set of anchor design checks. Each class stores the values of one
 * check, a utilization Beta, a Relevant flag and a Comment. IsFailed turns Relevant and Beta into
 * pass or fail. A Beta of exactly 1.0 passes, anything above fails, and a check that is not
 * relevant never fails. Clear returns an object to a not-relevant, zeroed state so it can be
 * filled again. Classes that hold arrays create four-entry arrays once in the constructor, and
 * Clear zeroes them in place, so array references a caller already holds remain the live arrays.
 */
using SellaVia;
using SellaVia.Data;

using GARSARIX.Contracts;

namespace GARSARIX.Project
{
    /// <summary>
    /// Blow-out check kept per entry: each quantity is a four-entry array, and GammaMc is the only
    /// scalar among the numeric values.
    /// </summary>
    public class BlowOutFailure : IBlowOutFailure
    {
        public bool Relevant
        {
            get;
            set;
        }

        public double[] Nedcb
        {
            get;
            set;
        }

        public double[] NRkcb
        {
            get;
            set;
        }

        public double[] NRkcb0
        {
            get;
            set;
        }

        public double GammaMc
        {
            get;
            set;
        }

        public double[] A_cN
        {
            get;
            set;
        }

        public double[] A_cN0
        {
            get;
            set;
        }

        public double[] Psi_snb
        {
            get;
            set;
        }

        public double[] Psi_gnb
        {
            get;
            set;
        }

        public double[] Psi_ecnb
        {
            get;
            set;
        }

        public double[] Psi_ucrn
        {
            get;
            set;
        }

        /// <summary>
        /// Utilization per entry. IsFailed scans all of them, so a single entry above 1.0 decides
        /// the outcome whatever the others hold.
        /// </summary>
        public double[] Beta
        {
            get;
            set;
        }

        public string Comment
        {
            get;
            set;
        }

        /// <summary>
        /// Any one entry above 1.0 fails the whole check, and exactly 1.0 passes. For example, Beta
        /// {0.4, 1.05, 0, 0} fails, while {1.0, 1.0, 0.9, 0} passes. If Relevant is false, the
        /// array is not read at all.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant)
                {
                    foreach(double beta in Beta)
                    {
                        if (beta > 1.0) return true;
                    }
                    return false;
                }
                else return false;
            }
        }

        /// <summary>
        /// Writes zeros into the existing arrays rather than allocating new ones, so callers
        /// holding an array see the zeros. It writes indices 0 to 3 only, so an array shorter than
        /// four that was set through a property makes SetValue throw IndexOutOfRangeException, and
        /// entries past index 3 in a longer one are left as they were.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            for (int i = 0; i < 4; i++) this.Beta.SetValue(0.0, i);
            this.Comment = "";

            for (int i = 0; i < 4; i++) this.Nedcb.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.NRkcb.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.NRkcb0.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.A_cN.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.A_cN0.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_snb.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_gnb.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_ecnb.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_ucrn.SetValue(0.0, i);
            // GammaMc is a single value for all entries, so it is reset once rather than per
            // index.
            this.GammaMc = 0.0;
        }

        /// <summary>
        /// Allocates every array at four zero entries. Relevant starts false and GammaMc at 0, but
        /// Comment stays null until Clear or a caller sets it, whereas Clear leaves it as an empty
        /// string.
        /// </summary>
        public BlowOutFailure()
        {
            this.Nedcb = new double[4];
            this.NRkcb = new double[4];
            this.NRkcb0 = new double[4];
            this.A_cN = new double[4];
            this.A_cN0 = new double[4];
            this.Psi_snb = new double[4];
            this.Psi_gnb = new double[4];
            this.Psi_ecnb = new double[4];
            this.Psi_ucrn = new double[4];
            this.Beta = new double[4];
        }


    }

    /// <summary>
    /// Steel shear check kept as single values, with both with-lever and no-lever variants of the
    /// resistance and partial factor stored side by side.
    /// </summary>
    public class SteelShearFailure : ISteelShearFailure
    {
        public bool Relevant
        {
            get;
            set;
        }

        public double Lever
        {
            get;
            set;
        }

        public double Veds
        {
            get;
            set;
        }

        public double VRks
        {
            get;
            set;
        }

        public double VRks_nolever
        {
            get;
            set;
        }

        public double MRks0
        {
            get;
            set;
        }

        public double MRks
        {
            get;
            set;
        }

        public double Neds
        {
            get;
            set;
        }

        public double Nrds
        {
            get;
            set;
        }

        public double AlphaM
        {
            get;
            set;
        }

        public double GammaMs
        {
            get;
            set;
        }
        public double GammaMs_nolever
        {
            get;
            set;
        }

        /// <summary>
        /// The one value IsFailed compares with 1.0. The shear and moment values above are stored
        /// with it but are not read by this class.
        /// </summary>
        public double Beta
        {
            get;
            set;
        }

        public string Comment
        {
            get;
            set;
        }

        public bool IsFailed
        {
            get {
                // Fails only when relevant and Beta is above 1.0. The && binds tighter than ||, so
                // the condition reads as (relevant and Beta <= 1.0) or not relevant. For example,
                // Beta 1.0 passes and 1.01 fails.
                if (this.Relevant && this.Beta <= 1.0 || this.Relevant == false)
                    return false;
                else
                    return true;
            }
        }

        /// <summary>
        /// Assigns zero to every numeric value and an empty string to Comment. A cleared object is
        /// not relevant, so IsFailed reports false until Relevant is set again.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0.0;
            this.Comment = "";
            this.Lever = 0.0;
            this.Veds = 0.0;
            this.VRks_nolever = 0.0;
            this.VRks = 0.0;
            this.MRks0 = 0.0;
            this.MRks = 0.0;
            this.Neds = 0.0;
            this.Nrds = 0.0;
            this.AlphaM = 0.0;
            this.GammaMs = 0.0;
            this.GammaMs_nolever = 0.0;
        }

        /// <summary>
        /// Sets nothing, so every number starts at 0, Relevant at false and Comment at null until
        /// Clear or the caller assigns them.
        /// </summary>
        public SteelShearFailure()
        {

        }
    }


    /// <summary>
    /// Concrete edge check that combines per-entry arrays with scalars. Beta, read at DecisiveCase,
    /// together with the scalar Beta_Vh decides failure. VRdmin, SumVed, VRdh, VRdhM and A3 are
    /// single values for the whole check.
    /// </summary>
    public class ConcreteEdgeFailure : IConcreteEdgeFailure
    {
        /// <summary>
        /// Every array gets four zero entries here. Clear later zeroes the same arrays in place, so
        /// the sizes set here are the ones Clear relies on.
        /// </summary>
        public ConcreteEdgeFailure()
        {
            this.Ved = new double[4];
            this.VRkc = new double[4];
            this.VRkc2 = new double[4];
            this.VRkcp2 = new double[4];
            this.VRkc0 = new double[4];
            this.A_cV = new double[4];
            this.A_cV0 = new double[4];
            this.Alpha_v = new double[4];
            this.C_1 = new double[4];
            this.C1 = new double[4];
            this.C2 = new double[4];
            this.Hc = new double[4];
            this.EcV = new double[4];
            this.Beta_v = new double[4];
            this.Psi_sv = new double[4];
            this.Psi_hv = new double[4];
            this.Psi_ecv = new double[4];
            this.Psi_rev = new double[4];
            this.Psi_alphav = new double[4];
            this.Beta = new double[4];
            // -1 means no decisive case yet; IsFailed treats any value outside 0..3 as not failed.
            this.DecisiveCase = -1;
            // K9 starts at 1.7 here, and Clear does not reset it, so a value set later survives a
            // reset.
            this.K9 = 1.7;
        }

        public bool Relevant
        {
            get;
            set;
        }

        public double[] Ved
        {
            get;
            set;
        }

        public double[] VRkc
        {
            get;
            set;
        }
        public double[] VRkc2
        {
            get;
            set;
        }
        public double[] VRkcp2
        {
            get;
            set;
        }
        public double[] VRkc0
        {
            get;
            set;
        }

        public double GammaMce
        {
            get;
            set;
        }

        public double[] A_cV
        {
            get;
            set;
        }

        public double[] A_cV0
        {
            get;
            set;
        }

        public double[] Alpha_v
        {
            get;
            set;
        }

        public double Dnom
        {
            get;
            set;
        }
        public double Lf
        {
            get;
            set;
        }
        public double[] C_1
        {
            get;
            set;
        }

        public double[] C1
        {
            get;
            set;
        }

        public double[] C2
        {
            get;
            set;
        }

        public double[] Hc
        {
            get;
            set;
        }

        public double[] EcV
        {
            get;
            set;
        }

        public double[] Beta_v
        {
            get;
            set;
        }

        public double[] Psi_sv
        {
            get;
            set;
        }

        public double[] Psi_hv
        {
            get;
            set;
        }

        public double[] Psi_ecv
        {
            get;
            set;
        }

        public double[] Psi_rev
        {
            get;
            set;
        }

        public double[] Psi_alphav
        {
            get;
            set;
        }

        /// <summary>
        /// Utilization per entry. Unlike the blow-out check, only the entry picked by DecisiveCase
        /// affects IsFailed, and the others can exceed 1.0 without failing the check.
        /// </summary>
        public double[] Beta
        {
            get;
            set;
        }
        /// <summary>
        /// Index into Beta of the governing entry. Only 0 to 3 is read, matching the four-entry
        /// arrays, and any other value makes IsFailed return false.
        /// </summary>
        public int DecisiveCase
        {
            get;
            set;
        }

        public double K9
        {
            get;
            set;
        }

        public double VRdmin
        {
            get;
            set;
        }

        public double SumVed
        {
            get;
            set;
        }

        public double VRdh
        {
            get;
            set;
        }

        public double VRdhM
        {
            get;
            set;
        }

        /// <summary>
        /// Scalar utilization that IsFailed checks alongside the decisive entry, so it can fail the
        /// check even when every Beta entry is at or below 1.0.
        /// </summary>
        public double Beta_Vh
        {
            get;
            set;
        }

        public double A3
        {
            get;
            set;
        }

        /// <summary>
        /// Neither the constructor nor Clear assigns this flag, so it starts false and keeps any
        /// later value across a Clear. IsFailed does not read it.
        /// </summary>
        public bool UnconservativeCase
        {
            get;
            set;
        }

        public string Comment
        {
            get;
            set;
        }

        /// <summary>
        /// Reads one array entry plus Beta_Vh. For example, Beta {1.2, 0.5, 0, 0} with DecisiveCase
        /// 1 and Beta_Vh 0.9 passes, because entry 1 is 0.5, while the same data with DecisiveCase
        /// 0 fails on 1.2.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if(Relevant == true)
                {
                    // This range guard stops the -1 start value, or any other index outside the
                    // array, from throwing on the Beta access below.
                    if (DecisiveCase < 0 || DecisiveCase > 3) return false;
                    // Beta_Vh is checked alongside the decisive case, so either ratio above 1.0
                    // fails the check. A ratio of exactly 1.0 passes.
                    if (Beta[DecisiveCase] > 1.0 || Beta_Vh > 1.0) return true;
                    return false;
                }
                else return false;
            }
        }

        /// <summary>
        /// Zeroes the arrays in place and resets the scalars, with the same four-entry assumption
        /// as the blow-out Clear: a shorter array assigned through a property makes SetValue throw.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            for (int i = 0; i < 4; i++) this.Beta.SetValue(0.0, i);
            this.Comment = "";
            
            for (int i = 0; i < 4; i++) this.Ved.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.VRkc.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.VRkc2.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.VRkcp2.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.VRkc0.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.A_cV.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.A_cV0.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Alpha_v.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.C_1.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.C1.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.C2.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Hc.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.EcV.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Beta_v.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_sv.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_hv.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_ecv.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_rev.SetValue(0.0, i);
            for (int i = 0; i < 4; i++) this.Psi_alphav.SetValue(0.0, i);
            this.GammaMce = 0.0;
            this.Dnom = 0.0;
            this.VRdmin = 0.0;
            this.SumVed = 0.0;
            this.VRdh = 0.0;
            this.VRdhM = 0.0;
            this.Beta_Vh = 0.0;
            this.A3 = 0.0;
            this.Lf = 0.0;
            // Reset to -1, matching the constructor, so IsFailed reports no failure until a
            // decisive case 0..3 is set again.
            this.DecisiveCase = -1;
        }
    }

    /// <summary>
    /// Pry-out check, with the concrete cone values its resistance is built from.
    /// </summary>
    public class ConcretePrayOutFailure : IConcretePrayOutFailure
    {
        public bool Relevant { get; set; }

        public double Vedcp { get; set; }
        public double VRkcp { get; set; }
        public double GammaMcp { get; set; }
        public double NRkc { get; set; }
        public double K3 { get; set; }
        public double Evc1 { get; set; }
        public double Evc2 { get; set; }
        public double Psi_evc1 { get; set; }
        public double Psi_evc2 { get; set; }
        public double NRkc0 { get; set; }
        public double A_cN { get; set; }
        public double A_cN0 { get; set; }
        public double C_crN { get; set; }
        public double S_crN { get; set; }
        public double Cmin { get; set; }
        public double Psi_sn { get; set; }
        public double Psi_ren { get; set; }
        public double Hef { get; set; }

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                // For example, Beta 1 passes because the test is at most 1, Beta 1.0001 fails, and
                // with Relevant false any Beta, even 5, passes.
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        /// <summary>
        /// Every value here is a scalar, so resetting means plain zero assignments with no array
        /// writes. Comment becomes empty rather than null.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Vedcp = 0;
            this.VRkcp = 0;
            this.GammaMcp = 0;
            this.NRkc = 0;
            this.K3 = 0;
            this.Evc1 = 0;
            this.Evc2 = 0;
            this.Psi_evc1 = 0;
            this.Psi_evc2 = 0;
            this.NRkc0 = 0;
            this.A_cN = 0;
            this.A_cN0 = 0;
            this.C_crN = 0;
            this.S_crN = 0;
            this.Cmin = 0;
            this.Psi_sn = 0;
            this.Psi_ren = 0;
            this.Hef = 0;
        }
    }

    /// <summary>
    /// Combined tension and shear check for steel failure.
    /// </summary>
    public class CombinedTensionShearSteelFailure : ICombinedTensionShearSteelFailure
    {
        public bool Relevant { get; set; }

        public double NBeta { get; set; }
        public double VBeta { get; set; }
        public double Alpha { get; set; }

        /// <summary>
        /// IsFailed reads only this value. NBeta, VBeta and Alpha are stored next to it but are not
        /// combined by this class, so the caller must set Beta itself.
        /// </summary>
        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        /// <summary>
        /// Resets the three parts and the result together, so a cleared object carries no stale
        /// partial utilizations.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.NBeta = 0;
            this.VBeta = 0;
            this.Alpha = 0;
        }
    }

    /// <summary>
    /// Combined tension and shear check for the failure modes other than steel.
    /// </summary>
    public class CombinedTensionShearOtherFailure : ICombinedTensionShearOtherFailure
    {
        public bool Relevant { get; set; }

        public double NBeta { get; set; }
        public double VBeta { get; set; }
        public double Alpha { get; set; }

        /// <summary>
        /// As in the steel variant, only this value decides IsFailed, and NBeta, VBeta and Alpha
        /// are not read by the class.
        /// </summary>
        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        /// <summary>
        /// Leaves Relevant false, so the check reports not failed until a caller marks it relevant
        /// again.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.NBeta = 0;
            this.VBeta = 0;
            this.Alpha = 0;
        }
    }

    /// <summary>
    /// Steel failure of the tension supplementary reinforcement.
    /// </summary>
    public class ReinforcementInTensionSteelFailure : IReinforcementInTensionSteelFailure
    {
        public bool Relevant { get; set; }

        public double Nedre { get; set; }
        public double NRkre { get; set; }
        public double GammaMsre { get; set; }
        public double Ds { get; set; }
        public double As { get; set; }
        public double Fyk { get; set; }
        /// <summary>
        /// A count stored as an int. Clear sets it to 0 and no code here reads it.
        /// </summary>
        public int LegNum { get; set; }

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        /// <summary>
        /// Zeroes the numbers, clears LegNum and empties Comment. Without an explicit constructor,
        /// Comment is null until this runs.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Nedre = 0;
            this.NRkre = 0;
            this.GammaMsre = 0;
            this.Ds = 0;
            this.As = 0;
            this.Fyk = 0;
            this.LegNum = 0;
        }
    }

    /// <summary>
    /// Anchorage failure of the tension supplementary reinforcement.
    /// </summary>
    public class ReinforcementInTensionAnchorageFailure : IReinforcementInTensionAnchorageFailure
    {
        public bool Relevant { get; set; }

        public double Neda { get; set; }
        public double NRda { get; set; }
        public double Fbd { get; set; }
        public double Ds { get; set; }
        public double DH { get; set; }
        public double R { get; set; }
        public double L1 { get; set; }
        public double Alpha { get; set; }
        public double Lbrqd { get; set; }
        public double Fyk { get; set; }
        public double Asrqd { get; set; }
        public double As { get; set; }
        public int LegNum { get; set; }
        /// <summary>
        /// Stored next to Beta, but IsFailed never looks at it, so this flag alone does not make
        /// the check fail.
        /// </summary>
        public bool LdbTooLong { get; set; }

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        /// <summary>
        /// Resets the bool flag to false along with the numbers, so a reused object does not keep a
        /// flag from an earlier run.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Neda = 0;
            this.NRda = 0;
            this.Fbd = 0;
            this.Ds = 0;
            this.DH = 0;
            this.R = 0;
            this.L1 = 0;
            this.Alpha = 0;
            this.Lbrqd = 0;
            this.Fyk = 0;
            this.Asrqd = 0;
            this.As = 0;
            this.LegNum = 0;
            this.LdbTooLong = false;
        }
    }

    /// <summary>
    /// Steel failure of the shear supplementary reinforcement at one edge.
    /// </summary>
    public class ReinforcementInShearSteelFailure : IReinforcementInShearSteelFailure
    {
        public bool Relevant { get; set; }

        public double VEd { get; set; }
        public double NEdre { get; set; }
        public double NRkre { get; set; }
        public double GammaMsre { get; set; }
        public double Ds { get; set; }
        public double C1 { get; set; }
        public double Fyk { get; set; }
        public double k6 { get; set; }
        public int LegNum { get; set; }
        /// <summary>
        /// Clear resets this to 0, so after Clear it cannot be told apart from an Edge of 0 that a
        /// caller set.
        /// </summary>
        public int Edge { get; set; }

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                // Edge, LegNum and the force values do not enter this test. Only Relevant and Beta
                // do.
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.VEd = 0;
            this.NEdre = 0;
            this.NRkre = 0;
            this.GammaMsre = 0;
            this.Ds = 0;
            this.C1 = 0;
            this.Fyk = 0;
            this.k6 = 0;
            this.LegNum = 0;
            this.Edge = 0;
        }
    }

    /// <summary>
    /// Anchorage failure of the shear supplementary reinforcement.
    /// </summary>
    public class ReinforcementInShearAnchorageFailure : IReinforcementInShearAnchorageFailure
    {
        public bool Relevant { get; set; }

        public double Fbd { get; set; }
        public double Ds { get; set; }
        public double Alpha { get; set; }
        public double Lbrqd { get; set; }
        public double Fyk { get; set; }
        public double Asrqd { get; set; }
        public double As { get; set; }
        public int LegNum { get; set; }
        /// <summary>
        /// As in the tension anchorage check, IsFailed ignores this flag.
        /// </summary>
        public bool LdbTooLong { get; set; }

        public double Beta { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Fails only when relevant and Beta is above 1.
        /// </summary>
        public bool IsFailed
        {
            get
            {
                if (Relevant == true && Beta <= 1 || Relevant == false) return false;
                else return true;
            }
        }

        /// <summary>
        /// Resets every field, including the count and the flag, to its zero or false default, and
        /// Comment to an empty string.
        /// </summary>
        public void Clear()
        {
            this.Relevant = false;
            this.Beta = 0;
            this.Comment = "";
            this.Fbd = 0;
            this.Ds = 0;
            this.Alpha = 0;
            this.Lbrqd = 0;
            this.Fyk = 0;
            this.Asrqd = 0;
            this.As = 0;
            this.LegNum = 0;
            this.LdbTooLong = false;
        }
    }
}
