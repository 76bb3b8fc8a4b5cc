// The tests share the stand-ins, so they run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
