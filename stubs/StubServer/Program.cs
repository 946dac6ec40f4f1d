// Stand-in services for local runs and tests, bound to 127.0.0.1 (port from appsettings.json):
// the sign-in service, the storage service, the cloud nesting service and the content service.
var builder = WebApplication.CreateBuilder(args);
var app = builder.Build();
var data = Path.Combine(AppContext.BaseDirectory, "Data");
Identity.Map(app, data);
Storage.Map(app, data);
Nesting.Map(app, data);
Content.Map(app, data);
app.Run();
