// Part of the stand-in services: to be written.
static class Content
{
    public static void Map(WebApplication app, string data)
    {
    }
}
