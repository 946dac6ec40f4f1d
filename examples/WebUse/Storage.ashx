<%@ WebHandler Language="C#" Class="WebUse.StorageHandler, WebUse" %>
