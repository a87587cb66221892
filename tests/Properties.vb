' The program keeps its state in globals and default form instances, and Mono's Windows Forms wants
' one thread: one test at a time, all on one thread.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True, MaxParallelThreads:=1)>
