' The library keeps its state (materials, licence type, trace) in shared modules, so the tests
' of this assembly run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
