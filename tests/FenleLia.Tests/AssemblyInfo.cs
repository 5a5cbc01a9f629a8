using Xunit;

// The tests share one browser driver folder, one display and the tools a test run starts.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
