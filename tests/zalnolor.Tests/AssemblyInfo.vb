' AppSettings is shared state of the add-in: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
