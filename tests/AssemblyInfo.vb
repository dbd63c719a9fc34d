' The host is one process-wide AutoCAD session, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
