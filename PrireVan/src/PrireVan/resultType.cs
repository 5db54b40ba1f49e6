/*
 * Holds only two distinct values, ok and error, with alias names sharing them.
 */
namespace PrireVan
{
    public enum resultType
    {
        ok,
        error,
        /// <summary>
        /// These aliases equal ok, so they compare as ok.
        /// </summary>
        Success = ok,
        RT_SUCCESS = ok,
        Error = error
    }
}
