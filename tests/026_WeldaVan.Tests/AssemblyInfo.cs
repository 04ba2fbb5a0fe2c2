// The tests share one API session (one runtime session and connection, as one program uses it): run them one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
