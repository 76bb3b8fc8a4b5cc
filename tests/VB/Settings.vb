' The tests share the stand-ins and the console, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
