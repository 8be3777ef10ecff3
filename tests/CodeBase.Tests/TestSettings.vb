' The program keeps its model in module-level state, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
