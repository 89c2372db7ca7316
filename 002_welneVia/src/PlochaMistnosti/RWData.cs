/*
 * Keeps three values on Revit elements through extensible storage: an element id on a single
 * element, a list of points on a room, and an area number on a room. Each value has its own
 * schema, found by name among the schemas loaded in the session. A Store method builds its schema
 * with a fixed GUID when the name is not found. The matching Read method only looks the schema up,
 * and returns null or -1 when the schema, the entity or the field read fails. Store and Read must
 * use the same schema and field names for the data to meet up.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB.ExtensibleStorage;

namespace PlochaMistnosti
{
    public static class RWData
    {
        /// <summary>
        /// Writes id into a new entity of the CS_HranicePlochy schema and attaches it to el,
        /// replacing any entity of that schema the element already held; ReadModelCurve reads it
        /// back.
        /// </summary>
        public static void StoreDataInModelCurve(ElementId id, Element el)
        {
            // Matched by name, not by GUID: the first schema with this name is used, and a new one
            // is built only when none exists.
            List<Schema> listSchema = Schema.ListSchemas().Where(p => p.SchemaName == "CS_HranicePlochy").ToList();

            Schema schema = null;
            if (listSchema.Count == 0)
            {
                SchemaBuilder schemaBuilder = new SchemaBuilder(new Guid("289778A8-B860-421A-94F9-CCFC1EE149FC"));
                // set read and write access levels.
                schemaBuilder.SetReadAccessLevel(AccessLevel.Public);
                // Anyone can read the field, but only add-ins whose vendor id matches the one set
                // below can write it.
                schemaBuilder.SetWriteAccessLevel(AccessLevel.Vendor);
                // set the vendor id; this is required
                schemaBuilder.SetVendorId("BRIVEREN");
                FieldBuilder fieldBuilder = schemaBuilder.AddSimpleField("RoomID", typeof(ElementId));
                fieldBuilder.SetDocumentation("A stored data.");
                schemaBuilder.SetSchemaName("CS_HranicePlochy");
                // Finish registers the schema in the session, so later calls find it by name and
                // skip this branch.
                schema = schemaBuilder.Finish();
            }
            else
            {
                schema = listSchema[0];
            }

            Entity entity = new Entity(schema);
            entity.Set<ElementId>(schema.GetField("RoomID"), id, DisplayUnitType.DUT_CUSTOM);
            el.SetEntity(entity);
        }

        /// <summary>
        /// Returns the element id stored by StoreDataInModelCurve, or null when the schema does not
        /// exist in this session, el carries no entity of it, or reading the field throws.
        /// </summary>
        public static ElementId ReadModelCurve(Element el)
        {
            List<Schema> listSchema = Schema.ListSchemas().Where(p => p.SchemaName == "CS_HranicePlochy").ToList();
            if (listSchema.Count > 0)
            {
                // Retrieves the entity (if any) from the instance
                Entity entity = el.GetEntity(listSchema[0]);

                // Ensure the entity is valid and that the Schema defines the 
                // field expected...otherwise this would thrown an exception.
                if (entity != null)
                {
                    // Any exception from reading the field is swallowed, so a missing or
                    // unreadable value falls through to the null return.
                    try
                    {
                        if (entity.Schema != null)
                        {
                            return entity.Get<ElementId>(listSchema[0].GetField("RoomID"));
                        }
                    }
                    catch
                    {
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Stores the point list on room g under CS_RoomOpenings, replacing any list stored there
        /// before; ReadRoom reads it back.
        /// </summary>
        public static void StoreDataInRoom(IList<XYZ> point, Autodesk.Revit.DB.Architecture.Room g)
        {
            List<Schema> listSchema = Schema.ListSchemas().Where(p => p.SchemaName == "CS_RoomOpenings").ToList();

            Schema schema = null;
            if (listSchema.Count == 0)
            {
                SchemaBuilder schemaBuilder = new SchemaBuilder(new Guid("3F277372-9799-4262-9A5A-357A109B7F95"));
                // set read and write access levels.
                schemaBuilder.SetReadAccessLevel(AccessLevel.Public);
                schemaBuilder.SetWriteAccessLevel(AccessLevel.Vendor);
                // set the vendor id; this is required
                schemaBuilder.SetVendorId("BRIVEREN");
                // create a field to store an XYZ.
                FieldBuilder fieldBuilder = schemaBuilder.AddArrayField("RoomOpenings", typeof(XYZ));
                // A length unit type on the XYZ array makes Set and Get take a display unit for
                // the coordinates.
                fieldBuilder.SetUnitType(UnitType.UT_Length);
                fieldBuilder.SetDocumentation("A stored data.");
                schemaBuilder.SetSchemaName("CS_RoomOpenings");
                schema = schemaBuilder.Finish();
            }
            else
            {
                schema = listSchema[0];
            }

            Entity entity = new Entity(schema);
            // Both this Set and the Get in ReadRoom pass decimal inches, so the conversion on
            // write is undone on read and the points come back as they were given.
            entity.Set<IList<XYZ>>(schema.GetField("RoomOpenings"), point, DisplayUnitType.DUT_DECIMAL_INCHES);
            g.SetEntity(entity);
        }

        /// <summary>
        /// Returns a new List of the stored points, or null under the same conditions as
        /// ReadModelCurve.
        /// </summary>
        public static List<XYZ> ReadRoom(Autodesk.Revit.DB.Architecture.Room g)
        {
            List<Schema> listSchema = Schema.ListSchemas().Where(p => p.SchemaName == "CS_RoomOpenings").ToList();
            if (listSchema.Count > 0)
            {
                // Retrieves the entity (if any) from the instance
                Entity entity = g.GetEntity(listSchema[0]);

                // Ensure the entity is valid and that the Schema defines the 
                // field expected...otherwise this would thrown an exception.
                if (entity != null)
                {
                    try
                    {
                        if (entity.Schema != null)
                        {
                            return entity.Get<IList<XYZ>>(
                                   listSchema[0].GetField("RoomOpenings"), DisplayUnitType.DUT_DECIMAL_INCHES).ToList();
                        }
                    }
                    catch
                    {
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Stores area on room g under CS_RoomArea; ReadRoomArea reads it back. With a custom unit
        /// type and DUT_CUSTOM on both sides, the number is kept as given.
        /// </summary>
        public static void StoreAreaInRoom(double area, Autodesk.Revit.DB.Architecture.Room g)
        {
            List<Schema> listSchema = Schema.ListSchemas().Where(p => p.SchemaName == "CS_RoomArea").ToList();

            Schema schema = null;
            if (listSchema.Count == 0)
            {
                SchemaBuilder schemaBuilder = new SchemaBuilder(new Guid("5C75861B-567C-4D28-88B6-FEC608B02839"));
                // set read and write access levels.
                schemaBuilder.SetReadAccessLevel(AccessLevel.Public);
                schemaBuilder.SetWriteAccessLevel(AccessLevel.Vendor);
                // set the vendor id; this is required
                schemaBuilder.SetVendorId("BRIVEREN");
                FieldBuilder fieldBuilder = schemaBuilder.AddSimpleField("AreaLast", typeof(double));
                fieldBuilder.SetUnitType(UnitType.UT_Custom);
                fieldBuilder.SetDocumentation("A stored data.");
                schemaBuilder.SetSchemaName("CS_RoomArea");
                schema = schemaBuilder.Finish();
            }
            else
            {
                schema = listSchema[0];
            }

            Entity entity = new Entity(schema);
            entity.Set<double>(schema.GetField("AreaLast"), area, DisplayUnitType.DUT_CUSTOM);
            g.SetEntity(entity);
        }

        /// <summary>
        /// Accepts any Element, but only one written by StoreAreaInRoom carries the value. A return
        /// of -1 means nothing could be read, so a stored -1 looks the same as no value.
        /// </summary>
        public static double ReadRoomArea(Element el)
        {
            List<Schema> listSchema = Schema.ListSchemas().Where(p => p.SchemaName == "CS_RoomArea").ToList();
            if (listSchema.Count > 0)
            {
                // Retrieves the entity (if any) from the instance
                Entity entity = el.GetEntity(listSchema[0]);

                // Ensure the entity is valid and that the Schema defines the 
                // field expected...otherwise this would thrown an exception.
                if (entity != null)
                {
                    try
                    {
                        if (entity.Schema != null)
                        {
                            return entity.Get<double>(listSchema[0].GetField("AreaLast"), DisplayUnitType.DUT_CUSTOM);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            return -1;
        }
    }
}
