/*
 * Assigns integer codes to pidget kinds; a default value of 0 matches no member.
 */
namespace Evmetix.nApdApi {
    #region enums
    public enum PidgetType {
        OPEN_SERVICE_MAGIC_BOX = 1,
        STANDARDIZED_SERVICE_MAGIC_BOX = 2,
        ICR_FIELD = 3,
        DAS_MAGIC_BOX = 4,
        LOCAL_ACTION_BOX = 5,
        /// <summary>
        /// No member uses code 6 or 9.
        /// </summary>
        SERVICE_SELECTION_BOX = 7,
        DEVICE_SELECTION_BOX = 8,
        BUZZ_PIDGET_BOX_1 = 10,
        BUZZ_PIDGET_BOX_2 = 11,
        BUZZ_PIDGET_BOX_3 = 12,
        BUZZ_PIDGET_BOX_4 = 13,
    }
    #endregion
}
