/*
 * Checks that AtlasPeriodicTaskFactory runs each enlisted action again and again, and that Execute
 * blocks while the tokens are not cancelled. After Cancel, Execute must return within five seconds
 * and no further runs may happen.
 */
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace NorteTor.Tests
{
    public class PeriodicTaskTests
    {
        [Fact]
        public void EnlistedTasksRunRepeatedlyAndExecuteWaitsUntilCancelled()
        {
            var factory = new AtlasPeriodicTaskFactory();
            var cancel = new CancellationTokenSource();
            int runs = 0, otherRuns = 0;
            // Interlocked is used because the actions may run on threads other than the one
            // reading the counters.
            factory.EnlistTask(() => Interlocked.Increment(ref runs), 10, cancel.Token);
            factory.EnlistTask(() => Interlocked.Increment(ref otherRuns), 10, cancel.Token);
            // Execute blocks, so it runs on a worker task while the test watches the counters.
            var execute = Task.Run(() => factory.Execute());

            SpinWait.SpinUntil(() => runs >= 3 && otherRuns >= 3, 5000);
            Assert.True(runs >= 3 && otherRuns >= 3);
            Assert.False(execute.IsCompleted);
            cancel.Cancel();
            Assert.True(execute.Wait(5000));
            // The count is taken after Execute has returned, then checked again 100 ms later; an
            // unchanged count shows that no run happens after cancellation.
            int stoppedAt = runs;
            Thread.Sleep(100);
            Assert.Equal(stoppedAt, runs);
        }
    }
}
