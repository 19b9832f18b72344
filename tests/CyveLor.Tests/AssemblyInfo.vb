' The tests share the config files and the registry key of the test folder's program.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
