// The tests share the config files of the test folder and the stand-in servers.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
