// Stands in for the Authorize.Net SDK's echeckTypeEnum: the eCheck entry class.
namespace AuthorizeNet.Api.Contracts.V1
{
    public enum echeckTypeEnum
    {
        WEB,
        CCD
    }
}
