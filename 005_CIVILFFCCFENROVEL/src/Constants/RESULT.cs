/*
 * Status codes stored as short: 1–2 general, 100s for alignment checks, 200s for profile checks,
 * 300 for an unknown entity.
 */
namespace CIVIL_FFCC_FENROVEL.Constants
{
    public enum RESULT : short
    {
        OK = 1,
        NULL = 2,

        // LAYOUT IDS
        ALIGNMENT_ERROR_GENERIC = 100,
        ALIGNMENT_NULL = 101,
        NO_RAIL = 102,
        NO_CANT = 103,

        // PROFILE IDS
        PROFILE_ERROR_GENERIC = 200,
        PROFILE_NULL = 201,

        UNKOWN_ENTITY = 300,
    }
}
