/*
 * Lists the kinds of gateway query; NONE, being zero, is the default.
 */
namespace GatewayCommObjects.GatewayObjects {
    public enum QueryType {
        NONE,
        GET,
        SET,
        COMMANDACTION
    }
}
