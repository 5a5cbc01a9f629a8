using System.Reflection;

[assembly: AssemblyTitle("TestApp.Web.API")]
[assembly: AssemblyProduct("TestApp.Web.API")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
