' The tests of this assembly each start a SQL Server stand-in and point the host's setting
' (SAGEDE_SQLSERVER, one per process) at it, so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
