// The tests share the log folder of the test folder and the process's working folder.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
