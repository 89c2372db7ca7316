// Part of the Revit API stand-in: built-in categories and parameters (every value the add-ins use, plus the
// few the stand-in's own model needs). The numbers are the stand-in's own; enums cannot be partial, so a value
// another part needs is added here.
namespace Autodesk.Revit.DB
{
    public enum BuiltInCategory
    {
        INVALID = -1,
        OST_Areas = -2000100, OST_DoorTags, OST_Doors, OST_DuctTerminal, OST_Floors, OST_GenericModel, OST_IOSDetailGroups, OST_Lines,
        OST_Roofs, OST_Rooms, OST_Sheets, OST_TitleBlocks, OST_Walls, OST_WindowTags, OST_Windows,
        OST_Levels, OST_Views, OST_Viewports, OST_TextNotes, OST_Dimensions, OST_DuctCurves, OST_PipeCurves, OST_DuctFitting, OST_PipeFitting,
        OST_DuctInsulations, OST_PipeInsulations, OST_ProjectInformation, OST_Schedules, OST_GenericAnnotation, OST_MEPSpaces, OST_RoomTags,
        OST_Materials, OST_Grids, OST_ImportObjectStyles, OST_DetailComponents, OST_Ceilings, OST_Furniture, OST_DuctAccessory, OST_PipeAccessory,
    }
    public enum BuiltInParameter
    {
        INVALID = -1,
        ALL_MODEL_FAMILY_NAME = -1000100, ALL_MODEL_MARK = -1001203, ALL_MODEL_TYPE_NAME, DOOR_THICKNESS, ELEM_PARTITION_PARAM, FLOOR_PARAM_IS_STRUCTURAL,
        HOST_AREA_COMPUTED, LEADER_OFFSET_SHEET, LINE_COLOR, RBS_CALCULATED_SIZE, RBS_DUCT_SYSTEM_TYPE_PARAM, RBS_PIPING_SYSTEM_TYPE_PARAM,
        ROOM_AREA, ROOM_NAME, ROOM_NUMBER = -1006901, SHEET_NUMBER, SPELLING_CHECK_ON, SYMBOL_FAMILY_NAME_PARAM, SYMBOL_NAME_PARAM, TEXT_BACKGROUND,
        TEXT_BOX_VISIBILITY, TEXT_BOX_VISIBLE, TEXT_SIZE, TEXT_TAB_SIZE, VIEWPORT_CATEGORY_ID_PARAM, VIEWPORT_VIEW_NAME, WALL_ATTR_WIDTH_PARAM,
        WALL_BASE_OFFSET,
        LEVEL_ELEV, DOOR_WIDTH, DOOR_HEIGHT, WINDOW_WIDTH, WINDOW_HEIGHT, ROOM_HEIGHT, WALL_USER_HEIGHT_PARAM,
    }
}
