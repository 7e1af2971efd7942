/*
 * Holds computed supplementary-pension points: the two Arrco amounts are kept as given, while each
 * Agirc setter scales its input by a fixed factor and rounds it to a whole number.
 */
using System;

namespace Welvovo.Model.CalculPointsArccoAgirc
{
    public class ResultatCalculPointsAgircArcco
    {
        //Non arrondi
        public double PointsArccoTA { get; set; }
        //Non arrondi
        public double PointsArccoT2 { get; set; }
        private double pointsAgircTB;
        public double PointsAgircTB 
        {
            get
            {
                return pointsAgircTB;
            }
            set
            {
                // Example: setting 100 stores the rounded 34.7791548, which is 35, and halves
                // round away from zero. The getter returns the scaled value, so copying it into
                // another such setter scales it again.
                pointsAgircTB = Math.Round(value * 0.347791548, 0, MidpointRounding.AwayFromZero);
            }
        }
        private double pointsAgircTC;
        public double PointsAgircTC 
        {
            get
            {
                return pointsAgircTC;
            }
            set
            {
                pointsAgircTC = Math.Round(value * 0.347791548, 0, MidpointRounding.AwayFromZero);
            }
        }
    }
}
