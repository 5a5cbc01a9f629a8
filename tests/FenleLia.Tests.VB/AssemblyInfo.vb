Imports Xunit

' The tests share one browser driver folder and one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
