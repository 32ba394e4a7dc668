' The session in CommonDAL and the database are shared, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
