' Tests share the desktop study folder, the history folder, the registry and the forms' default instances.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
