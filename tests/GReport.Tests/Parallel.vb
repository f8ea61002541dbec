' The tests share the process's one GR (as the program does), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
