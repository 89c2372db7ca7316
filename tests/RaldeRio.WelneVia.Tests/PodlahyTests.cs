/*
 * Tests for the command that writes the floor types found under each room into a shared parameter,
 * and for its search for floors that touch a given floor.
 */
using System.Collections.Generic;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class PodlahyTests
    {
        [Fact]
        public void Command_WritesTheFloorTypesUnderEachRoom_CreatingTheSharedParameter()
        {
            var doc = RoomsModel.Open();
            // Room 40 has no "Typ Podlahy" parameter before the run.
            Assert.Null(doc.GetElement(new ElementId(40)).LookupParameter("Typ Podlahy"));
            Assert.Equal(Result.Succeeded, RoomsModel.Run("PodlahyvMistnosti.Command", doc, out _));
            // Room 40 gets Concrete and room 41 gets Oak.
            Assert.Equal("Concrete", RoomsModel.Text(doc.GetElement(new ElementId(40)), "Typ Podlahy"));
            Assert.Equal("Oak", RoomsModel.Text(doc.GetElement(new ElementId(41)), "Typ Podlahy"));
        }

        [Fact]
        public void TouchingFloors_PastACeiling_AreSoughtAtTheFloorOnly()
        {
            var doc = Host.NewDocument();
            Floor floor = null, far = null; ViewSection section = null;
            doc.Build(() =>
            {
                // The floor occupies z = 0 to 1, and the ceiling sits directly on it from z = 1 to
                // 1.5.
                floor = doc.AddElement(new Floor());
                floor.SetBoundingBox(new BoundingBoxXYZ { Min = new XYZ(0, 0, 0), Max = new XYZ(10, 10, 1) });
                doc.AddElement(new Ceiling()).SetBoundingBox(new BoundingBoxXYZ { Min = new XYZ(0, 0, 1), Max = new XYZ(10, 10, 1.5) });
                // another building's floor at the ceiling's top
                far = doc.AddElement(new Floor());
                far.SetBoundingBox(new BoundingBoxXYZ { Min = new XYZ(100, 100, 1.5), Max = new XYZ(110, 110, 2) });
                section = doc.AddElement(new ViewSection { RightDirection = XYZ.BasisX, UpDirection = XYZ.BasisZ });
            });
            var command = new PodlahyvMistnosti.Command { touchingElements = new List<int>() };
            // The far floor touches the ceiling's top height at z = 1.5 but lies 90 ft away in
            // plan, so the search from the floor must not return it.
            Assert.DoesNotContain(far, command.getTouchingFloor(doc, section, floor, null));
        }
    }
}
