' フォームを開くテストは同じスレッドで順に走らせる
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
