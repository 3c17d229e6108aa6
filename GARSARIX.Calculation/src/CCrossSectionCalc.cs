/*
 * Holds a rectangular section's geometry, material constants and rows of bolts. From a set
 * compression strain m_epsC and depth m_X, it sums the axial forces that concrete and bolts carry
 * and their moments about m_dCOG. Callers fill the inputs and add bolts with AddBolt. They then
 * set m_epsC, m_X and m_dCOG before calling the force and moment methods. NormalForcesinBolts
 * stores a strain and force in each bolt, and MomentsByBolts reads those stored forces, so it must
 * follow NormalForcesinBolts for the same state; both concrete methods write m_epsCt when the
 * whole depth is compressed.
 */
using SellaVia.Log;
using System.Collections.Generic;

namespace GARSARIX.Calculation
{
    /// <summary>
    /// To calculate equilibrium of cross-section forces and moments under a given curvature Kappa.
    /// </summary>
    internal class CCrossSectionCalc
    {
        /// <summary>
        /// Width
        /// </summary>
        public double m_b;

        /// <summary>
        /// Height
        /// </summary>
        public double m_h;

        /// <summary>
        /// 混凝土极限压应变
        /// </summary>
        public double m_epsCu;

        /// <summary>
        /// 混凝土屈服应变
        /// </summary>
        public double m_epsCy;

        /// <summary>
        /// 混凝土弹性模量
        /// </summary>
        public double m_Ec;

        /// <summary>
        /// 混凝土抗压强度
        /// </summary>
        public double m_fc;

        /// <summary>
        /// 钢筋极限拉应变
        /// </summary>
        public double m_epsSu;

        /// <summary>
        /// 钢筋弹性模量
        /// </summary>
        public double m_Es;

        /// <summary>
        /// 初始弯矩
        /// </summary>
        public double m_Md;

        /// <summary>
        /// 初始轴力
        /// </summary>
        public double m_Nd;

        /// <summary>
        /// 钢筋集合
        /// </summary>
        public List<CBoltCalc> m_arrBolts;

        /// <summary>
        /// 最外排钢筋距离截面顶部绝对坐标值（单位：m）
        /// </summary>
        public double m_dbt;

        /// <summary>
        /// The strain of outermost Bolt
        /// </summary>
        public double m_epsSt;

        /// <summary>
        /// 受压区高度
        /// </summary>
        public double m_X;

        /// <summary>
        /// (受压区最大）混凝土压应变
        /// </summary>
        public double m_epsC;

        /// <summary>
        /// 混凝土拉伸区最大应变
        /// </summary>
        public double m_epsCt;

        /// <summary>
        /// 曲率
        /// </summary>
        public double m_Kappa;

        /// <summary>
        /// whether normal equilibrium or not
        /// </summary>
        public bool m_bEquilibriumN;

        /// <summary>
        /// whether moment equilibrium or not
        /// </summary>
        public bool m_bEquilibriumM;

        /// <summary>
        /// Moment resistance
        /// </summary>
        public double m_Mu;

        /// <summary>
        /// Normal force resist of concrete
        /// </summary>
        public double m_Nuc;

        /// <summary>
        /// Normal force resist of bolts in total
        /// </summary>
        public double m_Nut;

        /// <summary>
        /// Depth of the moment axis, measured from the top like BoltDistance; every lever arm in
        /// the moment methods is a distance minus this value.
        /// </summary>
        public double m_dCOG;

        /// <summary>
        /// Zeroes every number and creates an empty bolt list, so AddBolt works straight after
        /// construction.
        /// </summary>
        public CCrossSectionCalc()
        {
            m_b = 0;
            m_h = 0;
            m_epsCu = 0;
            m_epsCy = 0;
            m_Ec = 0;
            m_fc = 0;
            m_epsSu = 0;
            m_Es = 0;
            m_Md = 0;
            m_Nd = 0;
            m_arrBolts = new List<CBoltCalc>();
            m_dbt = 0;
            m_epsSt = 0;
            m_X = 0;
            m_epsC = 0;
            m_epsCt = 0;
            m_Kappa = 0;
            m_bEquilibriumN = false;
            m_bEquilibriumM = false;
            m_Mu = 0;
            m_Nuc = 0;
            m_Nut = 0;
            m_dCOG = 0;
        }

        /// <summary>
        /// 添加一排钢筋
        /// </summary>
        /// <param name="dAbolt">被添加钢筋面积</param>
        /// <param name="dBolt">钢筋距离截面顶部的绝对坐标值</param>
        public int AddBolt(double dAbolt, double dBolt)
        {
            // Each call appends a new row even if one at the same distance exists; the returned
            // value is the new row count, e.g. 3 after the third call.
            CBoltCalc oBolt = new CBoltCalc();

            oBolt.m_ABolt = dAbolt;
            oBolt.BoltDistance = dBolt;
            m_arrBolts.Add(oBolt);
            return m_arrBolts.Count;
        }

        /// <summary>
        /// 重置截面计算参数
        /// </summary>
        public void ClearAll()
        {
            m_fc = 0;
            m_Ec = 0;
            m_epsCy = 0;
            m_epsCu = 0;
            m_h = 0;
            m_b = 0;
            m_Nd = 0;
            m_Md = 0;
            m_Es = 0;
            m_epsSu = 0;
            m_Kappa = 0;
            m_epsCt = 0;
            m_epsC = 0;
            m_X = 0;
            m_epsSt = 0;
            m_dbt = 0;
            m_dCOG = 0;
            m_Nut = 0;
            m_Nuc = 0;
            m_Mu = 0;
            m_bEquilibriumM = false;
            m_bEquilibriumN = false;
            // The bolt list itself is kept and emptied, not replaced, so references to m_arrBolts
            // still point at the same list.
            ClearBolts();
        }

        /// <summary>
        /// 清空截面钢筋
        /// </summary>
        public void ClearBolts()
        {
            m_arrBolts.Clear();
        }

        /// <summary>
        /// 清零截面钢筋的应变值和轴力
        /// </summary>
        public void ClearBoltsValues()
        {
            // Keeps the rows and their areas but drops strains and forces left from an earlier
            // strain state.
            for (int i = 0; i < m_arrBolts.Count; i++)
            {
                m_arrBolts[i].BoltForce = 0;
                m_arrBolts[i].BoltStrain = 0;
            }
        }

        /// <summary>
        /// 在给定曲率条件下，所有钢筋带来的内力组对截面形心轴的弯矩
        /// </summary>
        public double MomentsByBolts()
        {
            double dMoments = 0;

            for (int i = 0; i < m_arrBolts.Count; i++)
            {
                // Uses the forces stored by the last NormalForcesinBolts call; a bolt below the
                // axis with a tensile (positive) force gives a positive term.
                dMoments += (m_arrBolts[i].BoltDistance - m_dCOG) * m_arrBolts[i].BoltForce;
            }


            return dMoments;
        }

        /// <summary>
        /// 在给定曲率条件下，截面混凝土对截面形心轴的弯矩
        /// </summary>
        public double MomentsByConcrete(ref CALCULATION_ERRORS_ENUM nErrorCode)
        {
            double dMoments = 0;
            double fTc = 0;
            double dMtc = 0;

            double dnc = 0;
            double dmc = 0;

            // Only negative strain counts as concrete compression, so zero or positive m_epsC
            // gives no concrete moment.
            if (this.m_epsC >= 0.0)
            {
                dMoments = 0;
            }
            else
            {
                if (this.m_X > this.m_h)
                {
                    // The whole depth is compressed, and the bottom strain is m_epsC(1 - h/X);
                    // e.g. m_epsC=-0.002, X=0.5, h=0.4 gives -0.0004.
                    this.m_epsCt = this.m_epsC - this.m_h / this.m_X * this.m_epsC;
                    // The stress block is split into a triangle above the bottom strain, acting at
                    // h/3 from the top, and a uniform rectangle at the bottom strain, acting at
                    // h/2.
                    fTc = 1.0 / 2.0 * (this.m_epsC - this.m_epsCt) * this.m_Ec * this.m_b * this.m_h;
                    dMtc = this.m_epsCt * this.m_Ec * this.m_b * this.m_h;
                    dnc = this.m_h / 3.0 - this.m_dCOG;
                    dmc = this.m_h / 2.0 - this.m_dCOG;
                    dMoments = fTc * dnc + dMtc * dmc;
                }
                else
                {
                    // Triangular block over depth X with its resultant at X/3 from the top; e.g.
                    // m_epsC=-0.002, X=0.2 gives -0.0002·Ec·b.
                    fTc = 1.0 / 2.0 * this.m_epsC * this.m_X * this.m_Ec * this.m_b;
                    dnc = this.m_X / 3.0 - this.m_dCOG;
                    dMoments = fTc * dnc;
                }

            }

            return dMoments;
        }

        /// <summary>
        /// 在给定曲率条件下，截面钢筋内的轴力
        /// </summary>
        public double NormalForcesinBolts()
        {
            double dNormalforce = 0;
            for (int i = 0; i < m_arrBolts.Count; i++)
            {
                CBoltCalc oBolt = m_arrBolts[i];
                // For positive m_epsC every bolt gets strain m_epsC(1 + d/X), whatever its depth;
                // X divides here, so it must be nonzero whenever bolts exist.
                if (this.m_epsC > 0)
                {

                    oBolt.BoltStrain = this.m_epsC * oBolt.BoltDistance / this.m_X + this.m_epsC;
                    oBolt.BoltForce = oBolt.BoltStrain * oBolt.m_ABolt * this.m_Es;
                }
                else
                {
                    // Otherwise only bolts deeper than X are strained, with m_epsC(1 - d/X); e.g.
                    // m_epsC=-0.002, X=0.2, d=0.3 gives +0.001 tension, and bolts at or above X
                    // carry nothing.
                    if (oBolt.BoltDistance > this.m_X)
                    {
                        oBolt.BoltStrain = -this.m_epsC * oBolt.BoltDistance / this.m_X + this.m_epsC;
                        oBolt.BoltForce = oBolt.BoltStrain * oBolt.m_ABolt * this.m_Es;
                    }
                    else
                    {
                        oBolt.BoltStrain = 0;
                        oBolt.BoltForce = 0;
                    }

                }
                dNormalforce += oBolt.BoltForce;
            }

            return dNormalforce;
        }

        /// <summary>
        /// 在给定曲率条件下，截面混凝土的轴力
        /// </summary>
        public double NormalForcesinConcrete(ref CALCULATION_ERRORS_ENUM nErrorCode)
        {
            double dNormalforce = 0;

            // Same sign rule as MomentsByConcrete: a non-negative m_epsC yields zero force.
            if (this.m_epsC >= 0.0)
            {
                dNormalforce = 0;
            }
            else
            {
                if (this.m_X > this.m_h)
                {
                    this.m_epsCt = this.m_epsC - this.m_h / this.m_X * this.m_epsC;
                    // Rectangle of the bottom strain plus half the difference; with the numbers
                    // above, (-0.0004 - 0.0008)·Ec·b·h = -0.0012·Ec·b·h.
                    dNormalforce = (this.m_epsCt + 1.0 / 2.0 * (this.m_epsC - this.m_epsCt)) * this.m_Ec * this.m_b * this.m_h;
                }
                else
                {
                    dNormalforce = 1.0 / 2.0 * this.m_epsC * this.m_X * this.m_Ec * this.m_b;
                }

            }
            return dNormalforce;
        }
    }
}
