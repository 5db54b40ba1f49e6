namespace PrireVan
{
    /// <summary>
    /// Outcome of a Tools call: the result type, a free text for the caller and the error details.
    /// </summary>
    public class clsResult
    {
        public resultType eResultType = resultType.ok;
        public string sFreeText = "";
        public string sErrDescription = "";
        public string sErrDateTime = "";
        public string sClassName = "";
        public string sMethodName = "";
    }
}
