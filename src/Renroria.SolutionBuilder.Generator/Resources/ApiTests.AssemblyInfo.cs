using System.Reflection;

[assembly: AssemblyTitle("TestApp.Web.API.Tests")]
[assembly: AssemblyProduct("TestApp.Web.API.Tests")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
