' WinForms tests share the default form instances: run them one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
