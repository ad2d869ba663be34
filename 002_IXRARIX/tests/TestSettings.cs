using Xunit;

// The program keeps its controller, unit style and validator as shared state, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]
