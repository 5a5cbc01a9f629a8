using System;
using System.IO;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Spider;
using Xunit;
using Xunit.Abstractions;

namespace FenleLia.Tests
{
    public class Scratch
    {
        private readonly ITestOutputHelper output;
        public Scratch(ITestOutputHelper output) { this.output = output; }

        [Fact]
        public void Chain()
        {
            using (var site = new TestSite())
            {
                string dir = Path.Combine(Path.GetTempPath(), "scratch" + Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(dir);
                var cfg = FrameworkManagerProject.CreateDefaultSpiderConfiguration();
                FrameworkManagerProject.OnSolutionBuilder(cfg, "Shop", site.Url + "login.html", Path.Combine(dir, "the-shop-framework"), "user", "secret");
                cfg.Headless = true;
                cfg.EnableObjectRepositoryAsXmlFile = true;
                cfg.SetupConfigurationWebSiteExplorer();
                var repo = new GenericObjectRepository();
                new GenericSpider(cfg, repo).Execute();
                output.WriteLine(File.ReadAllText(cfg.GetObjectRepositoryPath()));
                FrameworkManagerProject.OnCodeGeneration(cfg, repo);
                FrameworkManagerProject.OnTestGeneration(cfg, repo);
                output.WriteLine("build " + FrameworkManagerProject.OnBuild(cfg));
                output.WriteLine("run " + FrameworkManagerProject.OnRunTest(cfg, 1, cfg.GetTestGeneratorPath(), false, null));
                foreach (var f in Directory.GetFiles(dir, "*", SearchOption.AllDirectories)) if (!f.Contains("packages")) output.WriteLine(f);
            }
        }
    }
}
