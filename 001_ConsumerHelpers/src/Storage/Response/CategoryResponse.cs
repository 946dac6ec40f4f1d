/*
 * Groups a parsed XML.Response with a parent Category and a HasParent flag, all set by the caller.
 */
using ConsumerHelpers.Storage.Response.XML;

namespace ConsumerHelpers.Storage.Response
{
    public class CategoryResponse
    {
        public bool HasParent { get; set; }
        public Category ParentFolder { get; set; }
        public XML.Response Response { get; set; }   
    }
}
