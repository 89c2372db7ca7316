using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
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
            Assert.Null(doc.GetElement(new ElementId(40)).LookupParameter("Typ Podlahy"));
            Assert.Equal(Result.Succeeded, RoomsModel.Run("PodlahyvMistnosti.Command", doc, out _));
            Assert.Equal("Concrete", RoomsModel.Text(doc.GetElement(new ElementId(40)), "Typ Podlahy"));
            Assert.Equal("Oak", RoomsModel.Text(doc.GetElement(new ElementId(41)), "Typ Podlahy"));
        }
    }
}
