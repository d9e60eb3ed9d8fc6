' The stand-in hosts listen on fixed ports, so test classes run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
