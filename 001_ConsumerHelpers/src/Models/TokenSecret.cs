/*
 * Plain holder pairing an OAuth token with its secret.
 */
namespace ConsumerHelpers.Models
{
    public class TokenSecret
    {
        public string Token { get; set; }
        public string Secret { get; set; }
    }
}
