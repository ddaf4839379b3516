' Windows Forms under Mono has one message loop (UiThread), so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
