' The library keeps its application state in shared members (xApp.App): tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
