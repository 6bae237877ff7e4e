/*
 * Names page area kinds, each value a multiple of 65536.
 */
namespace Evmetix.nApdApi {
    #region enums
    public enum PageAreaType {
        PIDGET = 0,
        DRAWING_AREA = 65536,
        USER_AREA = 131072,
        PIDGET_GROUPR = 196608,
    }
    #endregion
}
