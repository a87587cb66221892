' The program keeps its state in globals and default form instances: one test at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
