/*
 * Pins the rule helpers the commands use: the smoke-control formulas, vertex thinning of outlines,
 * and positive-number input with its stored default.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Xunit;

namespace CADtest.Tests
{
    /// <summary>The rules that the commands rest on.</summary>
    public class RuleTests
    {
        [Fact]
        public void NTClac_FormulasOnBothSidesOfEachBranch()
        {
            // Inputs come in pairs, one on each side of a branch, and the doubles are compared
            // exactly, so any change in rounding fails here.
            Assert.Equal(2, NTClac.ClacAreaNaturalSmoke(50));
            Assert.Equal(6, NTClac.ClacAreaNaturalSmoke(300));
            Assert.Equal(1.5, NTClac.ClacMinClearHeight(3));
            Assert.Equal(2.1, NTClac.ClacMinClearHeight(5));
            Assert.Equal(15000, NTClac.ClacSmokeVolume(200));
            Assert.Equal(18000, NTClac.ClacSmokeVolume(300));
            Assert.Equal(2200.69, NTClac.ClacMaxSmokeVolume(2500, 3, 0.5));
            Assert.Equal(1618.92, NTClac.ClacMaxSmokeVolume(2500, 5, 0.5));
        }

        [Fact]
        public void DeleteExcessVertex_DropsStraightAndNearlyStraightPointsAndKeepsCorners()
        {
            // The third point is raised by the tangent of the bend angle, so the path turns by
            // that many degrees at (1000, 0), while (2000, 1000) lies on a straight vertical edge.
            List<Point2d> Outline(double bendDegrees) => new List<Point2d>
            {
                new Point2d(0, 0), new Point2d(1000, 0), new Point2d(2000, 1000 * Math.Tan(bendDegrees * Math.PI / 180)),
                new Point2d(2000, 1000), new Point2d(2000, 2000), new Point2d(0, 2000)
            };
            // At 5 degrees both (1000, 0) and the straight point (2000, 1000) are dropped.
            Assert.Equal(new[] { Outline(5)[0], Outline(5)[2], Outline(5)[4], Outline(5)[5] }, HatchOper.DeleteExcessVertex(Outline(5)));
            // At 15 degrees the corner at (1000, 0) is kept, so only the straight point goes and
            // five remain.
            Assert.Equal(5, HatchOper.DeleteExcessVertex(Outline(15)).Count);
            // A single point yields an empty list.
            Assert.Empty(HatchOper.DeleteExcessVertex(new List<Point2d> { Outline(5)[0] }));
        }

        [Fact]
        public void GetNewDouble_AsksAgainForZeroOrNegativeAndStoresTheAcceptedValue()
        {
            var d = new Drawing();
            // The answers 0 and -2 are each rejected before 4.25 is accepted.
            Assert.Equal(4.25, UserInput.GetNewDouble(d.Open("0\n-2\n4.25\n"), "防烟分区长度"));
            // Splitting on the message gives one more piece than it has occurrences, so 2 means
            // exactly two warnings.
            Assert.Equal(2, d.Output.ToString().Split(new[] { "Value must be positive and nonzero." }, StringSplitOptions.None).Length - 1);
            Assert.Equal("4.25", INIOper.GetValue("防烟分区长度"));

            // A cancelled prompt returns -1.
            Assert.Equal(-1, UserInput.GetNewDouble(d.Open("^C\n"), "防烟分区长度"));
            // An empty answer falls back to the stored 4.25 and leaves it unchanged.
            Assert.Equal(4.25, UserInput.GetNewDouble(d.Open("\n"), "防烟分区长度"));
            Assert.Equal("4.25", INIOper.GetValue("防烟分区长度"));
        }
    }
}
