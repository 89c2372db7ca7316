/*
 * Stores an ElementId on a Revit element through extensible storage and reads it back, using a
 * schema found by the name "CS_Annotation". The write path reuses the first schema with that name,
 * or builds one with a fixed GUID and a single ElementId field, then attaches a new entity holding
 * the id. The read path looks up the same schema and returns the stored id. It returns null when
 * the schema or entity is missing or the read throws. Per Revit's rules, writes need an open
 * transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using System.Windows.Forms;
using Autodesk.Revit.DB.ExtensibleStorage;

namespace Optimal
{
    public static class RWData
    {
        public static void StoreElementIDtoElement(ElementId id, Element el)
        {
            List<Schema> schemas =
                            Schema.ListSchemas().Where(p => p.SchemaName ==
                            "CS_Annotation").ToList<Schema>();
            Schema schema = null;

            // A schema exists only once built, so the first store in a session without one creates
            // it, and later lookups by name then find it.
            if (schemas.Count == 0)
            {
                // Build the new schema
                SchemaBuilder builder = new SchemaBuilder(
                  new Guid("b438052e-0a57-4813-9d92-25bd6b2d9599"));
                builder.SetReadAccessLevel(AccessLevel.Public);
                builder.SetWriteAccessLevel(AccessLevel.Public);
                builder.SetVendorId("CDSO");

                // Make up a new field
                FieldBuilder fieldBuilder = builder.AddSimpleField("SystemID",
                  typeof(ElementId));
                fieldBuilder.SetDocumentation("A stored data.");

                // Now create the schema
                builder.SetSchemaName("CS_Annotation");
                schema = builder.Finish();
            }
            else
            {
                schema = schemas[0];
            }

            // Create an instance of the schema with data
            Entity entity = new Entity(schema);
            // An ElementId field carries no units, so the undefined unit type is passed.
            entity.Set<ElementId>(schema.GetField("SystemID"), id,
              DisplayUnitType.DUT_UNDEFINED);
            // Associate the entity with the element
            el.SetEntity(entity);
        }
        public static ElementId ReadElementIDfromElement(Element el)
        {
            List<Schema> schemas =
                            Schema.ListSchemas().Where(p => p.SchemaName ==
                            "CS_Annotation").ToList<Schema>();
            if (schemas.Count > 0)
            {
                Entity entity = el.GetEntity(schemas[0]);
                if (entity != null)
                {
                    // Any exception while reading falls through to the final null, so callers only
                    // need a null check.
                    try
                    {
                        if (entity.Schema != null)
                        {
                            return entity.Get<ElementId>(schemas[0].GetField("SystemID"));
                        }
                    }
                    catch (Exception e)
                    {
                    }
                }
            }
            return null;
        }
    }
}
