/*
 * Selects whether a lookup goes by id (1) or by email (2).
 */
namespace WJAPI.API
{
    public enum GetByType : int
    {
        id = 1,
        email = 2,
    }
}
