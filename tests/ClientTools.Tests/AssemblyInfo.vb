' The forms share one message loop and one file registry: run the tests one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
