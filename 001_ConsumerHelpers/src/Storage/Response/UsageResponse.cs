using System.Linq;
using ConsumerHelpers.Storage.Response.XML;

namespace ConsumerHelpers.Storage.Response
{
    /// <summary>
    /// Holds the usage and quota figures for the "my" service.
    /// </summary>
    public class UsageResponse
    {
        public long? CurrentUsage { get; set; }
        public long? Quota { get; set; }

        public UsageResponse(Usage usage)
        {
            // Only the entry with serviceId "my" is read; when none matches, both values stay
            // null, as they do when the reply has no service entries.
            ServiceType theUsage = usage.Service?.ToList().Find(s => s.serviceId == "my");
            if (theUsage != null)
            {
                CurrentUsage = theUsage.CurrentUsage;
                Quota = theUsage.Quota;
            }
        }
    }
}
