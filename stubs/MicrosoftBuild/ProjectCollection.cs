namespace Microsoft.Build.Evaluation
{
    /// <summary>
    /// Stand-in for the MSBuild project collection. Projects are read from disk each time they are
    /// created, so unloading one has nothing to release.
    /// </summary>
    public class ProjectCollection
    {
        public static ProjectCollection GlobalProjectCollection { get; } = new ProjectCollection();

        public void UnloadProject(Project project)
        {
        }
    }
}
