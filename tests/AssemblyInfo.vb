' The library keeps its configuration in shared state (GLOBAL.CONFIG), so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
