' All tests drive the one main window, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
