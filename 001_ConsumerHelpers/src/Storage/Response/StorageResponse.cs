/*
 * Groups a parsed XML.Response with a parent StorageItem and a HasParent flag, all set by the
 * caller.
 */
using ConsumerHelpers.Storage.Response.XML;

namespace ConsumerHelpers.Storage.Response
{
    public class StorageResponse
    {
        public bool HasParent { get; set; }
        public StorageItem ParentFolder { get; set; }
        public XML.Response Response { get; set; }   
    }
}
