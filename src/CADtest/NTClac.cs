/*
 * Plain arithmetic helpers for natural ventilation and smoke exhaust. Each takes doubles, applies
 * a fixed formula, applies a lower bound where one is coded and rounds to two decimals. No state
 * is shared, so the methods can be called in any order.
 */
using System;

namespace CADtest
{
    class NTClac//自然通风计算类
    {
        /// <summary>
        /// Example: area 50 gives 1.0, which is raised to the floor of 2; area 150 gives 3.0.
        /// </summary>
        public static double ClacAreaNaturalSmoke(double _area)//自然补风面积计算
        {
            double areaNaturalSmoke = 0;
            areaNaturalSmoke = _area * 0.02;
            if (areaNaturalSmoke < 2)
            {
                areaNaturalSmoke = 2;
            }
            else
            {
                areaNaturalSmoke = System.Math.Round(areaNaturalSmoke, 2);
            }
            return areaNaturalSmoke;
        }
        public static double ClacMinClearHeight(double _netHeight)//储烟仓最小清晰高度计算
        {
            double clearH = 0;
            // Example: net height 3 gives 1.5, and height 5 gives 0.5 + 1.6 = 2.1.
            if (_netHeight <= 3)
            { clearH = _netHeight / 2; }
            else
            { clearH = _netHeight * 0.1 + 1.6; }
            clearH = System.Math.Round(clearH, 2);
            return clearH;

        }
        public static double ClacSmokeVolume(double _area)//排烟量计算
        {
            double Q = _area * 60 ;
            
            // Example: area 200 gives 12000, which is lifted to 15000; area 300 gives 18000.
            if (Q <= 15000) 
            { Q = 15000;}
            else
            { Q = System.Math.Round(Q, 2); }
            return Q;
        }
        public static double ClacMaxSmokeVolume(double Q, double Z, double db)//自然排烟计算最大排烟量
        {
            double M = 0.7 * Q;
            double Zm = 0.166 * System.Math.Pow(M, 0.4);
            double Z1;
            // Z is compared with Zm, which is computed from M, to choose which of the two Z1
            // formulas applies.
            if (Z > Zm)
            {
                Z1 = 0.071 * System.Math.Pow(M, 1.0 / 3) * System.Math.Pow(Z, 5.0 / 3) + 0.0018 * M;
            }
            else
            {
                Z1 = 0.032 * System.Math.Pow(M, 0.6) * Z;
            }
            double Ta = 20 + 273;
            double pm = M / Z1 / 1.02;
            double pc = pm + Ta;
            double Vtc = 4.16 * System.Math.Pow(db, 2.5) * System.Math.Pow(pm / Ta, 0.5);
            // The rate computed from db, pm and Ta is multiplied by 3600 before rounding.
            Vtc = Vtc * 3600;
            Vtc = System.Math.Round(Vtc, 2);
            return Vtc;

        }
    }
}
