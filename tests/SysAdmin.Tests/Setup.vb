' The tests share one domain controller and one web host, started by stubs/web/start, so they
' run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
