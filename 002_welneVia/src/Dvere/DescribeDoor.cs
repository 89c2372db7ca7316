namespace Dvere
{
    using System;
    using System.Linq;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.DB.ExtensibleStorage;

    /// <summary>
    /// Labels one door in one view as left or right opening: a text note in front of the door,
    /// tagged with the door id so a later run replaces it. The texts come from DvereSetup.
    /// </summary>
    public class DescribeDoor
    {
        /// <summary>
        /// Document of the doors
        /// </summary>
        public Document document;

        /// <summary>
        /// The label schema and the texts for left and right doors, looked up by the first execute
        /// that gets to them and kept for the other doors of this instance
        /// </summary>
        private Schema schema;
        private string leftText;
        private string rightText;

        /// <summary>
        /// Describe door in view
        /// </summary>
        /// <param name="id">door id</param>
        /// <param name="view">view for the label</param>
        /// <param name="isFloorPlan">the caller has already checked that the view is a floor plan</param>
        public void execute(ElementId id, View view, bool isFloorPlan)
        {
            FamilyInstance door = document.GetElement(id) as FamilyInstance;
            if (door == null || view == null || (!isFloorPlan && view.ViewType != ViewType.FloorPlan))
                return;
            LocationPoint location = door.Location as LocationPoint;
            if (location == null)
                return;

            // REMOVE THE OLD LABEL OF THIS DOOR IN THIS VIEW
            if (schema == null)
                schema = GetSchema();
            foreach (TextNote old in new FilteredElementCollector(document, view.Id).OfClass(typeof(TextNote)).OfType<TextNote>().ToList())
            {
                Entity entity = old.GetEntity(schema);
                if (entity.Schema != null && entity.Get<int>(schema.GetField("DoorID")) == id.IntegerValue)
                    document.Delete(old.Id);
            }

            // A MIRRORED DOOR (ONE FLIP) OPENS TO THE OTHER SIDE
            if (leftText == null || rightText == null)
                DvereSetup.ReadTexts(out leftText, out rightText);
            string text = door.HandFlipped != door.FacingFlipped ? rightText : leftText;

            // IN FRONT OF THE WALL, ONE TEXT ROW (0.01 FT ON PAPER) FROM THE DOOR
            XYZ point = location.Point.Add(door.FacingOrientation.Multiply(0.01 * view.Scale));
            TextNote note = document.Create.NewTextNote(view, point, view.RightDirection, view.UpDirection, 0.01 * view.Scale, TextAlignFlags.TEF_ALIGN_CENTER, text);
            Entity label = new Entity(schema);
            label.Set(schema.GetField("DoorID"), id.IntegerValue, DisplayUnitType.DUT_CUSTOM);
            note.SetEntity(label);
        }

        /// <summary>
        /// The label schema, found by name and built the first time.
        /// </summary>
        private static Schema GetSchema()
        {
            Schema schema = Schema.ListSchemas().FirstOrDefault(p => p.SchemaName == "CS_DoorLabel");
            if (schema != null)
                return schema;
            SchemaBuilder builder = new SchemaBuilder(new Guid("3B0C6F1E-7A4D-4C21-9E0B-5D8A2F61C7B4"));
            builder.SetReadAccessLevel(AccessLevel.Public);
            builder.SetWriteAccessLevel(AccessLevel.Public);
            builder.AddSimpleField("DoorID", typeof(int));
            builder.SetSchemaName("CS_DoorLabel");
            return builder.Finish();
        }
    }
}
