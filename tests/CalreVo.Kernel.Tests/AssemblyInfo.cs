// The tests share process-wide state (WebRequest.DefaultWebProxy, message boxes closed by timers,
// the user's settings files): they run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
